' Draws a small round compass on the canvas whose dark arrowhead points back toward the canvas
' origin. Short arrows around its rim point at each non-referenced active object of the active
' definition, red for selected ones. Render_Internal moves the graphics origin to the widget
' anchor to build geometry in pixel offsets, then restores the transform. Dragging with the left
' button captures the mouse, calls SetNewRatio and regenerates the canvas until release.
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.Kernel
Imports System.Drawing.Drawing2D
Imports Grasshopper.Plugin
Imports System.Windows.Forms

Namespace GUI.Widgets
Public Class EH_CompassWidget
    Inherits EH_CanvasWidget

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Compass"
        End Get
    End Property

    Public Overrides ReadOnly Property Description() As String
        Get
            Return "Find your way home"
        End Get
    End Property

    Public ReadOnly Property Radius() As Integer
        Get
            Return 20
        End Get
    End Property

    ''' <summary>
    ''' Radius is in screen pixels, so ZoomInverse scales it to canvas units, and both sides stay
    ''' squared to skip a square root. E.g. with ZoomInverse 2 a point 30 units away hits (900 &lt;
    ''' 1600).
    ''' </summary>
    Public Overrides Function Contains(ByVal Pt As PointF) As Boolean

        Dim Anchor As PointF = CanvasLocation(Owner.Viewport)
        Dim L2 As Double = (Pt.X - Anchor.X) ^ 2 + (Pt.Y - Anchor.Y) ^ 2

        Return (L2 < (Radius * Owner.Viewport.ZoomInverse) ^ 2)
    End Function

#Region "mouse interaction"

    Public Overrides Function RespondToKeyDown(ByVal sender As Canvas.EH_Canvas, ByVal e As System.Windows.Forms.KeyEventArgs) As Canvas.EH_ObjectResponse

        Select Case e.KeyCode
            Case Keys.Escape
                Return EH_ObjectResponse.Release
            Case Else
                Return EH_ObjectResponse.Ignore
        End Select

    End Function

    Public Overrides Function RespondToMouseDown(ByVal sender As Canvas.EH_Canvas, ByVal e As EH_CanvasMouseEvent) As Canvas.EH_ObjectResponse

        ' A left press shows the closed-hand cursor and captures, so later moves and the release
        ' come here; right presses go to the base class.
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left
                EH_InstanceServer.CursorServer.AttachCursor(sender, "EH_HandClosed")
                Return EH_ObjectResponse.Capture
            Case Windows.Forms.MouseButtons.Right
                Return MyBase.RespondToMouseDown(sender, e)
        End Select

    End Function

    Public Overrides Function RespondToMouseMove(ByVal sender As Canvas.EH_Canvas, ByVal e As EH_CanvasMouseEvent) As Canvas.EH_ObjectResponse

        ' With no button held, moving only shows the open-hand cursor without capturing.
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left

                SetNewRatio(sender.Viewport, e.CanvasLocation)
                sender.Regen()

                Return EH_ObjectResponse.Ignore
            Case Windows.Forms.MouseButtons.None

                EH_InstanceServer.CursorServer.AttachCursor(sender, "EH_HandOpen")
                Return EH_ObjectResponse.HandledButNoCaptureRequired

            Case Else
                Return EH_ObjectResponse.Ignore
        End Select

    End Function

    Public Overrides Function RespondToMouseUp(ByVal sender As Canvas.EH_Canvas, ByVal e As EH_CanvasMouseEvent) As Canvas.EH_ObjectResponse

        Return EH_ObjectResponse.Release

    End Function

#End Region

    Protected Overrides Sub Render_Internal(ByVal Canvas As Canvas.EH_Canvas, ByVal pControlAnchor As System.Drawing.Point, ByVal pCanvasAnchor As System.Drawing.PointF, ByVal fControlFrame As System.Drawing.Rectangle, ByVal fCanvasFrame As System.Drawing.RectangleF)

        ' Negating this offset gives where Target lies in the translated coordinates used below.
        Dim ViewportOriginOnScreen As Point = Canvas.Viewport.Target
        ViewportOriginOnScreen.X = pControlAnchor.X - ViewportOriginOnScreen.X
        ViewportOriginOnScreen.Y = pControlAnchor.Y - ViewportOriginOnScreen.Y

#Region "Setup..."
        Dim Original As Matrix = Canvas.Graphics.Transform
        Dim Translation As New Matrix()

        'Setup the coordinate system translation & scaling
        Translation.Translate(pControlAnchor.X, pControlAnchor.Y)
        Canvas.Graphics.Transform = Translation

        'Setup high quality rendering
        Canvas.Graphics.SmoothingMode = SmoothingMode.HighQuality
#End Region

#Region "How-to-find-your-way-home compass"

        Dim SrcBound As New Rectangle(-1 * Radius, -1 * Radius, 2 * Radius, 2 * Radius)
        ' Atan2 takes X first and the tip uses Sin for X and Cos for Y, so adding PI aims the
        ' arrow from the anchor toward the canvas origin. E.g. anchor (300,400): Sin -0.6, Cos
        ' -0.8, tip at (-12,-16).
        Dim Angle As Double = Math.Atan2(pCanvasAnchor.X, pCanvasAnchor.Y) + Math.PI
        Dim R2 As Double = (ViewportOriginOnScreen.X) ^ 2 + (ViewportOriginOnScreen.Y) ^ 2
        Dim RPath As New GraphicsPath
        ' When Target lies inside the circle a 6-pixel dot marks it; otherwise the triangle has
        ' its tip at Radius and two corners 5 pixels in, 0.2 radians either side.
        If R2 < Radius ^ 2 Then
            RPath.AddEllipse(New Rectangle(-ViewportOriginOnScreen.X - 3, -ViewportOriginOnScreen.Y - 3, 6, 6))
        Else
            RPath.AddLines(New PointF() { _
             New PointF(Radius * Math.Sin(Angle), Radius * Math.Cos(Angle)), _
             New PointF((Radius - 5) * Math.Sin(Angle + 0.2), (Radius - 5) * Math.Cos(Angle + 0.2)), _
             New PointF((Radius - 5) * Math.Sin(Angle - 0.2), (Radius - 5) * Math.Cos(Angle - 0.2))})
            RPath.CloseFigure()
        End If

        Dim WhitePath As New GraphicsPath
        Dim RedPath As New GraphicsPath


        If Not EH_InstanceServer.ActiveDefinition Is Nothing Then
            'Populate path
            For Each obj As IEH_DefinitionObject In EH_InstanceServer.ActiveDefinition.Objects
                If obj.Attributes.Referenced Then Continue For
                If Not TypeOf (obj) Is IEH_ActiveObject Then Continue For

                Dim rBox As RectangleF = obj.Attributes.ObjectBox
                Dim Middle As New PointF(rBox.Left + 0.5F * rBox.Width, rBox.Top + 0.5F * rBox.Height)

                Dim v0, v1 As PointF
                v0 = pCanvasAnchor
                v1 = Middle

                ' Turns the anchor-to-object vector into a segment 20 to 30 pixels out along that
                ' direction, so markers sit just outside the rim at any distance or zoom.
                ScaleSegment(v0, v1, Radius, Radius + 10)

                If obj.Attributes.Selected Then
                    RedPath.AddLine(v0, v1)
                    ' StartFigure keeps successive segments from joining into one polyline.
                    RedPath.StartFigure()
                Else
                    WhitePath.AddLine(v0, v1)
                    WhitePath.StartFigure()
                End If
            Next
        End If

        Dim DarkColour As Color = Color.FromArgb(200, 0, 0, 0)
        Dim LightColour As Color = Color.FromArgb(100, 255, 255, 255)

        Dim DarkBrush As SolidBrush = New SolidBrush(DarkColour)
        Dim LightBrush As SolidBrush = New SolidBrush(LightColour)
        Dim DarkPen = New Pen(DarkColour, 1)
        Dim LightPen = New Pen(LightColour, 1)
        Dim WhitePen As New Pen(DarkColour, 2)
        Dim RedPen As New Pen(Canvas.Painter.Palette.error_dark, 2)

        WhitePen.EndCap = LineCap.ArrowAnchor
        RedPen.EndCap = LineCap.ArrowAnchor

        Canvas.Graphics.FillEllipse(LightBrush, SrcBound)
        Canvas.Graphics.DrawEllipse(DarkPen, SrcBound)

        Canvas.Graphics.FillPath(DarkBrush, RPath)

        Canvas.Graphics.DrawPath(WhitePen, WhitePath)
        Canvas.Graphics.DrawPath(RedPen, RedPath)

        'reverse the translation, important to avoid strange doubling effects
        Canvas.Graphics.Transform = Original

        DarkBrush.Dispose()
        LightBrush.Dispose()
        DarkPen.Dispose()
        LightPen.Dispose()
        WhitePen.Dispose()
        RedPen.Dispose()
        Translation.Dispose()
        Original.Dispose()

        WhitePath.Dispose()
        RedPath.Dispose()
        RPath.Dispose()

#End Region

    End Sub

    ''' <summary>
    ''' Replaces A and B with points relative to A's old position, at distances d0 and d1 along the
    ''' A-to-B direction. E.g. A (0,0), B (30,40): L 50, so d0 20 gives (12,16) and d1 30 gives
    ''' (18,24). The result is always True.
    ''' </summary>
    Protected Function ScaleSegment(ByRef A As PointF, ByRef B As PointF, ByVal d0 As Double, ByVal d1 As Double) As Boolean

        Dim A0 As PointF = A
        Dim B0 As PointF = B

        Dim L As Double = (A.X - B.X) * (A.X - B.X) + (A.Y - B.Y) * (A.Y - B.Y)
        L = Math.Sqrt(L)

        A.X = d0 / L * (B0.X - A0.X)
        A.Y = d0 / L * (B0.Y - A0.Y)

        B.X = d1 / L * (B0.X - A0.X)
        B.Y = d1 / L * (B0.Y - A0.Y)

        Return True

    End Function

End Class
End Namespace
