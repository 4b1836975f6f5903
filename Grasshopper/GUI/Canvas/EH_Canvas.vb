Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Specialized
Imports Grasshopper.Plugin
Imports Grasshopper.GUI.Widgets
Imports Grasshopper.GUI.Canvas.Interaction
Imports RMA.OpenNURBS

Namespace GUI.Canvas

  ''' <summary>
  ''' The control the editor draws the active definition on. It owns the viewport (pan and zoom),
  ''' the painter and the widgets, and routes mouse and key events to, in this order: the active
  ''' interaction, the captured widget or object, the widgets, the objects under the mouse and
  ''' finally its own default behaviour (wiring, selecting, dragging, panning, context menus).
  ''' </summary>
  Public Class EH_Canvas
    Inherits Control

    Public Event ViewportChanged(ByVal sender As EH_Canvas, ByVal VP As EH_Viewport)

#Region " Members "
    Protected m_Viewport As EH_Viewport
    Protected m_Painter As EH_Painter
    Protected m_Graphics As System.Drawing.Graphics
    Protected m_IdleGraphics As System.Drawing.Graphics
    Protected m_Widgets As New List(Of EH_CanvasWidget)

    Protected m_Interaction As EH_AbstractInteraction
    Protected m_ActiveObject As Object
    Protected m_ActiveWidget As EH_CanvasWidget

    Protected WithEvents m_TooltipTracker As New EH_TooltipDelayTracker

    ' Target and zoom last reported through ViewportChanged.
    Private m_ReportedTarget As Point
    Private m_ReportedZoom As Single
    ' The instance menu shown last, disposed once the next one is shown.
    Private m_InstanceMenu As ToolStripDropDown
#End Region

#Region " Construction "
    Public Sub New()
      Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or _
                  ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or _
                  ControlStyles.Selectable, True)
      m_Viewport = New EH_Viewport(New Point(10, 10), 1.0F)
      m_Painter = New EH_Painter(Me)
      m_IdleGraphics = System.Drawing.Graphics.FromImage(New Bitmap(1, 1))
      m_TooltipTracker.Delay = 350

      Dim compass As New EH_CompassWidget
      compass.Owner = Me
      m_Widgets.Add(compass)
      If (Not Me.DesignMode) Then
        For Each w As EH_CanvasWidget In m_Widgets
          w.ReadSettings(EH_InstanceServer.SettingsServer)
        Next
      End If
    End Sub
#End Region

#Region " Properties "
    Public ReadOnly Property Viewport() As EH_Viewport
      Get
        Return m_Viewport
      End Get
    End Property
    Public ReadOnly Property Painter() As EH_Painter
      Get
        Return m_Painter
      End Get
    End Property
    ''' <summary>
    ''' The Graphics being painted into; outside painting an identity-transform stand-in, so that
    ''' hit tests which need a Graphics still work.
    ''' </summary>
    Public ReadOnly Property Graphics() As System.Drawing.Graphics
      Get
        If (m_Graphics Is Nothing) Then Return m_IdleGraphics
        Return m_Graphics
      End Get
    End Property
    ''' <summary>
    ''' The definition shown, which is always the active one of the definition server.
    ''' </summary>
    Public ReadOnly Property Definition() As EH_Definition
      Get
        If (Me.DesignMode) Then Return Nothing
        Return EH_InstanceServer.ActiveDefinition
      End Get
    End Property
    Public ReadOnly Property Widgets() As List(Of EH_CanvasWidget)
      Get
        Return m_Widgets
      End Get
    End Property
    ''' <summary>
    ''' Assigning replaces (and ends) the running interaction. Nothing returns the canvas to its
    ''' default behaviour.
    ''' </summary>
    Public Property ActiveInteraction() As EH_AbstractInteraction
      Get
        Return m_Interaction
      End Get
      Set(ByVal value As EH_AbstractInteraction)
        If (m_Interaction Is value) Then Return
        If (m_Interaction IsNot Nothing) Then m_Interaction.Destroy()
        m_Interaction = value
        Me.Cursor = Cursors.Default
        Me.Invalidate()
      End Set
    End Property
    ''' <summary>
    ''' The object that captured the mouse; it gets every event until it answers Release.
    ''' </summary>
    Public Property ActiveObject() As Object
      Get
        Return m_ActiveObject
      End Get
      Set(ByVal value As Object)
        m_ActiveObject = value
      End Set
    End Property
    Public Property ActiveWidget() As EH_CanvasWidget
      Get
        Return m_ActiveWidget
      End Get
      Set(ByVal value As EH_CanvasWidget)
        m_ActiveWidget = value
      End Set
    End Property
    ''' <summary>
    ''' Milliseconds the mouse must rest on an object before its tooltip shows.
    ''' </summary>
    Public Property TooltipDelay() As Integer
      Get
        Return m_TooltipTracker.Delay
      End Get
      Set(ByVal value As Integer)
        m_TooltipTracker.Delay = value
      End Set
    End Property
#End Region

#Region " Drawing "
    ''' <summary>
    ''' Brings the viewport up to date with the control, repaints and reports a changed view.
    ''' </summary>
    Public Sub Regen()
      m_Viewport.Size = Me.ClientSize
      m_Viewport.ComputeProjection()
      If (m_Viewport.Target <> m_ReportedTarget) OrElse (m_Viewport.Zoom <> m_ReportedZoom) Then
        m_ReportedTarget = m_Viewport.Target
        m_ReportedZoom = m_Viewport.Zoom
        RaiseEvent ViewportChanged(Me, m_Viewport)
      End If
      ' Painted at once, so that animated view changes (EH_NamedView) show every frame.
      Me.Refresh()
    End Sub
    Protected Overrides Sub OnResize(ByVal e As EventArgs)
      MyBase.OnResize(e)
      If (m_Viewport Is Nothing) Then Return
      Me.Regen()
    End Sub
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
    End Sub
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
      PaintCanvas(e.Graphics)
    End Sub
    ''' <summary>
    ''' Paints background, reference boxes, every channel of the definition, the interaction
    ''' overlay and the widgets, in that order.
    ''' </summary>
    Protected Sub PaintCanvas(ByVal G As System.Drawing.Graphics)
      m_Graphics = G
      Try
        If (Me.DesignMode) Then
          m_Painter.DrawNULLBuffer()
          Return
        End If
        m_Viewport.Size = Me.ClientSize
        m_Viewport.ComputeProjection()
        m_Viewport.ApplyProjection(G)
        m_Painter.DrawBackground(m_Viewport)

        Dim doc As EH_Definition = Me.Definition
        If (doc IsNot Nothing) Then
          m_Painter.DrawReferenceBoxes(doc)
          For Each channel As EH_CanvasChannel In [Enum].GetValues(GetType(EH_CanvasChannel))
            m_Painter.DrawMiddleGround(doc, channel)
          Next
        End If

        If (m_Interaction IsNot Nothing) Then m_Interaction.Render(Me)
        For Each w As EH_CanvasWidget In m_Widgets
          w.Render(Me)
        Next
      Finally
        m_Graphics = Nothing
      End Try
    End Sub
    ''' <summary>
    ''' A thumbnail of what the canvas shows now, at most 200 pixels wide.
    ''' </summary>
    Public Function CreatePreview() As Bitmap
      Dim w As Integer = Math.Max(Me.ClientSize.Width, 1)
      Dim h As Integer = Math.Max(Me.ClientSize.Height, 1)
      Dim full As New Bitmap(w, h)
      Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(full)
      PaintCanvas(g)
      g.Dispose()

      Dim f As Double = Math.Min(1.0, 200.0 / w)
      Dim thumb As New Bitmap(full, Math.Max(1, CInt(w * f)), Math.Max(1, CInt(h * f)))
      full.Dispose()
      Return thumb
    End Function
#End Region

#Region " Widgets "
    Public Sub StoreAllPersistentWidgetSettings()
      For Each w As EH_CanvasWidget In m_Widgets
        w.WriteSettings(EH_InstanceServer.SettingsServer)
      Next
    End Sub
    Protected Function WidgetAt(ByVal pt As PointF) As EH_CanvasWidget
      For i As Integer = m_Widgets.Count - 1 To 0 Step -1
        If (m_Widgets(i).Visible AndAlso m_Widgets(i).Contains(pt)) Then Return m_Widgets(i)
      Next
      Return Nothing
    End Function
#End Region

#Region " Objects "
    ''' <summary>
    ''' Creates the object with the given component id through the component server and adds it
    ''' to the active definition with its pivot at pt (canvas coordinates). bUpdate solves and
    ''' redraws at once; callers placing many objects pass False and redraw at the end.
    ''' </summary>
    Public Function InstantiateNewObject(ByVal id As Guid, ByVal pt As PointF, ByVal bUpdate As Boolean) As Boolean
      ' As a paste does, a drop on an empty canvas starts a new active definition.
      If (Me.Definition Is Nothing) Then EH_InstanceServer.DefinitionServer.CreateNewActiveDefinition()
      Dim doc As EH_Definition = Me.Definition
      If (doc Is Nothing) Then Return False
      Dim obj As IEH_DefinitionObject = EH_InstanceServer.ComponentServer.EmitObject(id)
      If (obj Is Nothing) Then Return False

      If (obj.Attributes Is Nothing) Then obj.CreateStandAloneAttributes()
      obj.Attributes.Pivot = pt
      obj.Attributes.PerformLayout()
      If (bUpdate) Then
        doc.DeselectAll()
        obj.Attributes.Selected = True
      End If
      If (Not doc.AddObject(obj, bUpdate, True)) Then Return False
      If (bUpdate) Then Me.Regen()
      Return True
    End Function
    ''' <summary>
    ''' Hands a mouse event to an object (definition object, widget or IEH_ResponsiveCanvasObject),
    ''' which all carry the same RespondTo* methods.
    ''' </summary>
    Protected Function Respond(ByVal target As Object, ByVal eventName As String, ByVal e As Object) As EH_ObjectResponse
      If (target Is Nothing) Then Return EH_ObjectResponse.Ignore
      Dim rc As Object = CallByName(target, eventName, CallType.Method, Me, e)
      If (rc Is Nothing) Then Return EH_ObjectResponse.Ignore
      Return CType(rc, EH_ObjectResponse)
    End Function
    ''' <summary>
    ''' Offers the event to the owner of the attributes under the mouse and then to the owners of
    ''' its parents. The first owner that does not ignore it wins.
    ''' </summary>
    Protected Function RespondAt(ByVal eventName As String, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      Dim doc As EH_Definition = Me.Definition
      If (doc Is Nothing) Then Return EH_ObjectResponse.Ignore
      Dim att As IEH_Attributes = doc.FindAttribute(e.CanvasLocation, False)
      Do While att IsNot Nothing
        Dim rc As EH_ObjectResponse = Respond(att.Owner, eventName, e)
        If (rc <> EH_ObjectResponse.Ignore) Then
          If (rc = EH_ObjectResponse.Capture) Then m_ActiveObject = att.Owner
          Return rc
        End If
        att = att.Parent
      Loop
      Return EH_ObjectResponse.Ignore
    End Function
    ''' <summary>
    ''' Sends the event to the interaction, the captured widget or the captured object, if any.
    ''' Returns False when none of them holds the mouse.
    ''' </summary>
    Protected Function RespondCaptured(ByVal eventName As String, ByVal e As Object) As Boolean
      If (m_Interaction IsNot Nothing) Then
        Dim owner As EH_AbstractInteraction = m_Interaction
        If (Respond(owner, eventName, e) = EH_ObjectResponse.Release) AndAlso (m_Interaction Is owner) Then
          Me.ActiveInteraction = Nothing
        End If
        Me.Invalidate()
        Return True
      End If
      Dim release As Boolean = (eventName = "RespondToMouseUp")
      If (m_ActiveWidget IsNot Nothing) Then
        Dim rc As EH_ObjectResponse = Respond(m_ActiveWidget, eventName, e)
        If (rc = EH_ObjectResponse.Release) OrElse (release AndAlso rc <> EH_ObjectResponse.Capture) Then m_ActiveWidget = Nothing
        Return True
      End If
      If (m_ActiveObject IsNot Nothing) Then
        Dim rc As EH_ObjectResponse = Respond(m_ActiveObject, eventName, e)
        If (rc = EH_ObjectResponse.Release) OrElse (release AndAlso rc <> EH_ObjectResponse.Capture) Then m_ActiveObject = Nothing
        If (release) Then Me.Regen()
        Return True
      End If
      Return False
    End Function
#End Region

#Region " Mouse "
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
      MyBase.OnMouseDown(e)
      Me.Focus()
      HideTooltip()
      Dim ce As New EH_CanvasMouseEvent(m_Viewport, e)
      If (RespondCaptured("RespondToMouseDown", ce)) Then Return

      Dim w As EH_CanvasWidget = WidgetAt(ce.CanvasLocation)
      If (w IsNot Nothing) Then
        Dim rc As EH_ObjectResponse = w.RespondToMouseDown(Me, ce)
        If (rc = EH_ObjectResponse.Capture) Then m_ActiveWidget = w
        If (rc <> EH_ObjectResponse.Ignore) Then Me.Regen() : Return
      End If

      Dim doc As EH_Definition = Me.Definition
      If (e.Button = MouseButtons.Middle) OrElse (doc Is Nothing) Then
        Me.ActiveInteraction = New EH_PanInteraction(Me, ce)
        Return
      End If

      ' A left press on a parameter grip starts a wire, before the objects are asked, so that
      ' grips on resizable borders stay wireable.
      If (e.Button = MouseButtons.Left) Then
        Dim grip As IEH_Attributes = doc.FindAttributeByGrip(ce.CanvasLocation, False)
        If (grip IsNot Nothing) AndAlso (TypeOf grip.Owner Is IEH_Param) Then
          Dim fromOutput As Boolean = Distance(grip.OutputGrip, ce.CanvasLocation) <= Distance(grip.InputGrip, ce.CanvasLocation)
          Me.ActiveInteraction = New EH_WireInteraction(Me, ce, DirectCast(grip.Owner, IEH_Param), fromOutput)
          Return
        End If
      End If

      If (RespondAt("RespondToMouseDown", ce) <> EH_ObjectResponse.Ignore) Then Me.Regen() : Return

      Select Case e.Button
        Case MouseButtons.Left
          ' Otherwise select (Shift adds, Control removes, both toggle) and drag the selection,
          ' or start a window selection on empty canvas.
          Dim bAdd As Boolean = (Control.ModifierKeys And Keys.Shift) = Keys.Shift
          Dim bRemove As Boolean = (Control.ModifierKeys And Keys.Control) = Keys.Control
          doc.Select(ce.CanvasLocation, bAdd, bRemove)
          Dim att As IEH_Attributes = doc.FindAttribute(ce.CanvasLocation, True)
          If (att IsNot Nothing) AndAlso att.Selected Then
            Me.ActiveInteraction = New EH_DragInteraction(Me, ce)
          ElseIf (att Is Nothing) Then
            Me.ActiveInteraction = New EH_WindowSelectInteraction(Me, ce)
          End If
          Me.Regen()

        Case MouseButtons.Right
          Dim att As IEH_Attributes = doc.FindAttribute(ce.CanvasLocation, False)
          If (att Is Nothing) Then
            Me.ActiveInteraction = New EH_PanInteraction(Me, ce)
            Return
          End If
          If (Not att.Selected) Then doc.Select(ce.CanvasLocation, False, False)
          Me.Regen()
          Dim menu As New ToolStripDropDownMenu
          If (att.Owner.AppendToInstanceMenu(menu)) AndAlso (menu.Items.Count > 0) Then
            ' Under Mono a click outside closes only the sub-menu opened last, and the menu then
            ' stays open whatever is clicked; it closes with it, unless the click is on the menu.
            For Each subMenu As ToolStripDropDown In SubMenus(menu)
              AddHandler subMenu.Closed, Sub(s, a) If (a.CloseReason = ToolStripDropDownCloseReason.AppClicked) AndAlso Not IsOnMenu(menu) Then menu.Close()
            Next
            DisposeInstanceMenu()
            m_InstanceMenu = menu
            menu.Show(Me, e.Location)
          End If
      End Select
    End Sub
    ''' <summary>
    ''' Under Mono a menu item or control left to the finalizer disposes its control on the
    ''' finalizer thread, which ends the host. The instance menu shown last is disposed here
    ''' instead with its sub-menus, once the next one is shown or the canvas is disposed.
    ''' </summary>
    Private Sub DisposeInstanceMenu()
      If (m_InstanceMenu Is Nothing) Then Return
      For Each subMenu As ToolStripDropDown In SubMenus(m_InstanceMenu)
        subMenu.Dispose()
      Next
      m_InstanceMenu.Dispose()
    End Sub
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      If (disposing) Then DisposeInstanceMenu()
      MyBase.Dispose(disposing)
    End Sub
    ''' <summary>Whether the mouse is on the menu or on one of its sub-menus still open.</summary>
    Private Shared Function IsOnMenu(ByVal menu As ToolStripDropDown) As Boolean
      Return SubMenus(menu).Concat({menu}).Any(Function(d) d.Visible AndAlso d.Bounds.Contains(MousePosition))
    End Function
    ''' <summary>The drop-downs of a menu's items, at every depth.</summary>
    Private Shared Function SubMenus(ByVal strip As ToolStrip) As List(Of ToolStripDropDown)
      Dim list As New List(Of ToolStripDropDown)
      For Each item As ToolStripDropDownItem In strip.Items.OfType(Of ToolStripDropDownItem)()
        If item.HasDropDownItems Then list.Add(item.DropDown) : list.AddRange(SubMenus(item.DropDown))
      Next
      Return list
    End Function
    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
      MyBase.OnMouseMove(e)
      Dim ce As New EH_CanvasMouseEvent(m_Viewport, e)
      If (RespondCaptured("RespondToMouseMove", ce)) Then Return
      If (e.Button <> MouseButtons.None) Then Return

      ' Hovering: widgets and objects may set their own cursor.
      Me.Cursor = Cursors.Default
      Dim w As EH_CanvasWidget = WidgetAt(ce.CanvasLocation)
      If (w IsNot Nothing) AndAlso (w.RespondToMouseMove(Me, ce) <> EH_ObjectResponse.Ignore) Then Return
      RespondAt("RespondToMouseMove", ce)

      ' A shown tooltip follows the mouse while it stays on the same object.
      If (EH_Tooltip.IsOwner(Me)) Then
        Dim doc As EH_Definition = Me.Definition
        If (doc IsNot Nothing) AndAlso EH_Tooltip.IsTag(doc.FindAttribute(ce.CanvasLocation, False)) Then
          EH_Tooltip.Adjust()
          Return
        End If
        EH_Tooltip.Clear()
      End If
      m_TooltipTracker.Start()
    End Sub
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
      MyBase.OnMouseUp(e)
      Dim ce As New EH_CanvasMouseEvent(m_Viewport, e)
      If (RespondCaptured("RespondToMouseUp", ce)) Then Return
      RespondAt("RespondToMouseUp", ce)
    End Sub
    Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
      MyBase.OnMouseDoubleClick(e)
      Dim ce As New EH_CanvasMouseEvent(m_Viewport, e)
      ' The second press of a double-click has started a drag or window; the double-click goes
      ' to the objects instead.
      If (TypeOf m_Interaction Is EH_DragInteraction) OrElse (TypeOf m_Interaction Is EH_WindowSelectInteraction) Then
        Me.ActiveInteraction = Nothing
      End If
      If (RespondCaptured("RespondToMouseDoubleClick", ce)) Then Return
      Dim w As EH_CanvasWidget = WidgetAt(ce.CanvasLocation)
      If (w IsNot Nothing) Then
        If (w.RespondToMouseDoubleClick(Me, ce) <> EH_ObjectResponse.Ignore) Then Return
      End If
      If (RespondAt("RespondToMouseDoubleClick", ce) <> EH_ObjectResponse.Ignore) Then Me.Regen() : Return

      ' A left double-click on empty canvas opens the search-by-name popup there.
      Dim doc As EH_Definition = Me.Definition
      If (doc Is Nothing) OrElse (e.Button <> MouseButtons.Left) Then Return
      If (doc.FindAttribute(ce.CanvasLocation, False) IsNot Nothing) Then Return
      Dim browser As New EH_ComponentBrowser
      browser.BasePoint = Me.PointToScreen(e.Location)
      browser.StartPosition = FormStartPosition.Manual
      browser.Location = browser.BasePoint
      browser.Show(Me.FindForm())
    End Sub
    ''' <summary>
    ''' Zooms in or out by a quarter per wheel notch, keeping the canvas point under the mouse
    ''' where it is. Zoom stays within 5% and 1000%, like the editor's zoom box.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
      MyBase.OnMouseWheel(e)
      Dim pt As PointF = m_Viewport.UnprojectPoint(New PointF(e.X, e.Y))
      Dim zoom As Single = m_Viewport.Zoom
      If (e.Delta > 0) Then zoom *= 1.25F Else zoom /= 1.25F
      zoom = Math.Max(0.05F, Math.Min(10.0F, zoom))
      If (zoom = m_Viewport.Zoom) Then Return
      m_Viewport.Zoom = zoom
      m_Viewport.Target = New Point(CInt(e.X - zoom * pt.X), CInt(e.Y - zoom * pt.Y))
      Me.Regen()
    End Sub
    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
      MyBase.OnMouseLeave(e)
      HideTooltip()
    End Sub
    Protected Function Distance(ByVal A As PointF, ByVal B As PointF) As Double
      If Single.IsNaN(A.X) OrElse Single.IsNaN(A.Y) Then Return Double.MaxValue
      Return Math.Sqrt((A.X - B.X) ^ 2 + (A.Y - B.Y) ^ 2)
    End Function
#End Region

#Region " Keys "
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
      MyBase.OnKeyDown(e)
      If (RespondCaptured("RespondToKeyDown", e)) Then Return
      If (e.KeyCode = Keys.Escape) Then Me.ActiveInteraction = Nothing
    End Sub
    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
      MyBase.OnKeyUp(e)
      RespondCaptured("RespondToKeyUp", e)
    End Sub
#End Region

#Region " Drag and drop of component proxies "
    ''' <summary>
    ''' The ribbon and the category panels drag a component id as text.
    ''' </summary>
    Protected Function DroppedGuid(ByVal e As DragEventArgs) As Guid
      If (Not e.Data.GetDataPresent(DataFormats.Text)) Then Return Guid.Empty
      Try
        Return New Guid(CStr(e.Data.GetData(DataFormats.Text)))
      Catch ex As Exception
        Return Guid.Empty
      End Try
    End Function
    Protected Overrides Sub OnDragEnter(ByVal e As DragEventArgs)
      MyBase.OnDragEnter(e)
      SetDropEffect(e)
    End Sub
    Protected Overrides Sub OnDragOver(ByVal e As DragEventArgs)
      MyBase.OnDragOver(e)
      SetDropEffect(e)
    End Sub
    Protected Sub SetDropEffect(ByVal e As DragEventArgs)
      If (DroppedGuid(e) <> Guid.Empty) AndAlso (Me.Definition IsNot Nothing) Then
        e.Effect = DragDropEffects.Copy
      Else
        e.Effect = DragDropEffects.None
      End If
    End Sub
    Protected Overrides Sub OnDragDrop(ByVal e As DragEventArgs)
      MyBase.OnDragDrop(e)
      Dim id As Guid = DroppedGuid(e)
      If (id = Guid.Empty) Then Return
      Dim pt As Point = Me.PointToClient(New Point(e.X, e.Y))
      Me.InstantiateNewObject(id, m_Viewport.UnprojectPoint(New PointF(pt.X, pt.Y)), True)
      Me.Select()
    End Sub
#End Region

#Region " Tooltips "
    Protected Sub HideTooltip()
      m_TooltipTracker.Stop()
      If (EH_Tooltip.IsOwner(Me)) Then EH_Tooltip.Clear()
    End Sub
    Private Sub TooltipTrackerExpired(ByVal sender As EH_TooltipDelayTracker, ByVal e As EH_TooltipDelayTrackerEventArgs) Handles m_TooltipTracker.DelayExpired
      ' The tracker runs on a pool thread.
      If (Me.IsHandleCreated) Then Me.BeginInvoke(New MethodInvoker(AddressOf ShowTooltip))
    End Sub
    ''' <summary>
    ''' Shows name and description of the object under a resting mouse.
    ''' </summary>
    Private Sub ShowTooltip()
      If (m_Interaction IsNot Nothing) OrElse (m_ActiveObject IsNot Nothing) Then Return
      If (Control.MouseButtons <> MouseButtons.None) Then Return
      Dim doc As EH_Definition = Me.Definition
      If (doc Is Nothing) Then Return
      Dim cpt As Point = Me.PointToClient(Cursor.Position)
      If (Not Me.ClientRectangle.Contains(cpt)) Then Return
      Dim att As IEH_Attributes = doc.FindAttribute(m_Viewport.UnprojectPoint(New PointF(cpt.X, cpt.Y)), False)
      If (att Is Nothing) OrElse (Not att.RequiresTooltip) Then Return
      If (EH_Tooltip.IsOwner(Me) AndAlso EH_Tooltip.IsTag(att)) Then Return

      Dim obj As IEH_DefinitionObject = att.Owner
      EH_Tooltip.SetToolTipData(Me, String.Format("{0} ({1})", obj.Name, obj.NickName), obj.Description, Nothing, obj.Icon_24x24)
      EH_Tooltip.Tag = att
    End Sub
#End Region

#Region " Nested interactions "
    ''' <summary>
    ''' Sketching: every left-button stroke becomes a mark of one EH_Markup object, which is added
    ''' to the definition with the first stroke. Right click or Escape ends the sketch.
    ''' </summary>
    Public Class EH_MarkupInteraction
      Inherits EH_AbstractInteraction

      Protected m_Markup As EH_Markup
      Protected m_Stroke As List(Of PointF)

      Public Sub New(ByVal Owner As EH_Canvas)
        MyBase.New(Owner)
      End Sub

      Public Overrides Function RespondToMouseDown(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
        If (e.Button <> MouseButtons.Left) Then Return EH_ObjectResponse.Release
        m_Stroke = New List(Of PointF)
        m_Stroke.Add(e.CanvasLocation)
        Return EH_ObjectResponse.Capture
      End Function
      Public Overrides Function RespondToMouseMove(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
        sender.Cursor = Cursors.Cross
        If (m_Stroke Is Nothing) Then Return EH_ObjectResponse.Ignore
        m_Stroke.Add(e.CanvasLocation)
        Return EH_ObjectResponse.Capture
      End Function
      Public Overrides Function RespondToMouseUp(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
        If (m_Stroke Is Nothing) Then Return EH_ObjectResponse.Ignore
        Dim stroke As List(Of PointF) = m_Stroke
        m_Stroke = Nothing
        Dim doc As EH_Definition = sender.Definition
        If (stroke.Count < 2) OrElse (doc Is Nothing) Then Return EH_ObjectResponse.Ignore

        Dim mark As New OnPolyline
        For Each pt As PointF In stroke
          mark.Append(pt.X, pt.Y, 0.0)
        Next
        If (m_Markup Is Nothing) OrElse (Not doc.Objects.Contains(m_Markup)) Then
          m_Markup = New EH_Markup
          m_Markup.AddMark(mark)
          m_Markup.CreateStandAloneAttributes()
          m_Markup.UpdateAttributeData()
          doc.AddObject(m_Markup, False, True)
        Else
          m_Markup.AddMark(mark)
          m_Markup.Attributes.OnDisplayExpired()
          m_Markup.UpdateAttributeData()
          doc.Modified()
        End If
        Return EH_ObjectResponse.Capture
      End Function
      Public Overrides Sub Render(ByVal Canvas As EH_Canvas)
        If (m_Stroke Is Nothing) OrElse (m_Stroke.Count < 2) Then Return
        Dim pen As New Pen(Color.Black, 2.0F)
        Canvas.Graphics.SmoothingMode = SmoothingMode.HighQuality
        Canvas.Graphics.DrawLines(pen, m_Stroke.ToArray())
        pen.Dispose()
      End Sub
    End Class

    ''' <summary>
    ''' Placement of a component picked on the ribbon or in a category panel: the next left click
    ''' on the canvas drops it there. Any other button or Escape cancels.
    ''' </summary>
    Public Class EH_DumpInteraction
      Inherits EH_AbstractInteraction

      Protected m_Id As Guid

      Public Sub New(ByVal Owner As EH_Canvas, ByVal ComponentId As Guid)
        MyBase.New(Owner)
        m_Id = ComponentId
      End Sub
      Public ReadOnly Property ComponentId() As Guid
        Get
          Return m_Id
        End Get
      End Property

      Public Overrides Function RespondToMouseDown(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
        If (e.Button = MouseButtons.Left) Then sender.InstantiateNewObject(m_Id, e.CanvasLocation, True)
        Return EH_ObjectResponse.Release
      End Function
      Public Overrides Function RespondToMouseMove(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
        sender.Cursor = Cursors.Cross
        Return EH_ObjectResponse.Ignore
      End Function
    End Class
#End Region

  End Class

End Namespace
