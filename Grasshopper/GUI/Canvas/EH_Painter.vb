' Paints the editor canvas with GDI+. It draws a backdrop that is hatched left of x = 0 and above
' y = 0 and plain elsewhere, then faint grid lines and a soft shadow along the two zero edges. It
' then draws definition objects, hatched boxes for referenced objects, and Bezier wires between
' points. Drawing goes to the owning canvas's Graphics, so a smoothing mode or transform set by
' one routine carries into the next; FillHatched drops the transform and restores it through the
' viewport. Brushes, pens and paths made here are disposed before each routine returns, and the
' nested palette supplies the colours.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports Grasshopper.Kernel

Namespace GUI.Canvas
    Public Class EH_Painter
        'CONSTANTS
        Protected m_ColumnWidth As Integer = 150
        ''' <summary>
        ''' Spacing of the horizontal grid lines; DrawHorizontalGridLines puts one at each multiple
        ''' of it.
        ''' </summary>
        Protected m_RowHeight As Integer = 50
        Protected m_RulerWidth As Integer = 20
        Protected m_Palette As New EH_Palette
        ''' <summary>
        ''' Owner supplied at construction; its Graphics receives every drawing call made by this
        ''' class.
        ''' </summary>
        Protected m_Canvas As EH_Canvas

#Region " Properties "
        ''' <summary>
        ''' Spacing of the vertical grid lines, read again on each background draw, so a change
        ''' shows on the next repaint.
        ''' </summary>
        Public Property ColumnWidth() As Integer
            Get
                Return m_ColumnWidth
            End Get
            Set(ByVal value As Integer)
                m_ColumnWidth = value
            End Set
        End Property
        Public Property RowHeight() As Integer
            Get
                Return m_RowHeight
            End Get
            Set(ByVal value As Integer)
                m_RowHeight = value
            End Set
        End Property
        Public Property RulerWidth() As Integer
            Get
                Return m_RulerWidth
            End Get
            Set(ByVal value As Integer)
                m_RulerWidth = value
            End Set
        End Property
        Public ReadOnly Property Palette() As EH_Palette
            Get
                Return m_Palette
            End Get
        End Property
#End Region

        ''' <summary>
        ''' The owner is kept for its Graphics and ClientRectangle, which the drawing methods use; a
        ''' missing owner is reported through ASSERT.
        ''' </summary>
        Public Sub New(ByVal Owner As EH_Canvas)
            ASSERT(Owner IsNot Nothing, "EH_Painter cannot be constructed without an EH_Canvas.")
            m_Canvas = Owner
        End Sub

#Region " Background elements "
        ''' <summary>
        ''' Order matters: the plain and hatched fill goes first so the grid lines sit on top of it,
        ''' and the shadow is painted last over both, each step bounded by the viewport's visible
        ''' region.
        ''' </summary>
        Public Sub DrawBackground(ByVal VP As Canvas.EH_Viewport)
            Dim VR As RectangleF = VP.VisibleRegion

            DrawCanvas(VP, VR)

            DrawHorizontalGridLines(VP, VR)
            DrawVerticalGridLines(VP, VR)

            DrawSlabShadow(VP, VR)
        End Sub
        ''' <summary>
        ''' Objects whose attributes are Referenced are skipped here; DrawReferenceBoxes paints them
        ''' as hatched boxes instead. High-quality smoothing and ClearType text are set on the
        ''' shared Graphics and stay set after this returns.
        ''' </summary>
        Public Sub DrawMiddleGround(ByVal iDef As EH_Definition, ByVal Channel As EH_CanvasChannel)
            ASSERT(iDef IsNot Nothing, "Cannot draw a NULL definition.")
            m_Canvas.Graphics.SmoothingMode = SmoothingMode.HighQuality
            m_Canvas.Graphics.TextRenderingHint = TextRenderingHint.ClearTypeGridFit

            Dim obj As IEH_DefinitionObject
            For Each obj In iDef.Objects
                If Not obj.Attributes.Referenced Then
                    obj.Attributes.Render(m_Canvas, Channel)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Only Referenced attributes get a box: selected ones a yellow-green 50% hatch, others a
        ''' translucent black one. Each ObjectBox is first shrunk by 1 on every side, e.g. 100 x 40
        ''' at (10, 10) becomes 98 x 38 at (11, 11).
        ''' </summary>
        Public Sub DrawReferenceBoxes(ByVal iDef As EH_Definition)
            ASSERT(iDef IsNot Nothing, "Cannot draw a NULL definition.")
            m_Canvas.Graphics.SmoothingMode = SmoothingMode.None

            Dim HB As New HatchBrush(HatchStyle.Percent50, Color.FromArgb(80, Color.Black), Color.Transparent)
            Dim HS As New HatchBrush(HatchStyle.Percent50, Color.YellowGreen, Color.Transparent)

            Dim att As IEH_Attributes
            Dim box As RectangleF
            For Each att In iDef.Attributes
                box = att.ObjectBox
                box.Inflate(-1.0F, -1.0F)
                If att.Referenced Then
                    If att.Selected Then
                        m_Canvas.Graphics.FillRectangle(HS, box)
                    Else
                        m_Canvas.Graphics.FillRectangle(HB, box)
                    End If
                End If
            Next

            HB.Dispose()
            HS.Dispose()
        End Sub
        ''' <summary>
        ''' Fills the whole client area with a top-to-bottom orange-red to dark-red gradient and a
        ''' fixed message. The message is drawn twice, a faint copy at (22, 22) and then an opaque
        ''' black one at (20, 20) over it, giving a 2-pixel drop shadow; swapping the two calls
        ''' would put the shadow on top.
        ''' </summary>
        Public Sub DrawNULLBuffer()
            Dim ShadowBrush, TextBrush As SolidBrush
            Dim G As Graphics = m_Canvas.Graphics
            Dim GB As LinearGradientBrush
            Dim R As Rectangle = m_Canvas.ClientRectangle
            GB = New LinearGradientBrush(R, Color.OrangeRed, Color.DarkRed, LinearGradientMode.Vertical)
            G.FillRectangle(GB, m_Canvas.ClientRectangle)
            G.TextRenderingHint = TextRenderingHint.AntiAlias

            Dim F As Font
            Dim msg As String = "This control is inactive during Designmode..."
            F = New Font("Arial", 12.0F, FontStyle.Bold Or FontStyle.Italic, GraphicsUnit.Point)
            ShadowBrush = New SolidBrush(Color.FromArgb(50, 0, 0, 0))
            TextBrush = New SolidBrush(Color.FromArgb(255, 0, 0, 0))

            G.DrawString(msg, F, ShadowBrush, 22.0F, 22.0F)
            G.DrawString(msg, F, TextBrush, 20.0F, 20.0F)

            ShadowBrush.Dispose()
            TextBrush.Dispose()
            GB.Dispose()
            F.Dispose()
        End Sub
        ''' <summary>
        ''' Hatches the part of pRec where x &lt; 0 or y &lt; 0 and fills the rest with the plain
        ''' background, choosing between wholly hatched, wholly plain, or straddling an axis. When
        ''' straddling, pRec is cut at x = 0 and y = 0: pRec = (-30, -10, 100 x 50) gives W1 = 30,
        ''' W2 = 70, H1 = 10, H2 = 40, hatched pieces (-30, -10, 30 x 10), (-30, 0, 30 x 40), (0,
        ''' -10, 70 x 10) and a plain (0, 0, 70 x 40).
        ''' </summary>
        Protected Sub DrawCanvas(ByVal VP As Canvas.EH_Viewport, ByVal pRec As RectangleF)
            ' MUST BE DRAWN ALIASING DISABLED!!!'
            Dim HB As Brush = New HatchBrush(HatchStyle.DarkUpwardDiagonal, Palette.LockedBackground, Palette.Background)
            Dim HC As Brush = New SolidBrush(Palette.Background)
            m_Canvas.Graphics.SmoothingMode = SmoothingMode.None

            Dim x As Single = pRec.Left
            ' xx and yy are the left and top edges raised to 0, where the plain area begins.
            Dim xx As Single = Math.Max(0.0F, x)
            Dim X_Max As Single = pRec.Right
            Dim y As Single = pRec.Top
            Dim yy As Single = Math.Max(0.0F, y)
            Dim Y_Max As Single = pRec.Bottom

            If X_Max < 0.0F Or Y_Max < 0.0F Then
                'TOTALLY BACKGROUND COLOR
                FillHatched(VP, HB, pRec)
            ElseIf x > 0.0F And y > 0.0F Then
                'TOTALLY CANVAS COLOR
                m_Canvas.Graphics.FillRectangle(HC, pRec)
            Else
                'MIXED
                Dim W1 As Single = Clip(xx - x, 0.0F, pRec.Width)
                ' Clip keeps each size within 0 and the rectangle's size; when only y straddles
                ' (left edge positive), W1 is 0 and W2 is the full width, and likewise for the
                ' heights.
                Dim W2 As Single = Clip(X_Max - xx, 0.0F, pRec.Width)

                Dim H1 As Single = Clip(yy - y, 0.0F, pRec.Height)
                Dim H2 As Single = Clip(Y_Max - yy, 0.0F, pRec.Height)

                FillHatched(VP, HB, New RectangleF(x, y, W1, H1))
                FillHatched(VP, HB, New RectangleF(x, yy, W1, H2))
                FillHatched(VP, HB, New RectangleF(xx, y, W2, H1))

                m_Canvas.Graphics.FillRectangle(HC, xx, yy, W2, H2)

            End If

            HB.Dispose()
            HC.Dispose()

        End Sub
        ''' <summary>
        ''' Fills a canvas rectangle with a hatch in screen pixels, so the pattern looks the same at
        ''' every zoom. Under the viewport's scale, libgdiplus fills a hatch at a cost of about
        ''' 1/zoom².
        ''' </summary>
        Protected Sub FillHatched(ByVal VP As Canvas.EH_Viewport, ByVal HB As Brush, ByVal pRec As RectangleF)
            ' With the transform dropped, the projected rectangle is filled in raw device
            ' coordinates; ApplyProjection then restores the viewport transform, which later
            ' canvas-space drawing depends on.
            m_Canvas.Graphics.ResetTransform()
            m_Canvas.Graphics.FillRectangle(HB, VP.ProjectRectangle(pRec))
            VP.ApplyProjection(m_Canvas.Graphics)
        End Sub
        ''' <summary>
        ''' Draws nothing below zoom 0.2; the pen's alpha comes from
        ''' EH_UI_Box.InterpolateAlphaGradient applied to VP.Zoom.
        ''' </summary>
        Protected Sub DrawVerticalGridLines(ByVal VP As Canvas.EH_Viewport, ByVal pRec As RectangleF)
            If VP.Zoom < 0.2 Then Exit Sub
            Dim PC As Pen
            Dim alpha As Integer = EH_UI_Box.InterpolateAlphaGradient(0.2, 0.5, 0, 30, VP.Zoom)
            PC = New Pen(Color.FromArgb(alpha, 0, 0, 0))
            ' Rounds left / ColumnWidth to the nearest index and steps back one, so the first line
            ' is at or left of the visible edge: left = 320 gives 2.13, rounded 2, minus 1, so
            ' lines at 150, 300, 450 and onward.
            Dim idx As Integer = Convert.ToInt32(pRec.Left / ColumnWidth) - 1
            Dim yo As Single = 0
            yo = Math.Max(yo, pRec.Top)
            yo = Math.Min(yo, pRec.Bottom)
            Dim y As Integer
            ' The loop has no practical upper bound; it ends through Exit For once a line would
            ' lie right of pRec.Right.
            For i As Integer = idx To Integer.MaxValue
                y = ColumnWidth * i
                If y > pRec.Right Then Exit For
                m_Canvas.Graphics.DrawLine(PC, CSng(y), pRec.Top, CSng(y), pRec.Bottom)
            Next i
            PC.Dispose()
        End Sub
        ''' <summary>
        ''' Same scheme on the y axis with RowHeight spacing, each line spanning the visible width;
        ''' top = -120 gives -2.4, rounded -2, minus 1 = -3, so the first line is at y = -150.
        ''' </summary>
        Protected Sub DrawHorizontalGridLines(ByVal VP As Canvas.EH_Viewport, ByVal pRec As RectangleF)
            If VP.Zoom < 0.2 Then Exit Sub
            Dim PC As Pen
            Dim alpha As Integer = EH_UI_Box.InterpolateAlphaGradient(0.2, 0.5, 0, 30, VP.Zoom)
            PC = New Pen(Color.FromArgb(alpha, 0, 0, 0))
            Dim idx As Integer = Convert.ToInt32(pRec.Top / RowHeight) - 1
            Dim xo As Single = 0
            xo = Math.Max(xo, pRec.Left)
            xo = Math.Min(xo, pRec.Right)
            Dim X As Integer
            For i As Integer = idx To Integer.MaxValue
                X = RowHeight * i
                If X > pRec.Bottom Then Exit For
                m_Canvas.Graphics.DrawLine(PC, pRec.Left, CSng(X), pRec.Right, CSng(X))
            Next i
            PC.Dispose()
        End Sub
        ''' <summary>
        ''' Darkens a 30-unit band outside the top edge (y = 0) and left edge (x = 0), plus a radial
        ''' fill in the corner square where the bands meet. xo and yo are 0 clamped into the visible
        ''' range, so each band starts at the origin when it is visible and at the view edge
        ''' otherwise.
        ''' </summary>
        Protected Sub DrawSlabShadow(ByVal VP As Canvas.EH_Viewport, ByVal pRec As RectangleF)
            'DIMENSIONS
            Dim SL As Integer = 30
            ' SD extends each straight band 10 units past the visible width or height.
            Const SD As Integer = 10
            Dim Color1 As Color = Color.FromArgb(80, 0, 0, 0)
            Dim Color2 As Color = Color.FromArgb(0, 0, 0, 0)

            Dim xo As Single = 0
            xo = Math.Max(xo, pRec.Left)
            xo = Math.Min(xo, pRec.Right)
            Dim yo As Single = 0
            yo = Math.Max(yo, pRec.Top)
            yo = Math.Min(yo, pRec.Bottom)

            'UPPER SHADOW
            If pRec.Top < 0.0F And pRec.Top > -(pRec.Height + SL) Then
                ' Reached while pRec.Top is negative and the bottom edge lies below y = -SL, so
                ' the band from y = -30 to 0 overlaps the view: top = -100 with height 90 passes,
                ' with height 60 it does not. A black line marks y = 0 first.
                m_Canvas.Graphics.DrawLine(Pens.Black, xo, 0.0F, xo + pRec.Width, 0.0F)

                Dim S As New RectangleF(xo, -SL, pRec.Width + SD, SL)
                Dim GB As LinearGradientBrush = EH_UI_Box.VerticalGradient(S, Color2, Color1)
                GB.SetSigmaBellShape(0.99F)
                m_Canvas.Graphics.FillRectangle(GB, S)
                GB.Dispose()
            End If

            ' Same test for the left band: a negative left edge and a right edge beyond x = -SL.
            If pRec.Left < 0.0F And pRec.Left > -(pRec.Width + SL) Then
                m_Canvas.Graphics.DrawLine(Pens.Black, 0.0F, yo, 0.0F, yo + pRec.Height)

                Dim S As New RectangleF(-SL, yo, SL, pRec.Height + SD)
                Dim GB As New LinearGradientBrush(S, Color2, Color1, LinearGradientMode.Horizontal)
                ' Horizontal mode puts Color2 at x = -30, and SetSigmaBellShape(0.99) places the
                ' full Color1 at 99% of the width with a bell-curve falloff, so the darkest part
                ' lies just left of x = 0.
                GB.SetSigmaBellShape(0.99F)
                m_Canvas.Graphics.FillRectangle(GB, S)
                GB.Dispose()
            End If

            'QUADRANTS
            Dim Q As New RectangleF(-SL, -SL, 2 * SL, 2 * SL)
            ' Q is a 60 x 60 square centred on the origin. Its ellipse gradient fades from Color1
            ' at (0, 0) to transparent at radius 30, but only the upper-left quarter (-30, -30, 30
            ' x 30) is filled, the corner the two bands leave out; it is skipped when Q is not in
            ' view.
            Dim rf As RectangleF = RectangleF.Intersect(pRec, Q)
            If Not rf.IsEmpty Then
                Dim gp As New GraphicsPath
                gp.AddEllipse(Q)

                Dim pg As New PathGradientBrush(gp)
                pg.CenterColor = Color1
                pg.CenterPoint = New Point(0, 0)
                pg.SurroundColors = New Color() {Color2}
                pg.SetSigmaBellShape(0.99F)

                m_Canvas.Graphics.FillRectangle(pg, New RectangleF(-SL, -SL, SL, SL))

                gp.Dispose()
                pg.Dispose()
            End If

        End Sub
#End Region

#Region " Graphics Element "
        ''' <summary>
        ''' The fill path is a closed triangle with base (-1, 0) to (1, 0) and tip (0, 3). GDI+
        ''' scales custom cap geometry by pen width, so on the 3-wide dynamic wire pen it is 6 wide
        ''' and 9 long.
        ''' </summary>
        Protected Function ArrowLineCap() As CustomLineCap
            Dim s As Single = 1.0F
            Dim gp As New GraphicsPath
            gp.AddLines(New PointF() {New PointF(0.0F, 0.0F), _
                                    New PointF(-s * 1.0F, 0.0F), _
                                    New PointF(0, s * 3.0F), _
                                    New PointF(s * 1.0F, 0.0F), _
                                    New PointF(0.0F, 0.0F)})
            gp.CloseAllFigures()
            Dim LC As New CustomLineCap(Nothing, gp, LineCap.ArrowAnchor)
            LC.SetStrokeCaps(LineCap.Flat, LineCap.Flat)
            gp.Dispose()
            Return LC
        End Function
        ''' <summary>
        ''' Built the same way with s = 2: a 4-wide body from y = 0 to about y = 6, with two
        ''' zero-width spikes at x = -1 and x = 1 reaching y = 10, each traced out and back along
        ''' one line.
        ''' </summary>
        Protected Function PlugLineCap() As CustomLineCap
            Dim s As Single = 2.0F
            Dim gp As New GraphicsPath
            gp.AddLines(New PointF() {
                        New PointF(0.0F, 0.0F), _
                        New PointF(-s, 0.0F), _
                        New PointF(-s, 2 * s), _
                        New PointF(-0.5F * s, 3 * s), _
                        New PointF(-0.5F * s, 5 * s), _
                        New PointF(-0.5F * s, 3 * s), _
                        New PointF(0.5F * s, 3 * s), _
                        New PointF(0.5F * s, 5 * s), _
                        New PointF(0.5F * s, 3 * s), _
                        New PointF(s, 3 * s), _
                        New PointF(s, 0.0F), _
                        New PointF(0.0F, 0.0F)})
            gp.CloseAllFigures()
            Dim LC As New CustomLineCap(Nothing, gp, LineCap.ArrowAnchor)
            LC.SetStrokeCaps(LineCap.Flat, LineCap.Flat)
            gp.Dispose()
            Return LC
        End Function
        ''' <summary>
        ''' One cubic Bezier whose control points lie level with each end, pushed left or right by
        ''' the direction flags. The push is the larger of half the horizontal gap and
        ''' three-quarters of the vertical gap: A = (0, 0), B = (200, 40) gives max(100, 30) = 100,
        ''' so with A rightward and B leftward both control points sit at x = 100; B = (20, 200)
        ''' gives max(10, 150) = 150.
        ''' </summary>
        Protected Function ConnectionPath(ByVal A As PointF, ByVal B As PointF, ByVal ADir As EH_WireDirection, ByVal BDir As EH_WireDirection) As Drawing2D.GraphicsPath
            Dim bTA, bTB As PointF
            Dim bDistance As Single = 0.75F * Math.Abs(B.Y - A.Y)
            Dim hDistance As Single = Math.Abs(0.5F * (B.X - A.X))
            If hDistance < bDistance Then hDistance = bDistance

            'FIND CONTROL POINTS
            If ADir = EH_WireDirection.Left Then
                bTA = New PointF(A.X - hDistance, A.Y)
            Else
                bTA = New PointF(A.X + hDistance, A.Y)
            End If

            If BDir = EH_WireDirection.Left Then
                bTB = New PointF(B.X - hDistance, B.Y)
            Else
                bTB = New PointF(B.X + hDistance, B.Y)
            End If

            'CREATE PATH
            Dim acPath As New Drawing2D.GraphicsPath()
            ' The curve starts at B, so a pen's start cap is drawn at the B end.
            acPath.AddBezier(B, bTB, bTA, A)
            Return acPath
        End Function
#End Region

#Region " Math Helpers "
        ''' <summary>
        ''' Applies min and then max, so if min &gt; max the result is max; an omitted bound leaves
        ''' that side open, e.g. Clip(-5, 0, 10) = 0 and Clip(15, 0) = 15.
        ''' </summary>
        Protected Function Clip(ByVal [in] As Integer, Optional ByVal min As Integer = Integer.MinValue, Optional ByVal max As Integer = Integer.MaxValue) As Integer
            Return Math.Min(Math.Max([in], min), max)
        End Function
        Protected Function Clip(ByVal [in] As Single, Optional ByVal min As Single = Single.MinValue, Optional ByVal max As Single = Single.MaxValue) As Single
            Return Math.Min(Math.Max([in], min), max)
        End Function
        ''' <summary>
        ''' Radians to degrees as Single: Math.PI / 2 gives 90.
        ''' </summary>
        Protected Function ToDegrees(ByVal [in] As Double) As Single
            Return Convert.ToSingle(180 * ([in] / Math.PI))
        End Function
#End Region

#Region " Connections "
        ''' <summary>
        ''' Endpoints less than 2 units apart on both axes draw nothing. A straight line replaces a
        ''' missing curve, and a 1-wide black pen replaces a missing wire pen, which GenerateWirePen
        ''' returns for types other than Dynamic and Static.
        ''' </summary>
        Public Sub DrawConnection(ByVal A As PointF, ByVal B As PointF, ByVal A_Dir As EH_WireDirection, ByVal B_Dir As EH_WireDirection, _
                                  ByVal A_Selected As Boolean, ByVal B_Selected As Boolean, ByVal Type As EH_ConnectionType)
            If Math.Abs(A.X - B.X) < 2.0F AndAlso Math.Abs(A.Y - B.Y) < 2.0F Then Exit Sub

            Dim path As Drawing2D.GraphicsPath = ConnectionPath(A, B, A_Dir, B_Dir)
            If path Is Nothing Then
                path = New Drawing2D.GraphicsPath()
                path.AddLine(A, B)
            End If

            Dim pen As Pen = GenerateWirePen(A, B, A_Selected, B_Selected, Type)
            If pen Is Nothing Then pen = New Pen(Color.Black)

            ' A failing DrawPath is caught and reported through ASSERT, listing every input.
            Try
                m_Canvas.Graphics.DrawPath(pen, path)
            Catch ex As Exception
                ASSERT(False, _
                "Connection could not be drawn:" & vbNewLine & _
                ex.Message & vbNewLine & _
                vbNewLine & _
                String.Format("A: ({0}, {1})", A.X, A.Y) & vbNewLine & _
                String.Format("B: ({0}, {1})", B.X, B.Y) & vbNewLine & _
                String.Format("A_Dir: {0}", A_Dir) & vbNewLine & _
                String.Format("B_Dir: {0}", B_Dir) & vbNewLine & _
                String.Format("A_Selected: {0}", A_Selected) & vbNewLine & _
                String.Format("B_Selected: {0}", B_Selected) & vbNewLine & _
                String.Format("Type: {0}", Type))
            End Try

            path.Dispose()
            pen.Dispose()
        End Sub
        ''' <summary>
        ''' Returns a new pen that the caller disposes, as DrawConnection does, or Nothing for other
        ''' types.
        ''' </summary>
        Protected Function GenerateWirePen(ByVal A As PointF, ByVal B As PointF, ByVal A_Selected As Boolean, ByVal B_Selected As Boolean, ByVal Type As EH_ConnectionType) As Pen
            Select Case Type
                Case EH_ConnectionType.Dynamic
                    Dim pen As New Pen(Palette.Foreground, 3.0F)
                    Dim cap As CustomLineCap = ArrowLineCap()
                    pen.CustomStartCap = cap
                    cap.Dispose()
                    ' Dash lengths are multiples of the pen width, so {2, 1} on this 3-wide pen
                    ' gives 6 units drawn and 3 skipped; the arrow start cap lands at B, where
                    ' ConnectionPath begins.
                    pen.DashPattern = New Single() {2.0F, 1.0F}
                    pen.LineJoin = LineJoin.Round
                    Return pen
                Case EH_ConnectionType.Static
                    '1. DETERMINE COLOR
                    Dim DefaultColor As Color = Color.FromArgb(120, 0, 0, 0)

                    ' Both ends selected gives solid Palette.DefaultSelection, neither gives
                    ' 120-alpha black, one gives a gradient along the longer axis with the
                    ' selection colour at the selected end. A = (0, 0) selected, B = (300, 50): dx
                    ' = 300 > dy = 50 and A is left of B, so the gradient runs from selection
                    ' colour on the left to default on the right.
                    Dim brush As Brush = Nothing
                    Dim dx As Single = Math.Abs(A.X - B.X)
                    Dim dy As Single = Math.Abs(A.Y - B.Y)
                    Dim GradientBox As RectangleF = RectangleF.FromLTRB(Math.Min(A.X, B.X), Math.Min(A.Y, B.Y), Math.Max(A.X, B.X), Math.Max(A.Y, B.Y))
                    ' Growing by 2 keeps the box from being zero wide or high when the ends share
                    ' an x or y, which LinearGradientBrush rejects; a flat wire from (0, 10) to
                    ' (100, 10) gets a 4-high box.
                    GradientBox.Inflate(2, 2)

                    If A_Selected And B_Selected Then
                        brush = New SolidBrush(Palette.DefaultSelection)
                    ElseIf Not A_Selected And Not B_Selected Then
                        brush = New SolidBrush(DefaultColor)
                    ElseIf (dx > dy) Then
                        If (A_Selected And A.X < B.X) Or (B_Selected And B.X < A.X) Then
                            brush = New LinearGradientBrush(GradientBox, Palette.DefaultSelection, DefaultColor, LinearGradientMode.Horizontal)
                            ' TileFlipXY mirrors the gradient beyond the box instead of restarting
                            ' it from the first colour.
                            CType(brush, LinearGradientBrush).WrapMode = WrapMode.TileFlipXY
                        Else
                            brush = New LinearGradientBrush(GradientBox, DefaultColor, Palette.DefaultSelection, LinearGradientMode.Horizontal)
                            CType(brush, LinearGradientBrush).WrapMode = WrapMode.TileFlipXY
                        End If
                    Else
                        If (A_Selected And A.Y < B.Y) Or (B_Selected And B.Y < A.Y) Then
                            brush = EH_UI_Box.VerticalGradient(GradientBox, Palette.DefaultSelection, DefaultColor)
                            CType(brush, LinearGradientBrush).WrapMode = WrapMode.TileFlipXY
                        Else
                            brush = EH_UI_Box.VerticalGradient(GradientBox, DefaultColor, Palette.DefaultSelection)
                            CType(brush, LinearGradientBrush).WrapMode = WrapMode.TileFlipXY
                        End If
                    End If

                    If brush Is Nothing Then brush = New SolidBrush(Color.Black)

                    Dim pen As New Pen(brush, 3)
                    brush.Dispose()
                    Return pen
                Case Else
                    Return Nothing
            End Select
        End Function
#End Region

        ''' <summary>
        ''' Public writable colour fields read by the painter at each draw, so a change shows on the
        ''' next repaint.
        ''' </summary>
        Public Class EH_Palette
            ''' <summary>
            ''' 95% of each system control channel, e.g. 240 becomes 228; DrawCanvas hatches it over
            ''' Background in the area left of x = 0 or above y = 0.
            ''' </summary>
            Public LockedBackground As Color = Color.FromArgb(Convert.ToInt32(0.95 * SystemColors.Control.R), Convert.ToInt32(0.95 * SystemColors.Control.G), Convert.ToInt32(0.95 * SystemColors.Control.B))
            Public Background As Color = SystemColors.Control
            Public Foreground As Color = SystemColors.ControlText
            Public Content As Color = SystemColors.Window

            Public DefaultSelection As Color = Color.FromArgb(100, 200, 0)
            Public SelectedBackground As Color = SystemColors.Highlight
            Public SelectedForeGround As Color = SystemColors.HighlightText

            Public Highlight As Color = Color.FromArgb(200, 255, 255, 255)
            Public Shadow As Color = Color.FromArgb(128, 0, 0, 0)

            Public error_dark As Color = Color.FromArgb(150, 0, 0)
            Public error_bright As Color = Color.FromArgb(255, 140, 150)

            Public warning_dark As Color = Color.FromArgb(240, 100, 0)
            Public warning_bright As Color = Color.FromArgb(255, 200, 0)

            Public neutral_dark As Color = Color.FromArgb(0, 0, 150)
            Public neutral_bright As Color = Color.FromArgb(100, 150, 255)

            Public valid_dark As Color = Color.FromArgb(0, 150, 0)
            Public valid_bright As Color = Color.FromArgb(150, 255, 0)
        End Class

    End Class
End Namespace
