' Ribbon tabs are laid out, fed input and painted by two classes. EH_RibbonControlLayout keeps an
' outer Region rectangle and derives inner rectangles from it by subtracting a margin and then a
' padding. EH_RibbonTab builds on it to group panels, filing registered object proxies into panels
' by subcategory. It sizes the panels to fit its client area by shrinking the widest one, then
' stacks them left to right and lets each lay itself out. Mouse and tooltip calls pass down to the
' first panel that handles them. Region must be set before PerformLayout, and painting reads Font,
' BackColor and ClientRectangle from a non-null Owner.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace GUI.RibbonControl

  ''' <summary>
  ''' Geometry base shared by ribbon elements. The margin lies between Region and the content
  ''' rectangle, and the padding lies between the content and client rectangles.
  ''' </summary>
  Public Class EH_RibbonControlLayout
    Protected m_margin As System.Windows.Forms.Padding
    Protected m_padding As System.Windows.Forms.Padding
    Protected m_visible As Boolean
    ''' <summary>
    ''' Region is a public field of a structure type, so callers can assign Region.Width or Region.X
    ''' in place, as the tab's layout code does for its panels; through a property those assignments
    ''' would only change a copy.
    ''' </summary>
    Public Region As Rectangle
    Public Property Visible As Boolean
      Get
        Return m_visible
      End Get
      Set(value As Boolean)
        m_visible = value
      End Set
    End Property

    Public Property Padding As Padding
      Get
        Return m_padding
      End Get
      Set(value As Padding)
        m_padding = value
      End Set
    End Property
    ''' <summary>
    ''' These side setters write straight into the m_padding field; changing Padding.Top on the
    ''' value returned by the Padding property would only alter a copy.
    ''' </summary>
    Public Property Padding_Top As Integer
      Get
        Return m_padding.Top
      End Get
      Set(value As Integer)
        m_padding.Top = value
      End Set
    End Property
    Public Property Padding_Left As Integer
      Get
        Return m_padding.Left
      End Get
      Set(value As Integer)
        m_padding.Left = value
      End Set
    End Property
    Public Property Padding_Right As Integer
      Get
        Return m_padding.Right
      End Get
      Set(value As Integer)
        m_padding.Right = value
      End Set
    End Property
    Public Property Padding_Bottom As Integer
      Get
        Return m_padding.Bottom
      End Get
      Set(value As Integer)
        m_padding.Bottom = value
      End Set
    End Property

    Public Property Margin As Padding
      Get
        Return m_margin
      End Get
      Set(value As Padding)
        m_margin = value
      End Set
    End Property
    Public Property Margin_Top As Integer
      Get
        Return m_margin.Top
      End Get
      Set(value As Integer)
        m_margin.Top = value
      End Set
    End Property
    Public Property Margin_Left As Integer
      Get
        Return m_margin.Left
      End Get
      Set(value As Integer)
        m_margin.Left = value
      End Set
    End Property
    Public Property Margin_Right As Integer
      Get
        Return m_margin.Right
      End Get
      Set(value As Integer)
        m_margin.Right = value
      End Set
    End Property
    Public Property Margin_Bottom As Integer
      Get
        Return m_margin.Bottom
      End Get
      Set(value As Integer)
        m_margin.Bottom = value
      End Set
    End Property


    ''' <summary>
    ''' Hit testing uses the content rectangle, so points in the margin fall outside while points in
    ''' the padding count as inside.
    ''' </summary>
    Public Overridable Function Contains(pt As Point) As Boolean
      Return Me.ContentRegion.Contains(pt)
    End Function

    ''' <summary>
    ''' Moves Region without changing its size.
    ''' </summary>
    Public Property Location As Point
      Get
        Return Region.Location
      End Get
      Set(value As Point)
        Region.Location = value
      End Set
    End Property
    ''' <summary>
    ''' With Region (0,0,100,50) and a margin of 2 on every side, this returns left/top/right/bottom
    ''' (2,2,98,48). The setter reverses the calculation and grows the given rectangle by the margin
    ''' to rebuild Region.
    ''' </summary>
    Public Property ContentRegion() As Rectangle
      Get
        Return Rectangle.FromLTRB(Region.Left + m_margin.Left, Region.Top + m_margin.Top, Region.Right - m_margin.Right, Region.Bottom - m_margin.Bottom)
      End Get
      Set(value As Rectangle)
        Region = Rectangle.FromLTRB(value.Left - m_margin.Left, value.Top - m_margin.Top, value.Right + m_margin.Right, value.Bottom + m_margin.Bottom)
      End Set
    End Property
    ''' <summary>
    ''' Insets by margin plus padding. With Region (0,0,100,50), margin 2 and padding 3, this yields
    ''' (5,5,95,45). The setter adds both back to rebuild Region.
    ''' </summary>
    Public Property ClientRegion() As Rectangle
      Get
        Return Rectangle.FromLTRB(Region.Left + (m_margin.Left + m_padding.Left), Region.Top + (m_margin.Top + m_padding.Top), Region.Right - (m_margin.Right + m_padding.Right), Region.Bottom - (m_margin.Bottom + m_padding.Bottom))
      End Get
      Set(value As Rectangle)
        Region = Rectangle.FromLTRB(value.Left - (m_margin.Left + m_padding.Left), value.Top - (m_margin.Top + m_padding.Top), value.Right + (m_margin.Right + m_padding.Right), value.Bottom + (m_margin.Bottom + m_padding.Bottom))
      End Set
    End Property


    ''' <summary>
    ''' No-op in the base class; derived elements override it to position their children inside
    ''' their own Region.
    ''' </summary>
    Public Overridable Sub PerformLayout()

    End Sub
  End Class
  ''' <summary>
  ''' A ribbon tab owning an ordered list of panels; Visible also marks it as the active tab when
  ''' painting.
  ''' </summary>
  Public NotInheritable Class EH_RibbonTab
    Inherits EH_RibbonControlLayout
    Implements IEH_RibbonInteractiveObject

#Region "Members"
    ''' <summary>
    ''' The owner supplies the font, back colour and client rectangle used when painting.
    ''' </summary>
    Protected m_owner As EH_RibbonControl
    Protected m_panels As List(Of EH_RibbonPanel)
    ''' <summary>
    ''' Created on first demand for proxies without a subcategory, named after the tab and placed at
    ''' index 0.
    ''' </summary>
    Protected m_defaultpanel As EH_RibbonPanel
    ''' <summary>
    ''' Rectangle that holds the tab's caption; the active pane is drawn starting at its bottom
    ''' edge.
    ''' </summary>
    Protected m_tabgrip As Rectangle
    Protected m_name As String

    Public Sub New(ByVal nOwner As EH_RibbonControl, ByVal nName As String)
      m_owner = nOwner
      Name = nName
      m_panels = New List(Of EH_RibbonPanel)
    End Sub

    Public Property Owner() As EH_RibbonControl
      Get
        Return m_owner
      End Get
      Set(value As EH_RibbonControl)
        m_owner = value
      End Set
    End Property
    Public Property Name() As String
      Get
        Return m_name
      End Get
      Set(value As String)
        ' The field is only written here, including from the constructor, so m_name is never
        ' Nothing.
        If (value Is Nothing) Then value = String.Empty
        m_name = value
      End Set
    End Property

    Public Property Grip() As Rectangle
      Get
        Return m_tabgrip
      End Get
      Set(value As Rectangle)
        m_tabgrip = value
      End Set
    End Property
#End Region

#Region "Modifiers"
    ''' <summary>
    ''' Returns False for a null proxy or one not exposed in the UI; otherwise returns whatever the
    ''' chosen panel's AddItem reports.
    ''' </summary>
    Public Function RegisterItem(proxy As Kernel.EH_ObjectProxy) As Boolean
      If (proxy Is Nothing) Then Return False
      If (proxy.ExposeInUI = False) Then Return False

      Dim pnl As EH_RibbonPanel = Nothing
      If (proxy.TypeDescription.HasSubCategory = False) Then
        If (m_defaultpanel Is Nothing) Then
          m_defaultpanel = New EH_RibbonPanel()
          m_defaultpanel.Name = Name
          AddPanel(m_defaultpanel, 0)
        End If
        pnl = m_defaultpanel
      Else
        ' The search covers every panel, including the default one, so a subcategory equal to the
        ' tab's name lands in the default panel.
        For Each PANEL_i As EH_RibbonPanel In m_panels
          If (PANEL_i.Name = proxy.SubCategory) Then
            pnl = PANEL_i
            Exit For
          End If
        Next
      End If

      ' No panel matched the subcategory, so a new one is appended after the existing panels.
      If (pnl Is Nothing) Then
        pnl = New EH_RibbonPanel
        pnl.Name = proxy.SubCategory
        AddPanel(pnl)
      End If

      Dim itm As New EH_RibbonItem(proxy)
      Return pnl.AddItem(itm)
    End Function


    ''' <summary>
    ''' Rejects a panel already in this tab, using List.Contains equality, and makes this tab its
    ''' owner; it does not remove the panel from any other tab's list.
    ''' </summary>
    Public Function AddPanel(nPanel As EH_RibbonPanel) As Boolean
      If (m_panels.Contains(nPanel)) Then Return False
      nPanel.Owner = Me
      m_panels.Add(nPanel)
      Return True
    End Function
    ''' <summary>
    ''' List.Insert throws ArgumentOutOfRangeException when at is negative or greater than the panel
    ''' count.
    ''' </summary>
    Public Function AddPanel(nPanel As EH_RibbonPanel, at As Integer) As Boolean
      If (m_panels.Contains(nPanel)) Then Return False
      nPanel.Owner = Me
      m_panels.Insert(at, nPanel)
      Return True
    End Function
    ''' <summary>
    ''' Clears the panel's owner before dropping it, so a removed panel no longer points back at
    ''' this tab.
    ''' </summary>
    Public Function RemovePanel(nPanel As EH_RibbonPanel) As Boolean
      If Not m_panels.Contains(nPanel) Then Return False
      nPanel.Owner = Nothing
      m_panels.Remove(nPanel)
      Return True
    End Function

    ''' <summary>
    ''' List.Sort uses the default comparer, so EH_RibbonPanel must be comparable or this throws.
    ''' Sorting can move the default panel away from index 0.
    ''' </summary>
    Public Sub Sort()
      m_panels.Sort()
      For Each PANEL_i As EH_RibbonPanel In m_panels
        PANEL_i.Sort()
      Next
    End Sub

    Public ReadOnly Property Panels As List(Of EH_RibbonPanel)
      Get
        Return m_panels
      End Get
    End Property
#End Region

#Region "Layout"
    ''' <summary>
    ''' Skips layout when there are no panels or the client area is under 10 pixels in either
    ''' direction; panels then keep their previous geometry.
    ''' </summary>
    Public Overrides Sub PerformLayout()
      If (m_panels.Count = 0) Then Return

      Dim content As Rectangle = Me.ClientRegion
      If (content.Width < 10) Then Return
      If (content.Height < 10) Then Return


      Dim total_width As Integer
      ' Every panel starts at its widest size for the available height and is made visible.
      For Each panel As EH_RibbonPanel In m_panels
        panel.Region.Width = panel.MaximumWidth(content.Height)
        panel.Visible = True
      Next

      total_width = PanelTotalWidth()
      Dim max_width As Integer = content.Width
      ' Repeatedly shrinks the currently widest panel, subtracting only the width it lost instead
      ' of re-summing. For example, with widths 300 and 200 in 450 pixels, one shrink of the first
      ' panel to 240 gives a total of 440 and ends the loop. The loop also stops when the widest
      ' panel refuses to shrink, even if others still could.
      While (total_width > max_width)
        Dim indx As Integer = WidestPanel()
        If (indx < 0) Then Exit While

        Dim lw, rw As Integer
        lw = m_panels(indx).Region.Width

        If Not m_panels(indx).Shrink() Then
          Exit While
        End If
        rw = m_panels(indx).Region.Width

        total_width -= (lw - rw)
      End While
      ' Panels can still overflow the client width if shrinking stopped early.
      StackPanelsLeftToRight()
    End Sub
    ''' <summary>
    ''' Places panels edge to edge from the client's left side at full client height. With client X
    ''' 5 and widths 100 and 80, they start at X 5 and 105. Each panel lays out its contents only
    ''' after its own rectangle is final.
    ''' </summary>
    Protected Sub StackPanelsLeftToRight()
      If (m_panels.Count = 0) Then Return

      Dim content As Rectangle = Me.ClientRegion
      Dim cdx As Integer = content.X
      For i As Integer = 0 To m_panels.Count - 1
        m_panels(i).Region.Y = content.Y
        m_panels(i).Region.X = cdx
        m_panels(i).Region.Height = content.Height
        cdx = m_panels(i).Region.Right

        m_panels(i).PerformLayout()
      Next
    End Sub
    Protected Function PanelTotalWidth() As Integer
      Dim sum As Integer = 0
      For Each panel As EH_RibbonPanel In m_panels
        sum += panel.Region.Width
      Next
      Return sum
    End Function
    ''' <summary>
    ''' Uses &gt;= so ties go to the later panel; returns -1 for an empty list.
    ''' </summary>
    Protected Function WidestPanel() As Integer
      Dim width, difference, index As Integer
      width = 0 : index = -1
      For i As Integer = 0 To m_panels.Count - 1
        difference = m_panels(i).Region.Width
        If (difference >= width) Then
          width = difference
          index = i
        End If
      Next
      Return index
    End Function
    ''' <summary>
    ''' Uses &lt;= so ties go to the later panel; every width passes the first comparison, so -1
    ''' comes back only for an empty list.
    ''' </summary>
    Protected Function ThinnestPanel() As Integer
      Dim width, difference, index As Integer
      width = Integer.MaxValue : index = -1
      For i As Integer = 0 To m_panels.Count - 1
        difference = m_panels(i).Region.Width
        If (difference <= width) Then
          width = difference
          index = i
        End If
      Next
      Return index
    End Function
#End Region

#Region "Interactions"
    ''' <summary>
    ''' A hidden tab, or a point outside its content rectangle, shows nothing; otherwise the first
    ''' panel that shows a tooltip ends the search.
    ''' </summary>
    Public Function DisplayTooltip(sender As EH_RibbonControl, e As EH_RibbonMouseEventArgs) As Boolean
      If Not Visible Then Return False
      If Not Me.Contains(e.Location) Then Return False

      For Each panel As EH_RibbonPanel In m_panels
        If panel.DisplayTooltip(sender, e) Then Return True
      Next

      Return False
    End Function
    ''' <summary>
    ''' Panels are asked in list order, and the first Handled or Handled_Redraw result is returned
    ''' at once; any other result moves on to the next panel.
    ''' </summary>
    Public Function MouseClick(sender As EH_RibbonControl, e As EH_RibbonMouseEventArgs) As EH_RibbonMouseEvent
      If Not Visible Then Return EH_RibbonMouseEvent.Ignored
      If Not Me.Contains(e.Location) Then Return EH_RibbonMouseEvent.Ignored

      For Each panel As EH_RibbonPanel In m_panels
        Select Case (panel.MouseClick(sender, e))
          Case EH_RibbonMouseEvent.Handled : Return EH_RibbonMouseEvent.Handled
          Case EH_RibbonMouseEvent.Handled_Redraw : Return EH_RibbonMouseEvent.Handled_Redraw
        End Select
      Next
      Return EH_RibbonMouseEvent.Ignored
    End Function
    ''' <summary>
    ''' Same visibility check, hit test and first-handler dispatch as MouseClick.
    ''' </summary>
    Public Function MouseDoubleClick(sender As EH_RibbonControl, e As EH_RibbonMouseEventArgs) As EH_RibbonMouseEvent
      If Not Visible Then Return EH_RibbonMouseEvent.Ignored
      If Not Me.Contains(e.Location) Then Return EH_RibbonMouseEvent.Ignored

      For Each panel As EH_RibbonPanel In m_panels
        Select Case (panel.MouseDoubleClick(sender, e))
          Case EH_RibbonMouseEvent.Handled : Return EH_RibbonMouseEvent.Handled
          Case EH_RibbonMouseEvent.Handled_Redraw : Return EH_RibbonMouseEvent.Handled_Redraw
        End Select
      Next
      Return EH_RibbonMouseEvent.Ignored
    End Function
    Public Function MouseDown(sender As EH_RibbonControl, e As EH_RibbonMouseEventArgs) As EH_RibbonMouseEvent
      If Not Visible Then Return EH_RibbonMouseEvent.Ignored
      If Not Me.Contains(e.Location) Then Return EH_RibbonMouseEvent.Ignored

      For Each panel As EH_RibbonPanel In m_panels
        Select Case (panel.MouseDown(sender, e))
          Case EH_RibbonMouseEvent.Handled : Return EH_RibbonMouseEvent.Handled
          Case EH_RibbonMouseEvent.Handled_Redraw : Return EH_RibbonMouseEvent.Handled_Redraw
        End Select
      Next
      Return EH_RibbonMouseEvent.Ignored
    End Function
    ''' <summary>
    ''' Moves outside the content rectangle are ignored here, so panels only see moves that land
    ''' inside this tab.
    ''' </summary>
    Public Function MouseMove(sender As EH_RibbonControl, e As EH_RibbonMouseEventArgs) As EH_RibbonMouseEvent
      If Not Visible Then Return EH_RibbonMouseEvent.Ignored
      If Not Me.Contains(e.Location) Then Return EH_RibbonMouseEvent.Ignored

      For Each panel As EH_RibbonPanel In m_panels
        Select Case (panel.MouseMove(sender, e))
          Case EH_RibbonMouseEvent.Handled : Return EH_RibbonMouseEvent.Handled
          Case EH_RibbonMouseEvent.Handled_Redraw : Return EH_RibbonMouseEvent.Handled_Redraw
        End Select
      Next
      Return EH_RibbonMouseEvent.Ignored
    End Function
    Public Function MouseUp(sender As EH_RibbonControl, e As EH_RibbonMouseEventArgs) As EH_RibbonMouseEvent
      If Not Visible Then Return EH_RibbonMouseEvent.Ignored
      If Not Me.Contains(e.Location) Then Return EH_RibbonMouseEvent.Ignored

      For Each panel As EH_RibbonPanel In m_panels
        Select Case (panel.MouseUp(sender, e))
          Case EH_RibbonMouseEvent.Handled : Return EH_RibbonMouseEvent.Handled
          Case EH_RibbonMouseEvent.Handled_Redraw : Return EH_RibbonMouseEvent.Handled_Redraw
        End Select
      Next
      Return EH_RibbonMouseEvent.Ignored
    End Function
#End Region

#Region "Painting"
    ''' <summary>
    ''' The active tab paints its pane first and its panels over it; an inactive tab paints only its
    ''' caption.
    ''' </summary>
    Public Sub RenderTab(g As Graphics)
      If Visible Then
        DrawActiveTab(g)
        For Each panel As EH_RibbonPanel In m_panels
          panel.RenderPanel(g)
        Next
      Else
        DrawInactiveTab(g)
      End If
    End Sub

    Private Sub DrawInactiveTab(g As Graphics)
      DrawTabGripText(g, System.Drawing.SystemColors.ControlDarkDark, 1)
    End Sub
    Private Sub DrawActiveTab(g As Graphics)
      DrawTabPane(g)
      DrawTabGripText(g, System.Drawing.SystemColors.WindowText, -1)
    End Sub
    ''' <summary>
    ''' Inactive captions are drawn one pixel lower in a darker colour, and active ones one pixel
    ''' higher. The brush is disposed after each call.
    ''' </summary>
    Private Sub DrawTabGripText(g As Graphics, c As Color, Optional y_offset As Integer = 0)
      Dim br As New System.Drawing.SolidBrush(c)
      Dim gr As Rectangle = m_tabgrip
      gr.Y += y_offset
      g.DrawString(m_name, Owner.Font, br, gr, EH_RibbonPainter.Format_Center)
      br.Dispose()
    End Sub
    ''' <summary>
    ''' The pane spans the owner's client area below the grip. With a 400x120 owner and a grip at Y
    ''' 0 that is 24 high, the area becomes Y 24, width 399 and height 95; the one-pixel reduction
    ''' keeps the outline's right and bottom edges inside the control.
    ''' </summary>
    Private Sub DrawTabPane(g As Graphics)
      Dim ribbons_client As Rectangle = Me.Grip
      Dim ribbons_area As Rectangle = Owner.ClientRectangle
      Dim brs_tabfill As Brush = EH_RibbonPainter.TabPaneBrush(ribbons_area, Owner.BackColor)
      ' Outline colour is the window text colour at alpha 100 of 255.
      Dim prn_outline As Pen = New System.Drawing.Pen(Color.FromArgb(100, System.Drawing.SystemColors.WindowText))

      ribbons_area.Width -= 1
      ribbons_area.Height -= 1
      ribbons_area.Height -= ribbons_client.Height
      ribbons_area.Y = ribbons_client.Bottom

      Dim path_tab As GraphicsPath = EH_RibbonPainter.TabOuterBorder(ribbons_client, ribbons_area)


      ' The smoothing mode stays set on g afterwards, so the panels rendered next in RenderTab
      ' also draw with high-quality smoothing.
      g.SmoothingMode = SmoothingMode.HighQuality
      g.FillPath(brs_tabfill, path_tab)
      g.DrawPath(prn_outline, path_tab)

      brs_tabfill.Dispose()
      path_tab.Dispose()
      prn_outline.Dispose()
    End Sub
#End Region


  End Class

End Namespace
