Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel

Namespace GUI.RibbonControl

  ''' <summary>
  ''' The component tab strip of the editor. Each tab (one per category) holds panels (one per
  ''' subcategory) of component icons. The tab grips run along the top; only the active tab shows
  ''' its pane.
  ''' </summary>
  Public Class EH_RibbonControl
    Inherits UserControl

    ''' <summary>
    ''' Height of the strip of tab grips along the top; the pane of every tab starts below it.
    ''' </summary>
    Protected Const GripHeight As Integer = 20
    ''' <summary>
    ''' Height of one icon row, equal to the 26 px cell of EH_RibbonPanel.
    ''' </summary>
    Protected Const RowHeight As Integer = 26
    ''' <summary>Grip, tab padding, panel padding and panel label: the height besides the icon rows.</summary>
    Protected Const Overhead As Integer = GripHeight + 4 + 3 + 16

    Protected m_tabs As New List(Of EH_RibbonTab)
    Protected m_activeobject As IEH_RibbonInteractiveObject
    Protected m_tooltipdelay As Integer = 350
    ''' <summary>
    ''' Raises DelayExpired on a thread-pool thread; the handler in the Tooltips region marshals it
    ''' to the UI thread.
    ''' </summary>
    Protected WithEvents m_tracker As New EH_TooltipDelayTracker

    Public Sub New()
      ' User painting with double buffering, and ResizeRedraw repaints the whole control whenever
      ' its size changes.
      SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
    End Sub

#Region "Properties"
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Tabs() As List(Of EH_RibbonTab)
      Get
        Return m_tabs
      End Get
    End Property

    ''' <summary>
    ''' The tab whose pane is shown (the tab marked Visible).
    ''' </summary>
    <Browsable(False)>
    Public Property ActiveTab() As EH_RibbonTab
      Get
        ' The first tab marked Visible wins, so if several are visible only the first is reported.
        For Each tab As EH_RibbonTab In m_tabs
          If tab.Visible Then Return tab
        Next
        Return Nothing
      End Get
      Set(ByVal value As EH_RibbonTab)
        ' Only the given tab ends up visible; Nothing, or a tab not in the list, hides all of
        ' them.
        For Each tab As EH_RibbonTab In m_tabs
          tab.Visible = (tab Is value)
        Next
        LayoutTabs()
        Invalidate()
      End Set
    End Property
    <Browsable(False)>
    Public Property ActiveTabIndex() As Integer
      Get
        Return m_tabs.IndexOf(ActiveTab)
      End Get
      Set(ByVal value As Integer)
        ' Any out-of-range index, including the -1 returned when no tab is active, hides every
        ' tab.
        If value < 0 OrElse value >= m_tabs.Count Then
          ActiveTab = Nothing
        Else
          ActiveTab = m_tabs(value)
        End If
      End Set
    End Property
    <Browsable(False)>
    Public Property ActiveObject() As IEH_RibbonInteractiveObject
      Get
        Return m_activeobject
      End Get
      Set(ByVal value As IEH_RibbonInteractiveObject)
        m_activeobject = value
      End Set
    End Property
    ''' <summary>
    ''' Milliseconds the mouse has to rest on an icon before its tooltip shows.
    ''' </summary>
    Public Property TooltipDelay() As Integer
      Get
        Return m_tooltipdelay
      End Get
      Set(ByVal value As Integer)
        ' Clamped to at least 1 ms.
        m_tooltipdelay = Math.Max(1, value)
      End Set
    End Property
#End Region

#Region "Tabs and layout"
    Public Sub AddTab(ByVal tab As EH_RibbonTab)
      ' Nothing and tabs already added are ignored, so each tab appears once.
      If tab Is Nothing OrElse m_tabs.Contains(tab) Then Return
      tab.Owner = Me
      m_tabs.Add(tab)
      LayoutTabs()
      Invalidate()
    End Sub

    ''' <summary>
    ''' The nearest height that fits a whole number of icon rows (at least one).
    ''' </summary>
    Public Function NearestHeight(ByVal height As Integer) As Integer
      ' Math.Round rounds halves to even. Example: height 100 gives (100 - 43) / 26 = 2.19, so 2
      ' rows and 43 + 52 = 95; height 50 gives 0 rows, raised to 1, so 69.
      Dim rows As Integer = Convert.ToInt32(Math.Round((height - Overhead) / RowHeight))
      Return Overhead + Math.Max(1, rows) * RowHeight
    End Function

    Protected Sub LayoutTabs()
      ' Grips sit side by side from x = 4, each as wide as its name plus 16 px; every tab shares
      ' the same pane below the grips, and only the visible one lays out its panels.
      Dim x As Integer = 4
      ' The pane height is clamped to 0 when the control is shorter than the grip strip.
      Dim pane As New Rectangle(0, GripHeight, ClientSize.Width, Math.Max(0, ClientSize.Height - GripHeight))
      For Each tab As EH_RibbonTab In m_tabs
        Dim w As Integer = TextRenderer.MeasureText(tab.Name, Font).Width + 16
        tab.Grip = New Rectangle(x, 0, w, GripHeight)
        x += w
        tab.Padding = New Padding(2)
        tab.Region = pane
        If tab.Visible Then tab.PerformLayout()
      Next
    End Sub

    Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
      MyBase.OnLayout(e)
      LayoutTabs()
    End Sub
    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
      MyBase.OnFontChanged(e)
      LayoutTabs()
    End Sub
#End Region

#Region "Painting"
    ''' <summary>
    ''' Tabs and items can change without the control knowing (PopulateRibbon sets Visible on a
    ''' tab and registers items directly), so the layout is refreshed before every paint.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
      ' Inactive tabs are drawn first and the active one last, so its grip and pane cover any
      ' overlap.
      LayoutTabs()
      e.Graphics.Clear(BackColor)
      For Each tab As EH_RibbonTab In m_tabs
        If Not tab.Visible Then tab.RenderTab(e.Graphics)
      Next
      Dim active As EH_RibbonTab = ActiveTab
      If active IsNot Nothing Then active.RenderTab(e.Graphics)
    End Sub
#End Region

#Region "Mouse"
    Protected Function GripAt(ByVal pt As Point) As EH_RibbonTab
      For Each tab As EH_RibbonTab In m_tabs
        If tab.Grip.Contains(pt) Then Return tab
      Next
      Return Nothing
    End Function
    ''' <summary>
    ''' Keeps the object that claimed the mouse (a panel on MouseDown) until the args report a
    ''' release, and repaints only for Handled_Redraw.
    ''' </summary>
    Protected Sub Respond(ByVal result As EH_RibbonMouseEvent, ByVal args As EH_RibbonMouseEventArgs)
      If args.IsActiveObject Then
        m_activeobject = args.ActiveObject
      ElseIf args.Release Then
        m_activeobject = Nothing
      End If
      If result = EH_RibbonMouseEvent.Handled_Redraw Then Invalidate()
    End Sub
    ''' <summary>Hands a mouse event to the active tab through send and responds; False when no tab is active.</summary>
    Private Function SendToTab(ByVal e As MouseEventArgs, ByVal send As Func(Of EH_RibbonTab, EH_RibbonMouseEventArgs, EH_RibbonMouseEvent)) As Boolean
      Dim tab As EH_RibbonTab = ActiveTab
      If tab Is Nothing Then Return False
      ' The args carry the current active object, so the tab can tell which object holds the
      ' mouse.
      Dim args As New EH_RibbonMouseEventArgs(e, m_activeobject)
      Respond(send(tab, args), args)
      Return True
    End Function

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
      MyBase.OnMouseDown(e)
      ' Any press cancels a pending tooltip and hides one this control owns.
      m_tracker.Stop()
      If EH_Tooltip.IsOwner(Me) Then EH_Tooltip.Clear()
      Dim grip As EH_RibbonTab = GripAt(e.Location)
      If grip IsNot Nothing Then
        ' A grip press switches tabs only with the left button and is never passed on to the tab.
        If e.Button = MouseButtons.Left Then ActiveTab = grip
        Return
      End If
      SendToTab(e, Function(tab, args) tab.MouseDown(Me, args))
    End Sub
    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
      MyBase.OnMouseMove(e)
      ' Without an active tab there is nothing to show a tooltip for.
      If Not SendToTab(e, Function(tab, args) tab.MouseMove(Me, args)) Then Return
      ' Each move with no button down hides the current tooltip and restarts the delay, so a
      ' tooltip appears only after the mouse rests for TooltipDelay ms.
      If e.Button = MouseButtons.None Then
        If EH_Tooltip.IsOwner(Me) Then EH_Tooltip.Clear()
        m_tracker.Start(m_tooltipdelay)
      End If
    End Sub
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
      MyBase.OnMouseUp(e)
      SendToTab(e, Function(tab, args) tab.MouseUp(Me, args))
    End Sub
    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
      MyBase.OnMouseClick(e)
      ' Clicks that land on a grip were used to switch tabs and are not forwarded.
      If GripAt(e.Location) IsNot Nothing Then Return
      SendToTab(e, Function(tab, args) tab.MouseClick(Me, args))
    End Sub
    Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
      MyBase.OnMouseDoubleClick(e)
      If GripAt(e.Location) IsNot Nothing Then Return
      SendToTab(e, Function(tab, args) tab.MouseDoubleClick(Me, args))
    End Sub
    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
      MyBase.OnMouseLeave(e)
      m_tracker.Stop()
      If EH_Tooltip.IsOwner(Me) Then EH_Tooltip.Clear()
      Dim tab As EH_RibbonTab = ActiveTab
      If tab IsNot Nothing Then
        ' Every panel forgets its hovered icon, so no highlight stays after the mouse leaves.
        For Each panel As EH_RibbonPanel In tab.Panels
          panel.ClearHover()
        Next
      End If
      Invalidate()
    End Sub
#End Region

#Region "Tooltips"
    Private Sub m_tracker_DelayExpired(ByVal sender As EH_TooltipDelayTracker, ByVal e As EH_TooltipDelayTrackerEventArgs) Handles m_tracker.DelayExpired
      ' This runs on a thread-pool thread; BeginInvoke needs a window handle, so a control without
      ' one skips the tooltip.
      If Not IsHandleCreated Then Return
      BeginInvoke(New EH_TooltipDelayTracker.OnDelayExpired(AddressOf ShowTooltip), New Object() {sender, e})
    End Sub
    Protected Sub ShowTooltip(ByVal sender As EH_TooltipDelayTracker, ByVal e As EH_TooltipDelayTrackerEventArgs)
      ' Gives up if a button is held or the cursor moved since the delay started, because the rest
      ' point no longer holds.
      If Control.MouseButtons <> MouseButtons.None OrElse Cursor.Position <> e.CursorAtStart Then
        If EH_Tooltip.IsOwner(Me) Then EH_Tooltip.Clear()
        Return
      End If
      Dim tab As EH_RibbonTab = ActiveTab
      If tab Is Nothing Then Return
      ' The cursor is read in screen coordinates and converted, then wrapped as a button-less
      ' mouse event for hit testing.
      Dim pt As Point = PointToClient(Cursor.Position)
      Dim args As New EH_RibbonMouseEventArgs(New MouseEventArgs(MouseButtons.None, 0, pt.X, pt.Y, 0))
      ' When no icon is under the cursor, a tooltip this control owns is removed.
      If Not tab.DisplayTooltip(Me, args) Then
        If EH_Tooltip.IsOwner(Me) Then EH_Tooltip.Clear()
      End If
    End Sub
#End Region

  End Class

End Namespace
