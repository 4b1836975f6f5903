' Shows one category's object proxies as a grid of icons with the category name under a separator
' line, and turns mouse input into canvas actions. RegisterObject and PromoteObject fill m_Objects
' and m_Order. DrawContent paints everything into a cached bitmap through DrawControlFrame and
' DrawMRUItems, and the Paint handler only copies that bitmap to the screen. DrawMRUItems rebuilds
' m_HitStages on every redraw, and the click, drag, context-menu, tooltip and ColumnCount code all
' read that list, so they act on the layout from the last DrawContent call. Dragging the padding
' border outside the frame resizes the control in whole icon-column steps.
#Region "Usings"

Imports Grasshopper.Kernel
Imports Grasshopper.GUI
Imports System.Collections.Generic
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.GUI.HTML
Imports Grasshopper.Plugin
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Windows.Forms
Imports System

#End Region

Namespace GUI
Public Class EH_CategoryFrontend
    Inherits UserControl

#Region "Basic Data"

    ''' <summary>
    ''' Orders proxies by Name with String.CompareTo, which compares by the current culture rather
    ''' than ordinally.
    ''' </summary>
    Public Class ComponentComparer : Implements IComparer(Of EH_ObjectProxy)
        Public Function Compare(ByVal x As EH_ObjectProxy, ByVal y As EH_ObjectProxy) As Integer Implements System.Collections.Generic.IComparer(Of EH_ObjectProxy).Compare
            Return x.Name.CompareTo(y.Name)
        End Function
    End Class

    ''' <summary>
    ''' AllPaintingInWmPaint and the empty OnPaintBackground below work together: the cached bitmap
    ''' covers the whole client area, so skipping the background erase avoids flicker.
    ''' </summary>
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.ResizeRedraw, True)

    End Sub

    ''' <summary>
    ''' Display order: each entry is a position in m_Objects, and entry 0 is drawn first. It gets
    ''' one entry per registered object.
    ''' </summary>
    Protected m_Order As New List(Of Integer)
    Protected m_Objects As New List(Of EH_ObjectProxy)

    ''' <summary>
    ''' Icon rectangles from the most recent layout, in client coordinates. Each object appears at
    ''' most once, and objects that did not fit are absent.
    ''' </summary>
    Protected m_HitStages As New List(Of EH_ObjectHitStage)

    Protected m_Category As String = Nothing

    Protected m_IsFlyout As Boolean = False
    Protected m_ImgContent As Bitmap

    ''' <summary>
    ''' Holds screen coordinates while resizing, because the control's own origin moves as it
    ''' resizes. Holds client coordinates while dragging an icon.
    ''' </summary>
    Protected m_MouseDown As Point
    Protected m_DragObject As EH_ObjectProxy
    Protected m_StartSize As Size
    Protected m_Dragging As Boolean = False
    Protected m_Resizing As Boolean = False

    ''' <summary>
    ''' Duplicates are ignored. The new order entry equals the old count, which is the index the
    ''' object just received in m_Objects, so the two lists stay the same length. The first
    ''' registered object supplies the category name unless one was already set.
    ''' </summary>
    Public Sub RegisterObject(ByVal nObject As EH_ObjectProxy)

        If m_Objects.Contains(nObject) = True Then Return
        m_Objects.Add(nObject)
        m_Order.Add(m_Order.Count)

        If m_Category Is Nothing Then
            m_Category = nObject.Category
        End If

    End Sub
    ''' <summary>
    ''' List(Of Integer).Remove removes by value, not by position, so this moves the object's index
    ''' to the front. Example: promoting the object at index 2 turns order {0,1,2,3} into {2,0,1,3},
    ''' and its icon is then drawn first.
    ''' </summary>
    Public Sub PromoteObject(ByVal nObject As EH_ObjectProxy)

        If m_Objects.Contains(nObject) = False Then Return

        Dim index As Integer = m_Objects.IndexOf(nObject)
        If index >= 0 Then
            m_Order.Remove(index)
            m_Order.Insert(0, index)
        End If
        DrawContent()

    End Sub
    ''' <summary>
    ''' Only m_Objects is reordered, and no redraw follows. m_Order still holds positions, so after
    ''' the sort each order entry refers to whichever object now sits at that position.
    ''' </summary>
    Public Sub SortObjects()

        m_Objects.Sort(New ComponentComparer)

    End Sub
    ''' <summary>
    ''' Setting the category redraws at once so the caption updates.
    ''' </summary>
    <ComponentModel.Description("Name of panel")> _
    <ComponentModel.Category("Appearance")> Public Property Category() As String
        Get
            Return m_Category
        End Get
        Set(ByVal value As String)
            m_Category = value
            DrawContent()
        End Set
    End Property
    Public ReadOnly Property ObjectCount() As Integer
        Get
            Return m_Objects.Count
        End Get
    End Property
    ''' <summary>
    ''' Shares the same field as Category, but setting it does not redraw.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return m_Category
        End Get
        Set(ByVal value As String)
            m_Category = value
        End Set
    End Property
    ''' <summary>
    ''' The popup receives this control and the same object list. The form-closing handler resets
    ''' the flyout flag, and the popup is shown owned by the containing form.
    ''' </summary>
    Public Sub DisplayFlyout()

        If m_Objects.Count = 0 Then Return

        Dim Form As New EH_CategoryFrontEndPopup
        Form.Font = Me.Font
        Form.RegisterObjectCollection(Me, m_Objects)
        AddHandler Form.FormClosing, AddressOf FlyoutClosing
        m_IsFlyout = True
        DrawContent()
        Form.Show(FindForm)

    End Sub
    Private Sub FlyoutClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)

        m_IsFlyout = False
        DrawContent()

    End Sub

#End Region

#Region "Main Drawing"

    ''' <summary>
    ''' Replaces the back buffer with a new 24-bit bitmap at the current control size and disposes
    ''' the old one first.
    ''' </summary>
    Protected Sub RecreateBuffer()

        If Me.m_ImgContent IsNot Nothing Then
            Me.m_ImgContent.Dispose()
            Me.m_ImgContent = Nothing
        End If

        Me.m_ImgContent = New Bitmap(Me.Width, Me.Height, PixelFormat.Format24bppRgb)

    End Sub
    ''' <summary>
    ''' The buffer is rebuilt when it is missing or its size no longer matches the control. Refresh
    ''' then raises Paint, which copies the finished bitmap to the screen.
    ''' </summary>
    Public Sub DrawContent()

        If Me.m_ImgContent Is Nothing Then RecreateBuffer()
        If (Me.m_ImgContent.Width <> Me.Width) Or (Me.m_ImgContent.Height <> Me.Height) Then RecreateBuffer()

        Dim G As Graphics = Graphics.FromImage(Me.m_ImgContent)

        'Clear Canvas
        G.Clear(Me.BackColor)
        DrawControlFrame(G)
        G.Dispose()
        Me.Refresh()

    End Sub
    ''' <summary>
    ''' Draws in layers: rounded surface, icons, caption, fold-out marker, then the separator line.
    ''' The icons must be drawn before the marker check, because DrawMRUItems is what refills
    ''' m_HitStages.
    ''' </summary>
    Protected Sub DrawControlFrame(ByVal G As Graphics)

        Dim FrameRect As Rectangle = FrameRegion()

        G.SmoothingMode = SmoothingMode.HighQuality
        G.TextRenderingHint = TextRenderingHint.ClearTypeGridFit

        '
        '' Draw the Surface of our control
        '
        Dim surface As New EH_UI_Box(FrameRect, EH_Box_Palette.White, 15.0F, 3)
        surface.RenderToDevice(G, False, False)
        surface = Nothing

        '
        '' Draw Objects
        '
        DrawMRUItems(G)

        '
        '' Draw the Text
        '
        Dim catStr As String = m_Category
        ' A category that was never set is shown as a placeholder caption instead of being passed
        ' as Nothing to MeasureString.
        If catStr Is Nothing Then catStr = "--"

        Dim txtSize As SizeF = G.MeasureString(catStr, Me.Font)
        ' The separator sits 6 px above the caption's height measured from the frame bottom.
        ' Example: frame bottom 100 and text height 13 give a line at y 81, with a light line at
        ' 82.
        Dim FrameSplitLine As Integer = Convert.ToInt32(FrameRect.Bottom - txtSize.Height - 6)
        Dim FontBrush As New SolidBrush(Me.ForeColor)
        ' The caption is centred within the frame width minus 10, which leaves room at the right
        ' for the fold-out icon.
        G.DrawString(catStr, Me.Font, FontBrush, FrameRect.Left + 0.5F * (FrameRect.Width - 10) - 0.5F * txtSize.Width, FrameRect.Bottom - 15)
        FontBrush.Dispose()

        ' The fold-out marker appears only when fewer objects were laid out than are registered,
        ' meaning some did not fit.
        If Me.m_HitStages.Count < Me.m_Objects.Count Then
            G.DrawImage(My.Resources.FoldOutIcon, FrameRect.Right - 15, FrameRect.Bottom - 15, 14, 14)
        End If

        Using DarkPen As New Pen(Color.FromArgb(100, 0, 0, 0))
            G.DrawLine(DarkPen, FrameRect.Left + 2, FrameSplitLine, FrameRect.Right - 2, FrameSplitLine)
        End Using
        Using LightPen As New Pen(Color.FromArgb(200, 255, 255, 255))
            G.DrawLine(LightPen, FrameRect.Left + 2, FrameSplitLine + 1, FrameRect.Right - 2, FrameSplitLine + 1)
        End Using

    End Sub
    ''' <summary>
    ''' Lays icons out in rows 26 px apart, in m_Order order. Columns are spread so the last one
    ''' touches the right edge of the content area. Example: width 80 gives floor(80/26) = 3 columns
    ''' and a step of (80-26)/2 = 27, so icons start at 0, 27 and 54. Layout stops when an icon
    ''' would cross the bottom edge or when every object has been placed.
    ''' </summary>
    Protected Sub DrawMRUItems(ByVal G As Graphics)

        m_HitStages.Clear()
        ' Nearest-neighbour scaling keeps 24 px icons sharp when they are drawn at 24x24.
        G.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
        If m_Objects.Count = 0 Then Return

        Dim ContentRect As Rectangle = ContentRegion()
        ' A content area shorter than one icon, or narrower than 26 px, shows no icons and leaves
        ' m_HitStages empty.
        If ContentRect.Height < 24 Then Return
        Dim colCount As Integer = Convert.ToInt32(System.Math.Floor(ContentRect.Width / 26.0))
        If colCount = 0 Then Return
        Dim colDelta As Double
        If colCount = 1 Then
            colDelta = 26
        Else
            colDelta = (ContentRect.Width - 26) / (colCount - 1)
        End If

        Dim index As Integer = 0
        ' The outer loop has no real bound; the Return statements inside end it.
        For j As Integer = 0 To Integer.MaxValue
            For i As Integer = 0 To colCount - 1

                Dim HitRect As Rectangle = New Rectangle(CInt(ContentRect.Left + i * colDelta), ContentRect.Top + j * 26, 24, 24)
                If HitRect.Bottom > ContentRect.Bottom Then Return

                Dim HitStage As New EH_ObjectHitStage
                HitStage.m_Source = m_Objects(Me.m_Order(index))
                ' The clickable area is 2 px larger than the icon on each side, so 28x28.
                HitStage.m_Stage = Rectangle.Inflate(HitRect, 2, 2)
                m_HitStages.Add(HitStage)

                Dim IconImg As Bitmap = HitStage.m_Source.Icon
                ' Proxies without an icon get the default white icon.
                If IconImg Is Nothing Then IconImg = My.Resources.Default_24x24_WhiteIcon
                G.DrawImage(IconImg, HitRect)
                index += 1
                If index = m_Objects.Count Then Return

            Next
        Next

    End Sub
    ''' <summary>
    ''' Takes the client area minus padding. The extra -1 keeps the right and bottom edges inside
    ''' the bitmap so the frame border can be drawn.
    ''' </summary>
    Protected Function FrameRegion() As Rectangle

        Return New Rectangle(Me.Padding.Left, Me.Padding.Top, Me.Width - Me.Padding.Horizontal - 1, Me.Height - Me.Padding.Vertical - 1)

    End Function
    ''' <summary>
    ''' Moves left and top in by 3 px while the right edge stays put. The bottom moves up 17 px to
    ''' leave a strip for the caption.
    ''' </summary>
    Protected Function ContentRegion() As Rectangle

        Dim TempRect As Rectangle = FrameRegion()
        TempRect.X += 3
        TempRect.Y += 3
        TempRect.Width -= 3
        TempRect.Height -= 20
        Return TempRect

    End Function
    ''' <summary>
    ''' Gives the control width whose content area fits exactly N icon columns. Example: with zero
    ''' padding and N = 4, the result is 104 + 3 + 0 + 1 = 108. That makes the frame 107 wide and
    ''' the content 104 wide, which floor(104/26) turns into 4 columns.
    ''' </summary>
    Protected Function ControlWidthForNButtons(ByVal N As Integer) As Integer

        Dim FrameRect As Rectangle = FrameRegion()
        Dim TempRect As Rectangle = ContentRegion()
        Dim ContentWidth As Integer = 26 * N
        Dim TotalWidth As Integer = ContentWidth + (FrameRect.Width - TempRect.Width) + Me.Padding.Horizontal + 1

        Return TotalWidth

    End Function
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
    End Sub

#End Region

#Region "Control Events"

    Private Sub EH_CategoryFrontend_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        If m_ImgContent Is Nothing Then Return
        e.Graphics.DrawImage(m_ImgContent, 0, 0)

    End Sub
    ''' <summary>
    ''' Clicks are ignored during a resize. A hit starts a placement interaction for that proxy's
    ''' Guid on the active canvas and gives the canvas focus. Nothing happens if no canvas is
    ''' active.
    ''' </summary>
    Private Sub EH_CategoryFrontend_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick

        If m_Resizing Then Return
        For Each HitStage As EH_ObjectHitStage In m_HitStages
            If HitStage.m_Stage.Contains(e.Location) Then

                Dim ActiveCanvas As EH_Canvas = EH_InstanceServer.ActiveCanvas
                If ActiveCanvas Is Nothing Then Return

                Dim Interaction As New EH_Canvas.EH_DumpInteraction(ActiveCanvas, HitStage.m_Source.Guid)
                ActiveCanvas.ActiveInteraction = Interaction
                ActiveCanvas.Select()
                ClearMouseCacheData()
                Return

            End If
        Next

    End Sub
    ''' <summary>
    ''' Left presses fall into three zones. Within 16 px of the frame bottom they open the flyout.
    ''' Outside the frame, in the padding, they start a resize. Elsewhere they start a drag if they
    ''' land on an icon. Right presses on an icon open a help menu for it.
    ''' </summary>
    Private Sub EH_CategoryFrontend_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

        m_TooltipTracker.Stop()
        Select Case e.Button

            Case Windows.Forms.MouseButtons.Left
                ClearMouseCacheData()
                Dim FrameRect As Rectangle = FrameRegion()
                If FrameRect.Contains(e.Location) Then

                    Dim MLoc As Point = e.Location
                    If Math.Abs(MLoc.Y - FrameRect.Bottom) < 16 Then
                        DisplayFlyout()
                        Return
                    End If

                Else

                    m_StartSize = Me.Size
                    m_MouseDown = Cursor.Position
                    m_Resizing = True
                    Return

                End If

                For Each HitStage As EH_ObjectHitStage In m_HitStages
                    If HitStage.m_Stage.Contains(e.Location) Then
                        m_MouseDown = e.Location
                        m_DragObject = HitStage.m_Source
                        m_Dragging = True
                        Return
                    End If
                Next
                ClearMouseCacheData()

            Case Windows.Forms.MouseButtons.Right
                For Each HitStage As EH_ObjectHitStage In m_HitStages
                    If HitStage.m_Stage.Contains(e.Location) Then

                        Dim ddMenu As New ToolStripDropDownMenu
                        Dim dd As ToolStripItem
                        ' The proxy is stored in the item's Tag so HelpClicked can find which
                        ' object was chosen.
                        dd = ddMenu.Items.Add(String.Format("Help on ""{0}""…", HitStage.m_Source.Name), My.Resources.Help_Help, AddressOf HelpClicked)
                        dd.Tag = HitStage.m_Source
                        ddMenu.Show(Me, e.Location)
                        Return

                    End If
                Next

        End Select

    End Sub
    ''' <summary>
    ''' Help is shown only for proxies whose new instance is an EH_DefinitionObject. The popup opens
    ''' at the cursor, owned by the containing form.
    ''' </summary>
    Private Sub HelpClicked(ByVal sender As Object, ByVal e As EventArgs)


        Dim mnu As ToolStripItem
        mnu = DirectCast(sender, ToolStripItem)
        If mnu.Tag Is Nothing Then Return

        Dim proxy As Kernel.EH_ObjectProxy
        proxy = DirectCast(mnu.Tag, Kernel.EH_ObjectProxy)

        Dim obj As Kernel.IEH_DefinitionObject = proxy.CreateNewInstance
        If obj Is Nothing Then Return
        If TypeOf obj Is Kernel.EH_DefinitionObject = False Then Return
        Dim def As Kernel.EH_DefinitionObject = DirectCast(obj, Kernel.EH_DefinitionObject)

        Dim hlPopup As New EH_HtmlHelpPopup
        hlPopup.LoadObject(def)
        hlPopup.SetLocation(Cursor.Position)
        hlPopup.Show(FindForm)

    End Sub

    Protected WithEvents m_TooltipTracker As New EH_TooltipDelayTracker
    Protected Sub TooltipTrackerExpired(ByVal sender As EH_TooltipDelayTracker, ByVal e As EH_TooltipDelayTrackerEventArgs) Handles m_TooltipTracker.DelayExpired

        ' BeginInvoke runs the handler on the thread that owns this control, where the tooltip and
        ' control state are touched.
        BeginInvoke(New EH_TooltipDelayTracker.OnDelayExpired(AddressOf OnDelayExpired), New Object() {sender, e})

    End Sub
    ''' <summary>
    ''' A tooltip is shown only if no button is held and the cursor has not moved since tracking
    ''' started. Tooltips owned by another control are never cleared here.
    ''' </summary>
    Protected Sub OnDelayExpired(ByVal sender As EH_TooltipDelayTracker, ByVal e As EH_TooltipDelayTrackerEventArgs)

        If Control.MouseButtons <> Windows.Forms.MouseButtons.None Then

            '' Clear Tooltips if.
            If EH_Tooltip.IsOwner(Me) Then EH_Tooltip.Clear()

        ElseIf Cursor.Position <> e.CursorAtStart Then

            '' Clear old Tooltips if..
            If EH_Tooltip.IsOwner(Me) Then EH_Tooltip.Clear()

        Else

            Dim M As Point = Me.PointToClient(Cursor.Position)
            For Each Stage As EH_ObjectHitStage In m_HitStages
                If Stage.m_Stage.Contains(M) Then

                    '' If we already have a valid tooltip, don't bother recreating it.
                    If EH_Tooltip.IsOwner(Me) _
                    AndAlso EH_Tooltip.IsTag(Stage.m_Source) Then
                        EH_Tooltip.Adjust()
                        Return
                    End If

                    '' Left them tooltip at hand
                    Dim Nam As String = Stage.m_Source.Name
                    Dim Des As String = Stage.m_Source.Description
                    Dim Ico As Image = Stage.m_Source.Icon

                    EH_Tooltip.Clear()
                    EH_Tooltip.SetToolTipData(Me, Nam, Des, Nothing, Ico, Nothing)
                    EH_Tooltip.Tag = Stage.m_Source
                    Return

                End If
            Next

            '' Clear Tooltips if..
            If EH_Tooltip.IsOwner(Me) Then EH_Tooltip.Clear()

        End If

    End Sub

    Private Sub EH_CategoryFrontend_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave

        m_TooltipTracker.Stop()
        If EH_Tooltip.IsOwner(Me) Then EH_Tooltip.Clear()

    End Sub
    Private Sub EH_CategoryFrontend_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove

        Select Case e.Button

            ' A drag begins only after the pointer moves more than 5 px from the press. Example: a
            ' move of (3,4) is exactly 5 and does not start a drag, while (4,4) is about 5.66 and
            ' does. Before the drag, any pending placement interaction is cancelled, and the
            ' proxy's Guid is passed as string data with Copy effect.
            Case Windows.Forms.MouseButtons.Left
                If m_Dragging Then

                    If Me.m_DragObject IsNot Nothing Then

                        Dim MoveDelta As Double = Math.Sqrt(Math.Pow(m_MouseDown.X - e.Location.X, 2) + Math.Pow(m_MouseDown.Y - e.Location.Y, 2))
                        If MoveDelta > 5 Then

                            Dim activeCanvas As EH_Canvas = EH_InstanceServer.ActiveCanvas
                            If activeCanvas IsNot Nothing Then
                                If TryCast(activeCanvas.ActiveInteraction, EH_Canvas.EH_DumpInteraction) IsNot Nothing Then
                                    activeCanvas.ActiveInteraction = Nothing
                                End If
                            End If

                            ' DoDragDrop returns only after the drop ends, so the mouse state is
                            ' cleared afterwards.
                            Me.DoDragDrop(String.Format("{0}", Me.m_DragObject.Guid), DragDropEffects.Copy)
                            ClearMouseCacheData()

                        End If

                    End If

                ElseIf m_Resizing Then

                    ' The width grows as the cursor moves right from where the press started. It
                    ' then snaps to the first column-count width between 2 and 10 that lies within
                    ' 13 px, which is half an icon step. Example: with zero padding, starting at
                    ' 108 and moving right 20 gives 128, which snaps to 134 (five columns).
                    Dim MLoc As Point = Cursor.Position
                    Dim dX As Integer = m_MouseDown.X - MLoc.X
                    Dim NS As Size = m_StartSize
                    NS.Width -= dX

                    For i As Integer = 2 To 10
                        Dim targW As Integer = ControlWidthForNButtons(i)
                        If Math.Abs(NS.Width - targW) <= 13 Then
                            NS.Width = targW
                            Exit For
                        End If
                    Next

                    ' The width is capped at 10 columns and at the object count. The 2-column
                    ' minimum is applied last, so it wins even when fewer than two objects are
                    ' registered.
                    NS.Width = Math.Min(NS.Width, ControlWidthForNButtons(10))
                    NS.Width = Math.Min(NS.Width, ControlWidthForNButtons(m_Order.Count))
                    NS.Width = Math.Max(NS.Width, ControlWidthForNButtons(2))
                    If Me.Width <> NS.Width Then Me.Width = NS.Width

                End If

            ' With no button held, the VSplit cursor over the padding signals the resize zone.
            ' Inside the frame, any cursor move clears this control's tooltip and restarts the 250
            ' ms hover delay.
            Case Windows.Forms.MouseButtons.None
                Dim FrameRect As Rectangle = FrameRegion()
                If FrameRect.Contains(e.Location) Then

                    '' Set Cursor Appropriately
                    Me.Cursor = Cursors.Default

                    '' Deal with Tooltips
                    If m_TooltipTracker.TrackFrom <> Cursor.Position Then
                        If EH_Tooltip.IsOwner(Me) Then EH_Tooltip.Clear()
                        m_TooltipTracker.Start(250)
                    End If

                Else

                    Me.Cursor = Cursors.VSplit

                End If

        End Select

    End Sub
    Private Sub EH_CategoryFrontend_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

        ClearMouseCacheData()

    End Sub
    ''' <summary>
    ''' Ends any drag or resize and resets the cursor. It is called after clicks, drops, mouse-up
    ''' and at the start of each left press.
    ''' </summary>
    Protected Sub ClearMouseCacheData()

        m_Resizing = False
        m_Dragging = False
        m_MouseDown = Point.Empty
        m_StartSize = Size.Empty
        m_DragObject = Nothing
        Me.Cursor = Cursors.Default

    End Sub
    ''' <summary>
    ''' Reads the column count from the last layout by finding the first hit stage whose Y is
    ''' greater than the first one's. It returns 0 before any icons are laid out, and the total
    ''' count when all icons share one row.
    ''' </summary>
    Public Property ColumnCount() As Integer
        Get

            If m_HitStages Is Nothing Then Return -1
            If m_HitStages.Count = 0 Then Return 0
            If m_HitStages.Count = 1 Then Return 1

            Dim y As Integer = m_HitStages(0).m_Stage.Y
            For i As Integer = 1 To m_HitStages.Count - 1
                If m_HitStages(i).m_Stage.Y > y Then Return i
            Next

            Return m_HitStages.Count

        End Get
        Set(ByVal value As Integer)

            ' Values of zero or below are ignored. Others are clamped to at most 20 and at most
            ' the object count, then raised to at least 2. Example: 7 with five objects gives five
            ' columns. Setting Width raises SizeChanged, which redraws.
            If value <= 0 Then Return
            value = Math.Min(value, 20)
            value = Math.Min(value, m_Objects.Count)
            value = Math.Max(value, 2)

            Dim normControlWidth As Integer = ControlWidthForNButtons(value)
            Me.Width = normControlWidth

        End Set
    End Property

    #Region "Appearance Changes"

    ''' <summary>
    ''' Paint only copies the cached bitmap, so every appearance change must redraw the buffer to
    ''' become visible.
    ''' </summary>
    Private Sub EH_CategoryFrontend_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BackColorChanged
        DrawContent()
    End Sub
    Private Sub EH_CategoryFrontend_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
        DrawContent()
    End Sub
    Private Sub EH_CategoryFrontend_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FontChanged
        DrawContent()
    End Sub
    Private Sub EH_CategoryFrontend_ForeColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ForeColorChanged
        DrawContent()
    End Sub
    Private Sub EH_CategoryFrontend_PaddingChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PaddingChanged
        DrawContent()
    End Sub
    Private Sub EH_CategoryFrontend_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        DrawContent()
    End Sub
    Private Sub EH_CategoryFrontend_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SystemColorsChanged
        DrawContent()
    End Sub

    #End Region

    ''' <summary>
    ''' Links one laid-out icon's enlarged hit rectangle, in client coordinates, to the proxy it
    ''' represents.
    ''' </summary>
    Public Class EH_ObjectHitStage
        Public m_Stage As Rectangle
        Public m_Source As EH_ObjectProxy
    End Class

#End Region

End Class
End Namespace
