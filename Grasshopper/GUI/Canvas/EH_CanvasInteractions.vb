Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports Grasshopper.Kernel

Namespace GUI.Canvas.Interaction

  ''' <summary>
  ''' A mode of the canvas that takes every mouse and key event while it is the canvas's
  ''' ActiveInteraction. Answering Release ends it.
  ''' </summary>
  Public MustInherit Class EH_AbstractInteraction

    Protected m_Canvas As EH_Canvas

    Protected Sub New(ByVal Owner As EH_Canvas)
      m_Canvas = Owner
    End Sub
    Public ReadOnly Property Canvas() As EH_Canvas
      Get
        Return m_Canvas
      End Get
    End Property

    Public Overridable Function RespondToMouseDown(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      Return EH_ObjectResponse.Ignore
    End Function
    Public Overridable Function RespondToMouseMove(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      Return EH_ObjectResponse.Ignore
    End Function
    ''' <summary>
    ''' The default answer to a button release is Release, so any interaction that does not override
    ''' this ends when the button comes up; EH_DragInteraction and EH_PanInteraction rely on this.
    ''' </summary>
    Public Overridable Function RespondToMouseUp(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      Return EH_ObjectResponse.Release
    End Function
    Public Overridable Function RespondToMouseDoubleClick(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      Return EH_ObjectResponse.Ignore
    End Function
    ''' <summary>
    ''' Escape ends any interaction that does not override this method. None of the classes here
    ''' override it, so Escape stops a selection box, drag, pan or wire at once, without running its
    ''' mouse-up work.
    ''' </summary>
    Public Overridable Function RespondToKeyDown(ByVal sender As EH_Canvas, ByVal e As KeyEventArgs) As EH_ObjectResponse
      If (e.KeyCode = Keys.Escape) Then Return EH_ObjectResponse.Release
      Return EH_ObjectResponse.Ignore
    End Function
    Public Overridable Function RespondToKeyUp(ByVal sender As EH_Canvas, ByVal e As KeyEventArgs) As EH_ObjectResponse
      Return EH_ObjectResponse.Ignore
    End Function
    ''' <summary>
    ''' Draws the interaction's overlay, in canvas coordinates, after the definition.
    ''' </summary>
    Public Overridable Sub Render(ByVal Canvas As EH_Canvas)
    End Sub
    ''' <summary>
    ''' Called when the canvas drops this interaction.
    ''' </summary>
    Public Overridable Sub Destroy()
    End Sub

  End Class

  ''' <summary>
  ''' Rubber-band selection. Dragging rightwards selects objects inside the box, leftwards
  ''' those crossing it. Shift adds to the selection, Control removes from it.
  ''' </summary>
  Public Class EH_WindowSelectInteraction
    Inherits EH_AbstractInteraction

    ''' <summary>
    ''' m_Start stays at the mouse-down point, and m_End follows the mouse, so together they give
    ''' the corners of the box.
    ''' </summary>
    Protected m_Start As PointF
    Protected m_End As PointF

    Public Sub New(ByVal Owner As EH_Canvas, ByVal e As EH_CanvasMouseEvent)
      MyBase.New(Owner)
      m_Start = e.CanvasLocation
      m_End = e.CanvasLocation
    End Sub
    ''' <summary>
    ''' Orders the two corners so the box never has a negative size, whichever way the mouse was
    ''' dragged. For example, start (10,50) and end (4,20) give left 4, top 20, right 10, bottom 50,
    ''' which is width 6 and height 30.
    ''' </summary>
    Protected ReadOnly Property Box() As RectangleF
      Get
        Return RectangleF.FromLTRB(Math.Min(m_Start.X, m_End.X), Math.Min(m_Start.Y, m_End.Y), _
                                   Math.Max(m_Start.X, m_End.X), Math.Max(m_Start.Y, m_End.Y))
      End Get
    End Property
    ''' <summary>
    ''' Only the corner is updated here, and Capture keeps the following events coming to this
    ''' interaction.
    ''' </summary>
    Public Overrides Function RespondToMouseMove(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      m_End = e.CanvasLocation
      Return EH_ObjectResponse.Capture
    End Function
    Public Overrides Function RespondToMouseUp(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      m_End = e.CanvasLocation
      Dim doc As EH_Definition = sender.Definition
      If (doc Is Nothing) Then Return EH_ObjectResponse.Release
      ' Shift and Control are read when the button comes up, not when the drag began.
      Dim bAdd As Boolean = (Control.ModifierKeys And Keys.Shift) = Keys.Shift
      Dim bRemove As Boolean = (Control.ModifierKeys And Keys.Control) = Keys.Control
      ' A drag that ends left of its start selects by crossing; Render uses the same test to dash
      ' the border.
      Dim crossing As Boolean = m_End.X < m_Start.X

      ' Without modifiers the selection is replaced, not extended. If Shift and Control are both
      ' held, bRemove wins: nothing is deselected first, and matching objects are set to
      ' unselected.
      If (Not bAdd) AndAlso (Not bRemove) Then doc.DeselectAll()
      For Each obj As IEH_DefinitionObject In doc.Objects
        ' Referenced objects are never changed by the window.
        If (obj.Attributes.Referenced) Then Continue For
        If (obj.Attributes.BoxRelation(Me.Box, crossing)) Then obj.Attributes.Selected = Not bRemove
      Next
      sender.Regen()
      Return EH_ObjectResponse.Release
    End Function
    ''' <summary>
    ''' The pen width is ZoomInverse because drawing happens in canvas coordinates, so the border
    ''' keeps the same screen thickness at any zoom. The brush and pen are created for each paint
    ''' and disposed at the end.
    ''' </summary>
    Public Overrides Sub Render(ByVal Canvas As EH_Canvas)
      Dim rc As RectangleF = Me.Box
      Dim fill As New SolidBrush(Color.FromArgb(40, Canvas.Painter.Palette.DefaultSelection))
      Dim pen As New Pen(Color.Black, Canvas.Viewport.ZoomInverse)
      If (m_End.X < m_Start.X) Then pen.DashStyle = DashStyle.Dash
      Canvas.Graphics.FillRectangle(fill, rc)
      Canvas.Graphics.DrawRectangle(pen, rc.X, rc.Y, rc.Width, rc.Height)
      fill.Dispose()
      pen.Dispose()
    End Sub
  End Class

  ''' <summary>
  ''' Moves the selected objects with the mouse, in whole canvas units.
  ''' </summary>
  Public Class EH_DragInteraction
    Inherits EH_AbstractInteraction

    ''' <summary>
    ''' m_Last moves only by the whole units already applied, so the fraction left over carries into
    ''' the next move and is not lost. m_Moved records whether the undo records for this drag have
    ''' been written.
    ''' </summary>
    Protected m_Last As PointF
    Protected m_Moved As Boolean

    Public Sub New(ByVal Owner As EH_Canvas, ByVal e As EH_CanvasMouseEvent)
      MyBase.New(Owner)
      m_Last = e.CanvasLocation
    End Sub
    Public Overrides Function RespondToMouseMove(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      Dim doc As EH_Definition = sender.Definition
      If (doc Is Nothing) Then Return EH_ObjectResponse.Release
      ' CInt rounds the offset. From m_Last.X 10, a mouse at 10.4 gives dx 0, and at 10.6 gives dx
      ' 1, after which m_Last.X becomes 11 rather than 10.6.
      Dim dx As Integer = CInt(e.CanvasX - m_Last.X)
      Dim dy As Integer = CInt(e.CanvasY - m_Last.Y)
      ' Movements that round to nothing keep the capture, but add no undo record and cause no
      ' redraw.
      If (dx = 0 AndAlso dy = 0) Then Return EH_ObjectResponse.Capture

      ' Undo records are written once per drag, before the first real translation, so they hold
      ' the positions from before the move. A click with no movement leaves no undo record.
      If (Not m_Moved) Then
        For Each obj As IEH_DefinitionObject In doc.SelectedObjects()
          doc.AddUndoRecord_PivotChanged(obj)
        Next
        m_Moved = True
      End If
      doc.TranslateObjects(New Size(dx, dy), True)
      m_Last = New PointF(m_Last.X + dx, m_Last.Y + dy)
      sender.Cursor = Cursors.SizeAll
      sender.Regen()
      Return EH_ObjectResponse.Capture
    End Function
  End Class

  ''' <summary>
  ''' Pans the view with the mouse.
  ''' </summary>
  Public Class EH_PanInteraction
    Inherits EH_AbstractInteraction

    ''' <summary>
    ''' Control coordinates are used because each pan shifts the canvas under the mouse. A
    ''' canvas-space reference would move along with the view.
    ''' </summary>
    Protected m_Last As Point

    Public Sub New(ByVal Owner As EH_Canvas, ByVal e As EH_CanvasMouseEvent)
      MyBase.New(Owner)
      m_Last = e.ControlLocation
    End Sub
    Public Overrides Function RespondToMouseMove(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      Dim pt As Point = e.ControlLocation
      ' The target shifts by the screen delta since the last event. For example, Tx 100 with the
      ' mouse going from x 50 to 70 gives a new target X of 120.
      sender.Viewport.Target = New Point(sender.Viewport.Tx + pt.X - m_Last.X, sender.Viewport.Ty + pt.Y - m_Last.Y)
      m_Last = pt
      sender.Cursor = Cursors.SizeAll
      sender.Regen()
      Return EH_ObjectResponse.Capture
    End Function
  End Class

  ''' <summary>
  ''' Wiring: dragging from an output grip to an input grip (or back) makes the output a source
  ''' of the input. Without modifiers the new wire replaces the input's sources, Shift adds it,
  ''' Control removes that wire.
  ''' </summary>
  Public Class EH_WireInteraction
    Inherits EH_AbstractInteraction

    ''' <summary>
    ''' m_Param is the parameter whose grip the drag began on. m_FromOutput tells whether that grip
    ''' was its output. m_Point is the loose end of the wire that follows the mouse.
    ''' </summary>
    Protected m_Param As IEH_Param
    Protected m_FromOutput As Boolean
    Protected m_Point As PointF

    Public Sub New(ByVal Owner As EH_Canvas, ByVal e As EH_CanvasMouseEvent, ByVal Param As IEH_Param, ByVal FromOutput As Boolean)
      MyBase.New(Owner)
      m_Param = Param
      m_FromOutput = FromOutput
      m_Point = e.CanvasLocation
    End Sub
    Public Overrides Function RespondToMouseMove(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      m_Point = e.CanvasLocation
      Return EH_ObjectResponse.Capture
    End Function
    Public Overrides Function RespondToMouseUp(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      Dim doc As EH_Definition = sender.Definition
      If (doc Is Nothing) Then Return EH_ObjectResponse.Release
      Dim att As IEH_Attributes = doc.FindAttributeByGrip(e.CanvasLocation, False)
      ' Dropping on empty space, on a grip that is not a parameter, or on the start parameter
      ' itself ends the wiring with no change and no undo record.
      If (att Is Nothing) OrElse (Not TypeOf att.Owner Is IEH_Param) Then Return EH_ObjectResponse.Release
      Dim other As IEH_Param = DirectCast(att.Owner, IEH_Param)
      If (other Is m_Param) Then Return EH_ObjectResponse.Release
      ' The nearer grip of the hit parameter decides which side was dropped on, with ties going to
      ' the input. A drag from an output must end on an input, and a drag from an input must end
      ' on an output.
      Dim nearInput As Boolean = Distance(att.InputGrip, e.CanvasLocation) <= Distance(att.OutputGrip, e.CanvasLocation)
      If (nearInput <> m_FromOutput) Then Return EH_ObjectResponse.Release

      Dim source As IEH_Param = m_Param
      Dim target As IEH_Param = other
      ' Swaps the pair so that source is always the output side and target the input side,
      ' whichever end the drag started from.
      If (Not m_FromOutput) Then source = other : target = m_Param
      If (source.Kind(False) = EH_ParamKind.Input) OrElse (target.Kind(False) = EH_ParamKind.Output) Then Return EH_ObjectResponse.Release

      ' The undo record is taken before the target's sources change.
      doc.AddUndoRecord_ConnectionsChanged("Wire", target)
      ' Control is tested before Shift, so holding both removes the wire.
      If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
        target.RemoveSource(source)
      ElseIf (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
        target.AddSource(source)
      Else
        target.RemoveAllSources()
        target.AddSource(source)
      End If
      ' The target is expired before the new solution is started, so the changed wiring is picked
      ' up.
      target.OnSolutionExpired(False)
      doc.NewSolution(False, EH_SolutionCause.CanvasEvent)
      sender.Regen()
      Return EH_ObjectResponse.Release
    End Function
    ''' <summary>
    ''' A grip with a NaN coordinate gets the largest distance so that it loses the nearest-grip
    ''' test. If both grips are NaN, the tie makes nearInput True.
    ''' </summary>
    Protected Function Distance(ByVal A As PointF, ByVal B As PointF) As Double
      If Single.IsNaN(A.X) OrElse Single.IsNaN(A.Y) Then Return Double.MaxValue
      Return Math.Sqrt((A.X - B.X) ^ 2 + (A.Y - B.Y) ^ 2)
    End Function
    ''' <summary>
    ''' Both branches pass the input-side point first and the output-side point second, with the
    ''' mouse point standing in for the end that is not yet connected.
    ''' </summary>
    Public Overrides Sub Render(ByVal Canvas As EH_Canvas)
      If (m_FromOutput) Then
        Canvas.Painter.DrawConnection(m_Point, m_Param.Attributes.OutputGrip, EH_WireDirection.Left, EH_WireDirection.Right, True, True, EH_ConnectionType.Dynamic)
      Else
        Canvas.Painter.DrawConnection(m_Param.Attributes.InputGrip, m_Point, EH_WireDirection.Left, EH_WireDirection.Right, True, True, EH_ConnectionType.Dynamic)
      End If
    End Sub
  End Class

End Namespace
