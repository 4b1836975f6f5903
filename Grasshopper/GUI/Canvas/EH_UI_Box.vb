' Draws one box on a canvas: a rounded rectangle or a hexagon with a gradient or solid fill, an
' optional hatch, a two-tone outline, round connection grips and a caption. The constructors and
' property setters store geometry and text, and changes that affect shape or caption clear the
' cached outline paths and text anchor. OuterPath, InnerPath and TextPos rebuild those caches
' lazily on first use after a clear. The RenderToDevice overloads paint the layers in a fixed
' order: grips, fill, optional hatch, outlines, text. The shared helpers that build paths, brushes
' and colours can also be called without an instance.
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace GUI.Canvas
  Partial Public Class EH_UI_Box

    ''' <summary>
    ''' Grip centres in canvas coordinates. They are stored as absolute points, so changing Box
    ''' later does not move grips that were already added.
    ''' </summary>
    Private m_InputGrips As List(Of Point)
    Private m_OutputGrips As List(Of Point)

    ''' <summary>
    ''' Chains to the core constructor, which clears the caches first; the text, font and
    ''' orientation are then written straight to the fields, and the caches are still empty, so
    ''' nothing needs clearing again.
    ''' </summary>
    Public Sub New(ByVal Box As System.Drawing.RectangleF, ByVal Palette As EH_Box_Palette, ByVal Text As String, ByVal Font As System.Drawing.Font, Optional ByVal Orientation As EH_Box_TextOrientation = EH_Box_TextOrientation.Horizontal, Optional ByVal HighlightSize As Single = 8.0F, Optional ByVal Radius As Integer = 3)
      Me.New(Box, Palette, HighlightSize, Radius)
      Me.m_Text = Text
      Me.m_Font = Font
      Me.m_Orientation = Orientation
    End Sub
    ''' <summary>
    ''' Core constructor. It leaves text and font unset, so text rendering returns early and the
    ''' caption measures as zero size until Text and Font are assigned.
    ''' </summary>
    Public Sub New(ByVal Box As System.Drawing.RectangleF, ByVal Palette As EH_Box_Palette, ByVal HighlightSize As Single, ByVal Radius As Integer)
      m_InputGrips = New List(Of Point)
      m_OutputGrips = New List(Of Point)
      ' Rounds each component to the nearest integer, so all cached paths are built on whole
      ' pixels.
      m_Box = Rectangle.Round(Box)
      m_Palette = Palette
      m_Highlight = HighlightSize
      m_Radius = Radius
      m_Orientation = EH_Box_TextOrientation.Horizontal
      Me.ClearCaches()
    End Sub

    Private m_Palette As EH_Box_Palette
    Private m_Highlight As Single
    Private m_Radius As Integer
    Private m_Box As System.Drawing.Rectangle
    Private m_Font As Font
    Private m_Text As String
    Private m_Orientation As EH_Box_TextOrientation
    Private m_hexagon As Boolean  'Is true, if hexagon

    Private cache_contour_outer As GraphicsPath
    Private cache_contour_inner As GraphicsPath
    Private cache_text_position As PointF

    ''' <summary>
    ''' Returns the live list rather than a copy, so callers can add or remove input grips directly.
    ''' </summary>
    Public ReadOnly Property UpstreamGrips() As List(Of Point)
      Get
        Return m_InputGrips
      End Get
    End Property

    Public ReadOnly Property DownstreamGrips() As List(Of Point)
      Get
        Return m_OutputGrips
      End Get
    End Property

    Public Sub ClearGrips()
      Me.ClearUpstreamGrips()
      Me.ClearDownstreamGrips()
    End Sub

    Public Sub ClearUpstreamGrips()
      m_InputGrips.Clear()
    End Sub

    Public Sub ClearDownstreamGrips()
      m_OutputGrips.Clear()
    End Sub

    ''' <summary>
    ''' Pins the grip to the box's left edge. A NaN Y is ignored. Convert.ToInt32 rounds half to
    ''' even (2.5 becomes 2) and throws OverflowException outside the Int32 range.
    ''' </summary>
    Public Sub AddInputGrip(ByVal Y As Single)
      If Single.IsNaN(Y) Then Return
      Me.AddInputGrip(New Point(Me.m_Box.Left, Convert.ToInt32(Y)))
    End Sub

    Public Sub AddInputGrip(ByVal X As Single, ByVal Y As Single)
      If Single.IsNaN(X) Then Return
      If Single.IsNaN(Y) Then Return
      Me.AddInputGrip(New Point(Convert.ToInt32(X), Convert.ToInt32(Y)))
    End Sub

    Public Sub AddInputGrip(ByVal P As Point)
      m_InputGrips.Add(P)
    End Sub

    ''' <summary>
    ''' Pins the grip to the box's right edge, with the same NaN and rounding rules as the input
    ''' overloads.
    ''' </summary>
    Public Sub AddOutputGrip(ByVal Y As Single)
      If Single.IsNaN(Y) Then Return
      Me.AddOutputGrip(New Point(Me.m_Box.Right, Convert.ToInt32(Y)))
    End Sub

    Public Sub AddOutputGrip(ByVal X As Single, ByVal Y As Single)
      If Single.IsNaN(X) Then Return
      If Single.IsNaN(Y) Then Return
      Me.AddOutputGrip(New Point(Convert.ToInt32(X), Convert.ToInt32(Y)))
    End Sub

    Public Sub AddOutputGrip(ByVal P As Point)
      m_OutputGrips.Add(P)
    End Sub

    ''' <summary>
    ''' The palette and highlight size only affect the fill brush, which is rebuilt on every draw,
    ''' so their setters leave the caches alone.
    ''' </summary>
    Public Property Palette() As EH_Box_Palette
      Get
        Return m_Palette
      End Get
      Set(ByVal value As EH_Box_Palette)
        m_Palette = value
      End Set
    End Property

    Public Property HighlightSize() As Single
      Get
        Return m_Highlight
      End Get
      Set(ByVal value As Single)
        m_Highlight = value
      End Set
    End Property

    ''' <summary>
    ''' The Radius, Box, Text and TextOrientation setters clear caches only when the value actually
    ''' changes. The Font and Hexagon setters clear on every assignment.
    ''' </summary>
    Public Property Radius() As Integer
      Get
        Return m_Radius
      End Get
      Set(ByVal value As Integer)
        If value <> m_Radius Then
          m_Radius = value
          Me.ClearCaches()
        End If
      End Set
    End Property

    Public Property Box() As Rectangle
      Get
        Return m_Box
      End Get
      Set(ByVal value As Rectangle)
        If value <> m_Box Then
          m_Box = value
          Me.ClearCaches()
        End If
      End Set
    End Property

    ''' <summary>
    ''' Worked example: a box at (10,20) that is 100 wide and 40 high has its centre at (60,40). The
    ''' text anchor is derived from this point.
    ''' </summary>
    Public ReadOnly Property Center() As PointF
      Get
        Return New PointF(m_Box.Left + 0.5F * m_Box.Width, m_Box.Top + 0.5F * m_Box.Height)
      End Get
    End Property

    Public Property Font() As Font
      Get
        Return m_Font
      End Get
      Set(ByVal value As Font)
        m_Font = value
        Me.ClearCaches()
      End Set
    End Property

    Public Property Text() As String
      Get
        Return m_Text
      End Get
      Set(ByVal value As String)
        If value <> m_Text Then
          m_Text = value
          Me.ClearCaches()
        End If
      End Set
    End Property

    Public Property TextOrientation() As EH_Box_TextOrientation
      Get
        Return m_Orientation
      End Get
      Set(ByVal value As EH_Box_TextOrientation)
        If value <> m_Orientation Then
          m_Orientation = value
          Me.ClearCaches()
        End If
      End Set
    End Property

    Public Property Hexagon() As Boolean
      Get
        Return m_hexagon
      End Get
      Set(ByVal value As Boolean)
        m_hexagon = value
        Me.ClearCaches()
      End Set
    End Property

    ''' <summary>
    ''' Builds both outlines together, so OuterPath and InnerPath always return a matching pair. The
    ''' inner outline is inset 1 px on every side. For rounded boxes its radius shrinks by 1 so its
    ''' corners follow the outer ones. The hexagon branch ignores Radius.
    ''' </summary>
    Protected Sub CacheOutlinePaths()
      If m_hexagon = True Then
        Dim InnerBox As Rectangle = m_Box
        InnerBox.Inflate(-1, -1)
        cache_contour_outer = EH_UI_Box.CreateHexagon(m_Box, Math.PI / 3.0)
        cache_contour_inner = EH_UI_Box.CreateHexagon(InnerBox, Math.PI / 3.0)
      Else
        Dim BoxInner As Rectangle = m_Box
        BoxInner.Inflate(-1, -1)
        cache_contour_outer = EH_UI_Box.CreateRoundedRectangle(m_Box, m_Radius)
        cache_contour_inner = EH_UI_Box.CreateRoundedRectangle(BoxInner, m_Radius - 1)
      End If
    End Sub

    ''' <summary>
    ''' Drops the cached outlines and text position; they are rebuilt on next use.
    ''' </summary>
    Public Sub ClearCaches()
      cache_contour_outer = Nothing
      cache_contour_inner = Nothing
      ' A NaN X marks the text anchor as stale; TextPos checks exactly this.
      cache_text_position = New PointF(Single.NaN, Single.NaN)
    End Sub

    ''' <summary>
    ''' Centres the text in the box. A vertical caption is drawn rotated by -90 degrees from this
    ''' point, so it starts at the bottom and runs upwards.
    ''' </summary>
    Protected Sub CacheTextLocation()
      Dim sz As SizeF = SizeF.Empty
      ' Measurement uses a throwaway 1x1 bitmap because no target Graphics is at hand. If the text
      ' is empty or the font is null, the size stays empty and the anchor falls on the box centre.
      If (Not String.IsNullOrEmpty(m_Text)) AndAlso (m_Font IsNot Nothing) Then
        Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp)
          sz = g.MeasureString(m_Text, m_Font)
        End Using
      End If
      Dim c As PointF = Me.Center
      If (m_Orientation = EH_Box_TextOrientation.Vertical) Then
        ' Worked example: with centre (60,40) and text measuring 30x12, the anchor is (54,55).
        ' After the rotation the text runs upward to y=25, and its height spans x 54 to 66, so it
        ' is centred on (60,40).
        cache_text_position = New PointF(c.X - 0.5F * sz.Height, c.Y + 0.5F * sz.Width)
      Else
        cache_text_position = New PointF(c.X - 0.5F * sz.Width, c.Y - 0.5F * sz.Height)
      End If
    End Sub

    Protected Function TextPos() As PointF
      ' Rebuilds the anchor only when ClearCaches has marked it stale.
      If Single.IsNaN(cache_text_position.X) Then
        Me.CacheTextLocation()
      End If
      Return cache_text_position
    End Function

    Protected Function OuterPath() As GraphicsPath
      If cache_contour_outer Is Nothing Then
        Me.CacheOutlinePaths()
      End If
      Return cache_contour_outer
    End Function

    Protected Function InnerPath() As GraphicsPath
      If cache_contour_inner Is Nothing Then
        Me.CacheOutlinePaths()
      End If
      Return cache_contour_inner
    End Function


    ''' <summary>
    ''' Gradient runs from opaque white at the top of the box to white at alpha 100 at the bottom.
    ''' This gives the inner rim its fading highlight.
    ''' </summary>
    Protected Function InnerContourPen() As Pen
      Dim lgb As LinearGradientBrush = VerticalGradient(m_Box, Color.FromArgb(255, 255, 255, 255), Color.FromArgb(100, 255, 255, 255))
      Return New Pen(lgb)
    End Function

    ''' <summary>
    ''' Rectangles smaller than 3 px in either direction are grown to 3 first. The diameter is
    ''' capped by the shorter side, which picks one of four shapes. Worked example: 40x20 with
    ''' radius 15 gives diameter min(30,20)=20, so only HeightOnly holds and two half-circle arcs
    ''' form a capsule. At 10x10 with radius 3 the diameter is 6, and four quarter arcs round the
    ''' corners.
    ''' </summary>
    Public Shared Function CreateRoundedRectangle(ByVal Rec As System.Drawing.Rectangle, ByVal Radius As Integer) As GraphicsPath
      Dim Diameter As Integer = 2 * Radius
      If Rec.Width < 3 Then Rec.Width = 3
      If Rec.Height < 3 Then Rec.Height = 3

      Diameter = Math.Min(Diameter, Math.Min(Rec.Width, Rec.Height))
      Dim WidthOnly As Boolean = Diameter >= Rec.Width
      Dim HeightOnly As Boolean = Diameter >= Rec.Height

      'Create the arc path
      Dim r As New GraphicsPath()
      ' Diameter reaches both sides only when the rectangle is square and the cap applied, so the
      ' shape becomes a circle.
      If WidthOnly AndAlso HeightOnly Then
        r.AddEllipse(Rec)
      ElseIf WidthOnly Then
        ' Tall, narrow case: a top half-circle and a bottom half-circle, joined by straight sides
        ' when the figure closes.
        r.AddArc(Rec.Left, Rec.Top, Diameter, Diameter, 180.0F, 180.0F)
        r.AddArc(Rec.Left, Rec.Bottom - Diameter, Diameter, Diameter, 0, 180.0F)
      ElseIf HeightOnly Then
        ' Wide, short case: left and right half-circles joined by straight top and bottom edges.
        r.AddArc(Rec.Left, Rec.Top, Diameter, Diameter, 90.0F, 180.0F)
        r.AddArc(Rec.Right - Diameter, Rec.Top, Diameter, Diameter, 270.0F, 180.0F)
      Else
        r.AddArc(Rec.Left, Rec.Top, Diameter, Diameter, 180.0F, 90.0F)
        r.AddArc(Rec.Right - Diameter, Rec.Top, Diameter, Diameter, 270.0F, 90.0F)
        r.AddArc(Rec.Right - Diameter, Rec.Bottom - Diameter, Diameter, Diameter, 0.0F, 90.0F)
        r.AddArc(Rec.Left, Rec.Bottom - Diameter, Diameter, Diameter, 90.0F, 90.0F)
      End If


      'Path Figure done.
      r.CloseAllFigures()

      Return r
    End Function


    ''' <summary>
    ''' Same construction as the integer overload, in floating point, so fractional rectangles and
    ''' radii keep their precision.
    ''' </summary>
    Public Shared Function CreateRoundedRectangle(ByVal Rec As System.Drawing.RectangleF, ByVal Radius As Single) As GraphicsPath
      Dim Diameter As Single = 2.0F * Radius
      If Rec.Width < 3.0F Then Rec.Width = 3.0F
      If Rec.Height < 3.0F Then Rec.Height = 3.0F

      Diameter = Math.Min(Diameter, Math.Min(Rec.Width, Rec.Height))
      Dim WidthOnly As Boolean = Diameter >= Rec.Width
      Dim HeightOnly As Boolean = Diameter >= Rec.Height

      'Create the arc path
      Dim r As New GraphicsPath()
      If WidthOnly AndAlso HeightOnly Then
        r.AddEllipse(Rec)
      ElseIf WidthOnly Then
        r.AddArc(Rec.Left, Rec.Top, Diameter, Diameter, 180.0F, 180.0F)
        r.AddArc(Rec.Left, Rec.Bottom - Diameter, Diameter, Diameter, 0, 180.0F)
      ElseIf HeightOnly Then
        r.AddArc(Rec.Left, Rec.Top, Diameter, Diameter, 90.0F, 180.0F)
        r.AddArc(Rec.Right - Diameter, Rec.Top, Diameter, Diameter, 270.0F, 180.0F)
      Else
        r.AddArc(Rec.Left, Rec.Top, Diameter, Diameter, 180.0F, 90.0F)
        r.AddArc(Rec.Right - Diameter, Rec.Top, Diameter, Diameter, 270.0F, 90.0F)
        r.AddArc(Rec.Right - Diameter, Rec.Bottom - Diameter, Diameter, Diameter, 0.0F, 90.0F)
        r.AddArc(Rec.Left, Rec.Bottom - Diameter, Diameter, Diameter, 90.0F, 90.0F)
      End If


      'Path Figure done.
      r.CloseAllFigures()

      Return r
    End Function

    ''' <summary>
    ''' Flat-topped hexagon. The left and right points sit at mid-height, and the top and bottom
    ''' edges are inset by delt. Worked example: with height 20 and Angle π/3, delt = round(10 / tan
    ''' 60°) = round(5.77) = 6.
    ''' </summary>
    Public Shared Function CreateHexagon(ByVal Rec As Rectangle, Optional ByVal Angle As Double = Math.PI / 3.0) As GraphicsPath

      If Rec.Width < 3 Then Rec.Width = 3
      If Rec.Height < 3 Then Rec.Height = 3

      Dim delt As Integer = Convert.ToInt32(0.5 * Rec.Height / Math.Tan(Angle))
      Dim r As New GraphicsPath()
      r.AddLines(New Point() _
                {New Point(Rec.X + delt, Rec.Y), _
                  New Point(Rec.Right - delt, Rec.Y), _
                  New Point(Rec.Right, Convert.ToInt32(0.5 * (Rec.Top + Rec.Bottom))), _
                  New Point(Rec.Right - delt, Rec.Bottom), _
                  New Point(Rec.X + delt, Rec.Bottom), _
                  New Point(Rec.X, Convert.ToInt32(0.5 * (Rec.Top + Rec.Bottom)))})
      r.CloseAllFigures()
      Return r
    End Function
    ''' <summary>
    ''' The colour at each height comes from a four-stop blend. Stops 1 and 2 share the position ss,
    ''' so a glossy band fades over the top ss of the box and then steps sharply into the darker
    ''' lower gradient. The TextPanel palette instead returns a plain two-colour vertical gradient.
    ''' </summary>
    Public Shared Function FillBrushConstant(ByVal iRec As System.Drawing.RectangleF, ByVal iPalette As EH_Box_Palette, ByVal bSelected As Boolean, ByVal HighlightSize As Single) As System.Drawing.Brush

      ' Worked example: a highlight of 8 on a box 40 high gives ss = 0.2, so the step falls 8 px
      ' below the top.
      Dim ss As Single = HighlightSize / iRec.Height

      Dim cb As New ColorBlend(4)
      If (bSelected) Then
        ' When selected, Black and Error share one set of colours and the remaining listed
        ' palettes share another, so selection replaces the palette's own colours.
        Select Case iPalette
          Case EH_Box_Palette.Black, EH_Box_Palette.Error

            cb.Colors(0) = Color.FromArgb(220, 255, 185)
            cb.Colors(1) = Color.FromArgb(185, 255, 105)
            cb.Colors(2) = Color.FromArgb(120, 200, 0)
            cb.Colors(3) = Color.FromArgb(45, 90, 0)

          Case EH_Box_Palette.White, EH_Box_Palette.Message, EH_Box_Palette.Info, EH_Box_Palette.Warning

            cb.Colors(0) = Color.FromArgb(240, 255, 230)
            cb.Colors(1) = Color.FromArgb(235, 255, 210)
            cb.Colors(2) = Color.FromArgb(170, 250, 65)
            cb.Colors(3) = Color.FromArgb(105, 210, 0)

          Case EH_Box_Palette.TextPanel

            Return VerticalGradient(iRec, Color.FromArgb(170, 250, 65), Color.FromArgb(105, 210, 0))

        End Select
      Else
        Select Case iPalette
          Case EH_Box_Palette.Black

            cb.Colors(0) = Color.FromArgb(220, 220, 220)
            cb.Colors(1) = Color.FromArgb(150, 150, 150)
            cb.Colors(2) = Color.FromArgb(60, 60, 70)
            cb.Colors(3) = Color.FromArgb(10, 10, 20)

          Case EH_Box_Palette.White

            cb.Colors(0) = Color.FromArgb(255, 255, 255)
            cb.Colors(1) = Color.FromArgb(240, 240, 240)
            cb.Colors(2) = Color.FromArgb(200, 200, 200)
            cb.Colors(3) = Color.FromArgb(130, 130, 130)

          Case EH_Box_Palette.TextPanel

            Return VerticalGradient(iRec, Color.FromArgb(255, 250, 90), Color.FromArgb(255, 230, 50))

          Case EH_Box_Palette.Info

            cb.Colors(0) = Color.FromArgb(255, 255, 0)
            cb.Colors(1) = Color.FromArgb(0, 0, 255)
            cb.Colors(2) = Color.FromArgb(0, 255, 0)
            cb.Colors(3) = Color.FromArgb(255, 0, 0)

          Case EH_Box_Palette.Message

            cb.Colors(0) = Color.FromArgb(230, 255, 200)
            cb.Colors(1) = Color.FromArgb(200, 255, 150)
            cb.Colors(2) = Color.FromArgb(90, 250, 0)
            cb.Colors(3) = Color.FromArgb(10, 180, 0)

          Case EH_Box_Palette.Warning

            cb.Colors(0) = Color.FromArgb(255, 250, 170)
            cb.Colors(1) = Color.FromArgb(255, 230, 130)
            cb.Colors(2) = Color.FromArgb(255, 140, 20)
            cb.Colors(3) = Color.FromArgb(255, 90, 20)

          Case EH_Box_Palette.Error

            cb.Colors(0) = Color.FromArgb(255, 180, 180)
            cb.Colors(1) = Color.FromArgb(250, 135, 135)
            cb.Colors(2) = Color.FromArgb(200, 0, 0)
            cb.Colors(3) = Color.FromArgb(180, 0, 0)

        End Select
      End If

      ' Positions must rise from 0 to 1. Stops 1 and 2 share ss, which is what makes the hard
      ' step.
      cb.Positions(0) = 0
      cb.Positions(1) = ss
      cb.Positions(2) = ss
      cb.Positions(3) = 1.0F

      iRec.Inflate(100, 0)
      ' The two end colours passed here are replaced by the blend assigned on the next line.
      Dim lgb As LinearGradientBrush = VerticalGradient(iRec, Color.Red, Color.Orange)
      lgb.InterpolationColors = cb
      Return lgb

    End Function

    ''' <summary>
    ''' A gradient from the top to the bottom of Rec, made at the origin and moved onto Rec by its
    ''' transform. libgdiplus turns a brush made from a rectangle and LinearGradientMode.Vertical
    ''' into a horizontal one rotated and stretched by the rectangle's aspect, offset by about its
    ''' canvas position times that aspect, and cairo holds gradients in 16.16 fixed point: under the
    ''' viewport's transform, far from the origin or below 100 %, such fills drew nothing or wrong
    ''' colours, or failed with OutOfMemory and left the Graphics unusable for the rest of the frame;
    ''' a gradient with far-off points of its own is placed imprecisely.
    ''' </summary>
    Public Shared Function VerticalGradient(ByVal Rec As RectangleF, ByVal Top As Color, ByVal Bottom As Color) As LinearGradientBrush
      Dim lgb As New LinearGradientBrush(New PointF(0.0F, 0.0F), New PointF(0.0F, Rec.Height), Top, Bottom)
      lgb.TranslateTransform(Rec.X, Rec.Y, MatrixOrder.Append)
      Return lgb
    End Function

    ''' <summary>
    ''' Unselected text is black except on the Black palette, where it is white. Selected text uses
    ''' one colour on the dark palettes (Black, Error) and another on all the others.
    ''' </summary>
    Public Shared Function TextColor(ByVal Palette As EH_Box_Palette, ByVal bSelected As Boolean) As System.Drawing.Color

      Dim c As Color = Color.Black
      If bSelected Then
        If Palette = EH_Box_Palette.Black Or Palette = EH_Box_Palette.Error Then
          c = Color.FromArgb(190, 255, 115)
        Else
          c = Color.FromArgb(45, 95, 0)
        End If
      Else
        If Palette = EH_Box_Palette.Black Then
          c = Color.White
        End If
      End If
      Return c

    End Function

#Region "Render Layers"

    ''' <summary>
    ''' Horizontal scale of G's transform, Elements(0). G.Transform returns a copy, which is disposed here.
    ''' </summary>
    Public Shared Function TransformScale(ByVal G As System.Drawing.Graphics) As Single
      ' Elements(0) equals the zoom only while the transform has no rotation or skew. The
      ' level-of-detail checks below rely on this value.
      Using xform As Matrix = G.Transform
        Return xform.Elements(0)
      End Using
    End Function
    ''' <summary>
    ''' Linear ramp from a0 to a1 as t moves from t0 to t1, clamped outside that range. Worked
    ''' example: t0=0, t1=10, a0=0, a1=255, t=4 gives 0.4 × 255 = 102. The result is also clamped to
    ''' 0–255 in case a0 or a1 lie outside that range.
    ''' </summary>
    Public Shared Function InterpolateAlphaGradient(ByVal t0 As Double, ByVal t1 As Double, ByVal a0 As Integer, ByVal a1 As Integer, ByVal t As Double) As Integer
      If t <= t0 Then Return a0
      If t >= t1 Then Return a1
      If t0 = t1 Then Return Convert.ToInt32(0.5 * (a0 + a1))
      t = (t - t0) / (t1 - t0)
      Dim Result As Integer = Convert.ToInt32(a0 + t * (a1 - a0))
      If Result < 0 Then Result = 0
      If Result > 255 Then Result = 255
      Return Result
    End Function

#Region "Accumulation Methods"
    ''' <summary>
    ''' All convenience overloads draw with the preview hatch off and, unless told otherwise,
    ''' include the text.
    ''' </summary>
    Public Sub RenderToDevice(ByVal G As System.Drawing.Graphics, ByVal bSelected As Boolean)
      Me.RenderToDevice(G, bSelected, True, True)
    End Sub
    Public Sub RenderToDevice(ByVal G As System.Drawing.Graphics, ByVal color_override As Color)
      Me.RenderToDevice(G, color_override, True, True)
    End Sub
    Public Sub RenderToDevice(ByVal G As System.Drawing.Graphics, ByVal bSelected As Boolean, ByVal bIncludeText As Boolean)
      Me.RenderToDevice(G, bSelected, True, bIncludeText)
    End Sub
    ''' <summary>
    ''' Painting order matters: grips go first so the box fill covers their inner halves, and text
    ''' goes last so nothing covers it. The hatch is drawn when bPreview is False.
    ''' </summary>
    Public Sub RenderToDevice(ByVal G As System.Drawing.Graphics, ByVal bSelected As Boolean, ByVal bPreview As Boolean, ByVal bIncludeText As Boolean)
      Me.Internal_RenderGrips_01(G)
      Me.Internal_RenderBackground_02(G, bSelected)
      If bPreview = False Then Me.Internal_RenderPreviewFill_02(G)
      Me.Internal_RenderOutlines_03(G)
      If bIncludeText Then Me.Internal_RenderText_04(G, bSelected)
    End Sub
    Public Sub RenderToDevice(ByVal G As System.Drawing.Graphics, ByVal color_override As Color, ByVal bPreview As Boolean, ByVal bIncludeText As Boolean)
      Me.Internal_RenderGrips_01(G)
      Me.Internal_RenderBackground_02(G, color_override)
      If bPreview = False Then Me.Internal_RenderPreviewFill_02(G)
      Me.Internal_RenderOutlines_03(G)
      If bIncludeText Then
        ' GetBrightness is (max + min) / 2 over the RGB channels. For example, (60,60,60) gives
        ' about 0.235, which is below 0.4, so the text is white.
        If (color_override.GetBrightness() < 0.4F) Then
          Me.Internal_RenderText_04(G, System.Drawing.Color.White)
        Else
          Me.Internal_RenderText_04(G, System.Drawing.Color.Black)
        End If
      End If
    End Sub
#End Region

    ''' <summary>
    ''' Each grip is a black disc of radius 5 with a white disc of radius 3 on top, which leaves a 2
    ''' px ring. Below 50 % zoom the grips are skipped entirely.
    ''' </summary>
    Public Sub Internal_RenderGrips_01(ByVal G As System.Drawing.Graphics)
      Dim scaleX As Single = TransformScale(G)
      If scaleX < 0.5F Then Return

      Dim R As Integer = 5
      Dim r2 As Integer = 3
      ' The stored Point values widen to PointF, so the disc coordinates are computed in floating
      ' point.
      For Each P As PointF In m_InputGrips
        G.FillEllipse(Brushes.Black, P.X - R, P.Y - R, 2 * R, 2 * R)
        G.FillEllipse(Brushes.White, P.X - r2, P.Y - r2, 2 * r2, 2 * r2)
      Next
      For Each P As PointF In m_OutputGrips
        G.FillEllipse(Brushes.Black, P.X - R, P.Y - R, 2 * R, 2 * R)
        G.FillEllipse(Brushes.White, P.X - r2, P.Y - r2, 2 * r2, 2 * r2)
      Next

    End Sub
#Region "Special functions"
    Public Sub Internal_RenderBackground_02(ByVal G As System.Drawing.Graphics, ByVal bSelected As Boolean)


      Dim fillBrush As Brush
      ' A new brush is made each time, so palette, selection or highlight changes show without
      ' clearing any cache.
      fillBrush = FillBrushConstant(m_Box, m_Palette, bSelected, m_Highlight)
      G.FillPath(fillBrush, OuterPath)
      fillBrush.Dispose()
    End Sub
    Public Sub Internal_RenderBackground_02(ByVal G As System.Drawing.Graphics, ByVal cOverride As System.Drawing.Color)
      Dim fillBrush As Brush
      ' For a translucent override colour, a checkerboard is painted first so the transparency
      ' stays visible through the solid fill.
      If cOverride.A < 255 Then
        fillBrush = New HatchBrush(HatchStyle.LargeCheckerBoard, Color.White, Color.LightGray)
        G.FillPath(fillBrush, OuterPath)
        fillBrush.Dispose()
      End If
      fillBrush = New SolidBrush(cOverride)
      G.FillPath(fillBrush, OuterPath)
      fillBrush.Dispose()
    End Sub
    Public Sub Internal_RenderPreviewFill_02(ByVal G As System.Drawing.Graphics)
      Dim path_inner As GraphicsPath = Me.InnerPath

      If path_inner Is Nothing Then Return

      ' Semi-transparent diagonal hatch limited to the inner outline, so the 1 px rim stays
      ' unhatched.
      Dim hb As HatchBrush = New HatchBrush(HatchStyle.DarkUpwardDiagonal, Color.FromArgb(35, Color.Black), Color.FromArgb(50, Color.White))
      G.FillPath(hb, path_inner)
      hb.Dispose()
      hb = Nothing

    End Sub
    Public Sub Internal_RenderOutlines_03(ByVal G As System.Drawing.Graphics)
      ' The black outer outline is always drawn. The inner highlight rim appears only above 50 %
      ' zoom, where a 1 px inset can still be told apart from the outer line.
      G.DrawPath(Pens.Black, Me.OuterPath)
      Dim scaleX As Single = TransformScale(G)
      If scaleX > 0.5F Then
        G.DrawPath(Me.InnerContourPen, Me.InnerPath)
      End If
    End Sub
    ''' <summary>
    ''' Draws only the outer outline with the caller's pen. The caller keeps ownership of the pen
    ''' and must dispose it.
    ''' </summary>
    Public Sub Internal_RenderOutlines_03(ByVal G As System.Drawing.Graphics, ByVal pen As System.Drawing.Pen)
      G.DrawPath(pen, Me.OuterPath)
    End Sub
    Public Sub Internal_RenderText_04(ByVal G As System.Drawing.Graphics, ByVal bSelected As Boolean)
      If String.IsNullOrEmpty(Me.m_Text) Then Return
      Dim scaleX As Single = TransformScale(G)
      ' Below 40 % zoom the caption is skipped entirely; the colour overload repeats the same
      ' check so it can also be called directly.
      If scaleX <= 0.4 Then Return
      Me.Internal_RenderText_04(G, EH_UI_Box.TextColor(Me.Palette, bSelected))
    End Sub
    Public Sub Internal_RenderText_04(ByVal G As System.Drawing.Graphics, ByVal cOverride As System.Drawing.Color)
      If (String.IsNullOrEmpty(Me.m_Text)) Then Return
      Dim scaleX As Single = TransformScale(G)
      If (scaleX <= 0.4) Then Return

      Dim br As Brush = New SolidBrush(cOverride)
      Select Case Me.m_Orientation
        Case EH_Box_TextOrientation.Horizontal
          ' ClearType grid fitting is used only at exactly 100 % zoom. Any other scale uses plain
          ' antialiasing.
          If (scaleX = 1.0F) Then
            G.TextRenderingHint = TextRenderingHint.ClearTypeGridFit
          Else
            G.TextRenderingHint = TextRenderingHint.AntiAlias
          End If

          Dim sf As New StringFormat()
          sf.Alignment = StringAlignment.Center
          sf.LineAlignment = StringAlignment.Center
          sf.Trimming = StringTrimming.EllipsisCharacter

          ' Horizontal text is centred in the whole box by the StringFormat and trimmed with an
          ' ellipsis if it does not fit. This path does not use the cached anchor.
          G.DrawString(Me.m_Text, Me.m_Font, br, Me.m_Box, sf)
          sf.Dispose()
          Exit Select
        Case EH_Box_TextOrientation.Vertical
          ' G.Transform returns a copy, so m0 can be reassigned afterwards to restore the view,
          ' and both copies are then disposed.
          Dim m0 As Matrix = G.Transform
          Dim m1 As Matrix = m0.Clone

          Dim TP As PointF = Me.TextPos
          m1.Translate(TP.X, TP.Y)
          ' Rotating by -90 makes the text's baseline point up the screen. Drawing at the local
          ' origin places the text's start at the cached anchor.
          m1.Rotate(-90)
          G.Transform = m1
          G.TextRenderingHint = TextRenderingHint.AntiAlias
          G.DrawString(Me.m_Text, Me.m_Font, br, 0, 0)

          G.Transform = m0
          m0.Dispose() : m1.Dispose()
          Exit Select
      End Select
      br.Dispose()

    End Sub
#End Region

#End Region
  End Class
End Namespace
