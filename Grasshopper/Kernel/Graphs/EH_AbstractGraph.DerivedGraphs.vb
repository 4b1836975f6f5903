' Implements four editable curve graphs (Perlin noise, power, parabola and square root) and a sum
' of two sine waves, each mapping a parameter t to a value. Each graph keeps its equation state in
' fields. CreateGrips turns that state into draggable grips, UpdateEquation reads grip positions
' back into the state, and ValueAt evaluates the curve from the state alone. Read clears the
' grips, restores the state from named values or chunks and rebuilds the grips, so Write and Read
' must use the same keys.
Imports System.Collections
Imports System.Collections.Generic
Imports Grasshopper.Kernel.Types
Imports System.Drawing.Drawing2D
Imports System.Drawing

Namespace Kernel.Graphs
  ''' <summary>
  ''' Fractal noise curve: up to six octaves of cubic-interpolated table noise, centred on the point
  ''' (x_offset, y_offset), scaled by amplitude and damped by decay at each octave.
  ''' </summary>
  Public Class EH_PerlinGraph
    Inherits EH_AbstractGraph
    Public Sub New()
      MyBase.New("Perlin", "Perlin noise distribution")
    End Sub
    ''' <summary>
    ''' Only the five parameters are copied here; the duplicate gets its grips from them when
    ''' CreateGrips runs.
    ''' </summary>
    Protected Overrides Function CreateDerivedDuplicate() As EH_AbstractGraph
      Dim rec As New EH_PerlinGraph

      rec.x_offset = Me.x_offset
      rec.y_offset = Me.y_offset
      rec.frequency = Me.frequency
      rec.amplitude = Me.amplitude
      rec.decay = Me.decay

      Return (rec)
    End Function

    ''' <summary>
    ''' Example with the defaults (x_offset 0.5, frequency 0.1, amplitude 0.3, decay 0.3): t = 0.7
    ''' becomes (0.7 - 0.5) / 0.1 = 2. The first octave adds 0.3 * Smooth(2), and the second adds
    ''' 0.09 * Smooth(2 * 1.7 + 5 = 8.4). A decay of 0 stops the loop after the first octave because
    ''' a becomes 0.
    ''' </summary>
    Public Overrides Function ValueAt(ByVal t As Double) As Double
      Dim v, f, a, stack As Double
      Dim depths As Int32

      '- Shift the input towards x_offset
      t -= Me.x_offset

      '- Verify frequency
      f = Me.frequency
      ' A zero frequency would divide by zero when scaling t, so it is replaced by 0.001, which
      ' scales t by 1000 and makes the noise vary very quickly.
      If f = 0 Then f = 1.0 / 1000.0

      '- Scale X
      t = t * (1 / f)

      '- Initialize
      v = Me.y_offset
      a = Me.amplitude

      '- Calculate pulses
      For depths = 0 To 5
        '- Verify amplitude
        If a = 0 Then Exit For

        '- Create smooth noise
        stack = Smooth(t) * a

        '- Accummulate
        v += stack

        '- Reseed parameters
        t = t * 1.7 + 5
        ' Octave weights form a geometric series: amplitude, amplitude * decay, amplitude * decay
        ' ^ 2, and so on.
        a = a * Me.decay
      Next

      '- Done
      Return (v)
    End Function

    ''' <summary>
    ''' Finds the integer cell containing x and interpolates inside it, using the two outer
    ''' neighbours for the slope. For example, x = 2.4 samples cells 1 to 4 and interpolates at 0.4
    ''' between cells 2 and 3. Floor keeps negative x consistent: -0.5 gives n = -1 with fraction
    ''' 0.5. Convert.ToInt32 throws OverflowException once the floored value leaves the Int32 range.
    ''' </summary>
    Protected Function Smooth(ByVal x As Double) As Double
      Dim n As Int32, v0, v1, v2, v3 As Double
      n = Convert.ToInt32(Math.Floor(x))
      v0 = Noise(n - 1)
      v1 = Noise(n)
      v2 = Noise(n + 1)
      v3 = Noise(n + 2)
      Return (Me.Interpolate(v0, v1, v2, v3, x - n))
    End Function

    ''' <summary>
    ''' Subtracting 0.5 means a table sample of exactly 0.5 contributes nothing to the sum.
    ''' </summary>
    Protected Function Noise(ByVal i As Integer) As Double
      Return (EH_NoiseTable.Sample(i) - 0.5)
    End Function

    ''' <summary>
    ''' This cubic passes through v1 at a = 0 and v2 at a = 1. At a = 0 only s = v1 remains. At a =
    ''' 1 the terms sum to p + (v0 - v1 - p) + (v2 - v0) + v1 = v2, so neighbouring cells join
    ''' without jumps.
    ''' </summary>
    Protected Function Interpolate(ByVal v0 As Double, ByVal v1 As Double, ByVal v2 As Double, ByVal v3 As Double, ByVal a As Double) As Double
      Dim p, q, r, s As Double
      p = v3 - v2 - (v0 - v1)
      q = v0 - v1 - p
      r = v2 - v0
      s = v1
      Return (p * a ^ 3 + q * a ^ 2 + r * a + s)
    End Function


    ''' <summary>
    ''' These defaults also seed the grips, and all five values round-trip through Write and Read
    ''' under their own names.
    ''' </summary>
    Protected x_offset As Double = 0.5
    Protected y_offset As Double = 0.5
    Protected frequency As Double = 0.1
    Protected amplitude As Double = 0.3
    Protected decay As Double = 0.3

#Region " Grips "
    ''' <summary>
    ''' Grip order is fixed because Internal_GripChanged and UpdateEquation index it directly: 0 is
    ''' the centre, 1 and 2 sit at plus and minus frequency, 3 and 4 at plus and minus amplitude,
    ''' and 5 sits at x 0.9 with decay as its height.
    ''' </summary>
    Protected Overrides Sub CreateGrips()
      Me.ClearGrips()
      Me.AddGrip(New EH_GraphGrip(x_offset, y_offset))
      Me.AddGrip(New EH_GraphGrip(x_offset + frequency, y_offset, EH_GripConstraint.horizontal))
      Me.AddGrip(New EH_GraphGrip(x_offset - frequency, y_offset, EH_GripConstraint.horizontal))
      Me.AddGrip(New EH_GraphGrip(x_offset, y_offset + amplitude, EH_GripConstraint.vertical))
      Me.AddGrip(New EH_GraphGrip(x_offset, y_offset - amplitude, EH_GripConstraint.vertical))
      Me.AddGrip(New EH_GraphGrip(0.9, decay, EH_GripConstraint.vertical))
    End Sub
    ''' <summary>
    ''' Frequency and amplitude are measured only against grips 2 and 4, so moving grip 1 or 3 takes
    ''' effect through the mirroring in Internal_GripChanged.
    ''' </summary>
    Protected Overrides Sub UpdateEquation()
      Me.x_offset = Me.Grips(0).X
      Me.y_offset = Me.Grips(0).Y
      Me.frequency = Math.Abs(Me.Grips(0).X - Me.Grips(2).X)
      Me.amplitude = Math.Abs(Me.Grips(0).Y - Me.Grips(4).Y)
      Me.decay = Me.Grips(5).Y
    End Sub
    ''' <summary>
    ''' No parameter combination is rejected, because a zero frequency is handled inside ValueAt.
    ''' </summary>
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        Return (True)
      End Get
    End Property
    ''' <summary>
    ''' Clamps the moved grip, keeps the partner grips symmetric about grip 0, then recomputes the
    ''' equation. Moving the centre relies on the old frequency and amplitude fields, which is why
    ''' UpdateEquation runs last. Example: with the centre at x 0.5, dragging grip 1 to 0.7 puts
    ''' grip 2 at 0.5 + (0.5 - 0.7) = 0.3, giving frequency 0.2.
    ''' </summary>
    Protected Overrides Sub Internal_GripChanged(ByVal grip As EH_GraphGrip, ByVal bIntermediate As Boolean)
      grip.LimitToUnitDomain(True, True)

      Select Case grip.Index
        Case 0 '- Offset moved!
          '- Snap frequency and amplitude grips
          Me.Grips(1).X = grip.X + Me.frequency
          Me.Grips(1).Y = grip.Y
          Me.Grips(2).X = grip.X - Me.frequency
          Me.Grips(2).Y = grip.Y
          Me.Grips(3).X = grip.X
          Me.Grips(3).Y = grip.Y + Me.amplitude
          Me.Grips(4).X = grip.X
          Me.Grips(4).Y = grip.Y - Me.amplitude
        Case 1 '- Positive frequency
          Me.Grips(2).X = Me.Grips(0).X + (Me.Grips(0).X - Me.Grips(1).X)
        Case 2 '- Negative frequency
          Me.Grips(1).X = Me.Grips(0).X - (Me.Grips(2).X - Me.Grips(0).X)
        Case 3 '- Positive amplitude
          Me.Grips(4).Y = Me.Grips(0).Y - (Me.Grips(3).Y - Me.Grips(0).Y)
        Case 4 '- Negative amplitude
          Me.Grips(3).Y = Me.Grips(0).Y + (Me.Grips(0).Y - Me.Grips(4).Y)
      End Select

      Me.UpdateEquation()
    End Sub

#End Region

#Region " Rendering Properties "
    Public Overrides ReadOnly Property GraphTypeID() As System.Guid
      Get
        Dim id As New Guid("{3507A8F5-041D-4e91-94D1-2C309EFC6450}")
        Return (id)
      End Get
    End Property
    Public Overrides ReadOnly Property Icon_16x16() As System.Drawing.Image
      Get
        Return (My.Resources.Graph_Perlin_16x16)
      End Get
    End Property
#End Region

#Region " IO "
    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      writer.SetDouble("x_offset", Me.x_offset)
      writer.SetDouble("y_offset", Me.y_offset)
      writer.SetDouble("frequency", Me.frequency)
      writer.SetDouble("amplitude", Me.amplitude)
      writer.SetDouble("decay", Me.decay)

      Return (True)
    End Function
    ''' <summary>
    ''' Grips are rebuilt from the restored fields, so grip positions are never stored separately.
    ''' </summary>
    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      Me.ClearGrips()

      Me.x_offset = reader.GetDouble("x_offset")
      Me.y_offset = reader.GetDouble("y_offset")
      Me.frequency = reader.GetDouble("frequency")
      Me.amplitude = reader.GetDouble("amplitude")
      Me.decay = reader.GetDouble("decay")

      Me.CreateGrips()

      Return (True)
    End Function
#End Region

  End Class

  ''' <summary>
  ''' Curve t ^ pow, where pow is chosen so the curve passes through the single grip (Gx, Gy).
  ''' </summary>
  Public Class EH_PowerGraph
    Inherits EH_AbstractGraph

    Public Sub New()
      MyBase.New("Power", "Power function distribution")
      Me.pow = 1.0
      Me.Gx = 0.5
      Me.Gy = 0.5
    End Sub

    Protected Overrides Function CreateDerivedDuplicate() As EH_AbstractGraph
      Dim rec As New EH_PowerGraph
      rec.pow = Me.pow
      rec.Gx = Me.Gx
      rec.Gy = Me.Gy

      Return (rec)
    End Function

    ''' <summary>
    ''' Special cases come first: pow 0 gives 1 even at t = 0, pow 1 returns t unchanged, infinite
    ''' powers become step functions, and NaN yields 0. Otherwise the result is t ^ pow; for
    ''' example, pow 2 maps 0.5 to 0.25, and a negative t with a fractional pow gives NaN.
    ''' </summary>
    Public Overrides Function ValueAt(ByVal t As Double) As Double

      If pow = 0 Then Return 1.0
      If pow = 1 Then Return (t)

      If Double.IsPositiveInfinity(pow) Then Return (If(t < 1, 0, 1))
      If Double.IsNegativeInfinity(pow) Then Return (If(t <= 0, 0, 1))

      If Double.IsNaN(pow) Then Return (0.0)

      Return (t ^ pow)
    End Function

    ''' <summary>
    ''' Gx and Gy hold the grip position. The value of pow is derived from them in UpdateEquation,
    ''' but Write stores it and Read restores it directly.
    ''' </summary>
    Protected pow, Gx, Gy As Double

    Protected Overrides Sub CreateGrips()
      Me.ClearGrips()
      Me.AddGrip(New EH_GraphGrip(Me.Gx, Me.Gy))
    End Sub
    ''' <summary>
    ''' Solves Gx ^ pow = Gy, so pow = log(Gy) / log(Gx); grip (0.5, 0.25) gives pow 2. The checks
    ''' run in order. Equal coordinates give the identity line, even at (0, 0) or (1, 1). Next, Gx =
    ''' 0 or Gy = 1 gives -Infinity, and then Gx = 1 or Gy = 0 gives +Infinity. A negative
    ''' coordinate makes Math.Log return NaN.
    ''' </summary>
    Protected Overrides Sub UpdateEquation()
      Me.Gx = Me.Grips(0).X
      Me.Gy = Me.Grips(0).Y

      If Me.Gx = Me.Gy Then
        Me.pow = 1
      ElseIf Me.Gx = 0 Or Me.Gy = 1 Then
        Me.pow = Double.NegativeInfinity
      ElseIf Me.Gx = 1 Or Me.Gy = 0 Then
        Me.pow = Double.PositiveInfinity
      Else
        Me.pow = Math.Log(Gy, Gx)
      End If
    End Sub
    ''' <summary>
    ''' Rejects the step-function and NaN powers, although ValueAt still evaluates them.
    ''' </summary>
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        If Double.IsInfinity(Me.pow) Then Return (False)
        If Double.IsNaN(Me.pow) Then Return (False)
        Return (True)
      End Get
    End Property

#Region " Rendering Properties "
    Public Overrides ReadOnly Property GraphTypeID() As System.Guid
      Get
        Dim id As New Guid("{AC3E5C39-06E7-4c49-8906-2B02418A924C}")
        Return (id)
      End Get
    End Property
    Public Overrides ReadOnly Property Icon_16x16() As System.Drawing.Image
      Get
        Return (My.Resources.Graph_Power_16x16)
      End Get
    End Property
#End Region

#Region " IO "
    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      writer.SetDouble("power", Me.pow)
      writer.SetDouble("Gx", Me.Gx)
      writer.SetDouble("Gy", Me.Gy)

      Return (True)
    End Function
    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      Me.ClearGrips()

      Me.pow = reader.GetDouble("power")
      Me.Gx = reader.GetDouble("Gx")
      Me.Gy = reader.GetDouble("Gy")

      Me.CreateGrips()

      Return (True)
    End Function
#End Region

  End Class

  ''' <summary>
  ''' Parabola with its vertex at (Ox, Oy) that passes through the second grip (Px, Py).
  ''' </summary>
  Public Class EH_ParabolaGraph
    Inherits EH_AbstractGraph

    Public Sub New()
      MyBase.New("Parabola", "Parabolic distribution")
      Me.Ox = 0.5
      Me.Oy = 0.0
      Me.Px = 0.75
      Me.Py = 0.25
    End Sub

    Protected Overrides Function CreateDerivedDuplicate() As EH_AbstractGraph
      Dim para As New EH_ParabolaGraph

      para.Ox = Me.Ox
      para.Oy = Me.Oy
      para.Px = Me.Px
      para.Py = Me.Py

      Return (para)
    End Function

    Protected Ox, Oy, Px, Py As Double

    ''' <summary>
    ''' Normalises t so that Ox maps to 0 and Px to 1, squares the result, then scales by the
    ''' vertical rise. The formula is v = Oy + (Py - Oy) * ((t - Ox) / (Px - Ox)) ^ 2, since the
    ''' added and subtracted Ox cancel. With the defaults, t = 1 gives (0.5 / 0.25) ^ 2 = 4, times
    ''' 0.25, which is 1. Equal x coordinates would divide by zero, so NaN is returned.
    ''' </summary>
    Public Overrides Function ValueAt(ByVal t As Double) As Double
      If Ox = Px Then Return (Double.NaN)

      t = (t - Ox) / ((Px - Ox)) + Ox
      Dim v As Double = (t - Ox) ^ 2
      v *= Py - Oy
      v += Oy

      Return (v)

    End Function

    Protected Overrides Sub CreateGrips()
      Me.ClearGrips()
      Me.AddGrip(New EH_GraphGrip(Me.Ox, Me.Oy))
      Me.AddGrip(New EH_GraphGrip(Me.Px, Me.Py))
    End Sub
    Protected Overrides Sub UpdateEquation()
      Me.Ox = Me.Grips(0).X
      Me.Oy = Me.Grips(0).Y
      Me.Px = Me.Grips(1).X
      Me.Py = Me.Grips(1).Y
    End Sub
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        Return (Not (Me.Ox = Me.Px))
      End Get
    End Property
    ''' <summary>
    ''' Draws a vertical line through the vertex x. When the parabola is degenerate it uses the
    ''' guide pen and returns skip; otherwise it draws a translucent dashed line and returns none.
    ''' </summary>
    Public Overrides Function Draw_PreRenderGraph(ByVal g As System.Drawing.Graphics, ByVal cnt As EH_GraphContainer) As EH_GraphDrawInstruction
      Dim zoom_pen As Pen
      Dim p0 As Integer = Convert.ToInt32(cnt.ToRegionBox_x(Me.Ox))

      If Me.Ox = Me.Px Then
        zoom_pen = EH_GraphContainer.Render_GuidePen
        g.DrawLine(zoom_pen, p0, cnt.Region.Top, p0, cnt.Region.Bottom)
        zoom_pen.Dispose()
        zoom_pen = Nothing

        Return (EH_GraphDrawInstruction.skip)
      Else
        zoom_pen = New Pen(Color.FromArgb(80, Color.Black))
        zoom_pen.DashPattern = New Single() {2, 2}
        g.DrawLine(zoom_pen, p0, cnt.Region.Top, p0, cnt.Region.Bottom)
        zoom_pen.Dispose()
        zoom_pen = Nothing

        Return (EH_GraphDrawInstruction.none)
      End If
    End Function

#Region " Rendering Properties "
    Public Overrides ReadOnly Property GraphTypeID() As System.Guid
      Get
        Dim id As New Guid("{30D3A94F-E362-43f1-9CE1-2E2DABBF7265}")
        Return (id)
      End Get
    End Property
    Public Overrides ReadOnly Property Icon_16x16() As System.Drawing.Image
      Get
        Return (My.Resources.Graph_Parabola_16x16)
      End Get
    End Property
#End Region

#Region " IO "
    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      writer.SetDouble("Ox", Me.Ox)
      writer.SetDouble("Oy", Me.Oy)
      writer.SetDouble("Px", Me.Px)
      writer.SetDouble("Py", Me.Py)

      Return (True)
    End Function
    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      Me.ClearGrips()

      Me.Ox = reader.GetDouble("Ox")
      Me.Oy = reader.GetDouble("Oy")
      Me.Px = reader.GetDouble("Px")
      Me.Py = reader.GetDouble("Py")

      Me.CreateGrips()

      Return (True)
    End Function
#End Region

  End Class

  ''' <summary>
  ''' Square-root curve that starts at the origin grip (Ox, Oy), passes through (Gx, Gy) and is
  ''' mirrored through the origin on the other side.
  ''' </summary>
  Public Class EH_SquareRootGraph
    Inherits EH_AbstractGraph

    ''' <summary>
    ''' Setting Gy to sqrt(0.5) makes the default curve exactly sqrt(t).
    ''' </summary>
    Public Sub New()
      MyBase.New("Square Root", "Square root distribution")
      Me.Ox = 0.0
      Me.Oy = 0.0
      Me.Gx = 0.5
      Me.Gy = Math.Sqrt(0.5)
    End Sub

    Protected Overrides Function CreateDerivedDuplicate() As EH_AbstractGraph
      Dim rec As New EH_SquareRootGraph()
      rec.Ox = Me.Ox
      rec.Oy = Me.Oy
      rec.Gx = Me.Gx
      rec.Gy = Me.Gy
      Return (rec)
    End Function

    ''' <summary>
    ''' Scales sqrt|t - Ox| by k = (Gy - Oy) / sqrt|Gx - Ox| so the curve hits Gy at t = Gx. The
    ''' defaults give k = 1, so t = 0.25 returns 0.5. On the far side of Ox the offset is
    ''' subtracted, giving point symmetry about the origin grip. At t = Ox, Math.Sign is 0, so the
    ''' subtract branch runs with v = 0 and returns Oy. A zero rise returns Oy before the zero-width
    ''' test, so it evaluates even when IsValid is false.
    ''' </summary>
    Public Overrides Function ValueAt(ByVal t As Double) As Double
      Dim x1, x2, y1, y2, b, m, v As Double
      x1 = Me.Ox
      y1 = Me.Oy
      x2 = Me.Gx
      y2 = Me.Gy

      '- Calculate domain
      m = x2 - x1
      b = y2 - y1

      '- If vertical projection
      If b = 0.0 Then Return (y1)

      '- If vertical line (not a function!)
      If m = 0.0 Then Return (Double.NaN)

      '- Shift t
      t -= Me.Ox

      '- Get slope
      m = b / Math.Sqrt(Math.Abs(m))

      '- Get value
      v = m * Math.Sqrt(Math.Abs(t))

      '- Add/subtract
      If Math.Sign(t) = Math.Sign(x2 - x1) Then
        v = y1 + v
      Else
        v = y1 - v
      End If

      '- Done
      Return (v)
    End Function

    Protected Ox, Oy, Gx, Gy As Double
    Protected Overrides Sub CreateGrips()
      Me.ClearGrips()
      Me.AddGrip(New EH_GraphGrip(Me.Ox, Me.Oy))
      Me.AddGrip(New EH_GraphGrip(Me.Gx, Me.Gy))
    End Sub
    Protected Overrides Sub UpdateEquation()
      Me.Ox = Me.Grips(0).X
      Me.Oy = Me.Grips(0).Y
      Me.Gx = Me.Grips(1).X
      Me.Gy = Me.Grips(1).Y
    End Sub
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        Return (Not (Me.Gx = Me.Ox))
      End Get
    End Property
    ''' <summary>
    ''' The dashed crosshair through the origin grip marks the curve's centre of symmetry.
    ''' </summary>
    Public Overrides Function Draw_PreRenderGraph(ByVal g As System.Drawing.Graphics, ByVal cnt As EH_GraphContainer) As EH_GraphDrawInstruction
      Dim p0x As Int32 = Convert.ToInt32(cnt.ToRegionBox_x(Me.Ox))
      Dim p0y As Int32 = Convert.ToInt32(cnt.ToRegionBox_y(Me.Oy))
      Dim DotPen As New Pen(Color.FromArgb(80, Color.Black))
      DotPen.DashPattern = New Single() {2, 2}
      g.DrawLine(DotPen, p0x, cnt.Region.Top, p0x, cnt.Region.Bottom)
      g.DrawLine(DotPen, cnt.Region.Left, CSng(p0y), cnt.Region.Right, CSng(p0y))
      DotPen.Dispose()
      DotPen = Nothing
      Return (EH_GraphDrawInstruction.none)
    End Function

#Region " Rendering Properties "
    Public Overrides ReadOnly Property GraphTypeID() As System.Guid
      Get
        Dim id As New Guid("{E0FD87E8-918F-4f9b-8388-FBED08D07367}")
        Return (id)
      End Get
    End Property
    Public Overrides ReadOnly Property Icon_16x16() As System.Drawing.Image
      Get
        Return (My.Resources.Graph_SquareRoot_16x16)
      End Get
    End Property
#End Region

#Region " IO "
    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      writer.SetDouble("Ox", Me.Ox)
      writer.SetDouble("Oy", Me.Oy)
      writer.SetDouble("Gx", Me.Gx)
      writer.SetDouble("Gy", Me.Gy)

      Return (True)
    End Function
    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      Me.ClearGrips()

      Me.Ox = reader.GetDouble("Ox")
      Me.Oy = reader.GetDouble("Oy")
      Me.Gx = reader.GetDouble("Gx")
      Me.Gy = reader.GetDouble("Gy")

      Me.CreateGrips()
      Return (True)
    End Function
#End Region

  End Class

End Namespace

Namespace Kernel.Graphs
  ''' <summary>
  ''' Sum of two independently gripped sine equations: grips 0 and 1 drive m_eq0, and grips 2 and 3
  ''' drive m_eq1.
  ''' </summary>
  Public Class EH_DoubleSineGraph
    Inherits EH_AbstractGraph
    Public Sub New()
      MyBase.New("Sine Summation", "Cumulative Sine wave distribution")
      Me.m_path0 = Nothing
      Me.m_path1 = Nothing
    End Sub

    Protected Overrides Function CreateDerivedDuplicate() As EH_AbstractGraph
      Dim rec As New EH_DoubleSineGraph()
      rec.m_eq0.amplitude = Me.m_eq0.amplitude
      rec.m_eq0.frequency = Me.m_eq0.frequency
      rec.m_eq0.offset = Me.m_eq0.offset
      rec.m_eq0.shift = Me.m_eq0.shift
      rec.m_eq0.X0 = Me.m_eq0.X0
      rec.m_eq0.Y0 = Me.m_eq0.Y0
      rec.m_eq0.X1 = Me.m_eq0.X1
      rec.m_eq0.Y1 = Me.m_eq0.Y1

      rec.m_eq1.amplitude = Me.m_eq1.amplitude
      rec.m_eq1.frequency = Me.m_eq1.frequency
      rec.m_eq1.offset = Me.m_eq1.offset
      rec.m_eq1.shift = Me.m_eq1.shift
      rec.m_eq1.X0 = Me.m_eq1.X0
      rec.m_eq1.Y0 = Me.m_eq1.Y0
      rec.m_eq1.X1 = Me.m_eq1.X1
      rec.m_eq1.Y1 = Me.m_eq1.Y1

      Return (rec)
    End Function

    Public Overrides Function ValueAt(ByVal t As Double) As Double
      Return (Me.m_eq0.ValueAt(t) + Me.m_eq1.ValueAt(t))
    End Function

    ''' <summary>
    ''' Both equations stay Nothing until CreateGrips or Read creates them.
    ''' </summary>
    Protected m_eq0, m_eq1 As EH_SineEquation
    ''' <summary>
    ''' Creates each missing equation with its default grip box and derives its coefficients. It
    ''' then exposes the four box corners as grips, in the order UpdateEquation and
    ''' Draw_PreRenderGrip expect.
    ''' </summary>
    Protected Overrides Sub CreateGrips()
      Me.ClearGrips()
      If Me.m_eq0 Is Nothing Then
        Me.m_eq0 = New EH_SineEquation()
        Me.m_eq0.X0 = 0.2
        Me.m_eq0.Y0 = 0.2
        Me.m_eq0.X1 = 0.3
        Me.m_eq0.Y1 = 0.3
        Me.m_eq0.SetEquationFromGrips()
      End If
      If Me.m_eq1 Is Nothing Then
        Me.m_eq1 = New EH_SineEquation()
        Me.m_eq1.X0 = 0.6
        Me.m_eq1.Y0 = 0.3
        Me.m_eq1.X1 = 0.9
        Me.m_eq1.Y1 = 0.5
        Me.m_eq1.SetEquationFromGrips()
      End If

      Me.AddGrip(New EH_GraphGrip(Me.m_eq0.X0, Me.m_eq0.Y0))
      Me.AddGrip(New EH_GraphGrip(Me.m_eq0.X1, Me.m_eq0.Y1))
      Me.AddGrip(New EH_GraphGrip(Me.m_eq1.X0, Me.m_eq1.Y0))
      Me.AddGrip(New EH_GraphGrip(Me.m_eq1.X1, Me.m_eq1.Y1))
    End Sub
    Protected Overrides Sub UpdateEquation()
      Me.m_eq0.X0 = Me.Grips(0).X
      Me.m_eq0.Y0 = Me.Grips(0).Y
      Me.m_eq0.X1 = Me.Grips(1).X
      Me.m_eq0.Y1 = Me.Grips(1).Y
      Me.m_eq0.SetEquationFromGrips()
      Me.m_eq1.X0 = Me.Grips(2).X
      Me.m_eq1.Y0 = Me.Grips(2).Y
      Me.m_eq1.X1 = Me.Grips(3).X
      Me.m_eq1.Y1 = Me.Grips(3).Y
      Me.m_eq1.SetEquationFromGrips()
    End Sub
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        If Double.IsNaN(Me.m_eq0.frequency) Then Return (False)
        If Double.IsNaN(Me.m_eq1.frequency) Then Return (False)
        Return (True)
      End Get
    End Property
    Public Overrides Sub ClearCaches()
      Me.m_path0 = Nothing
      Me.m_path1 = Nothing
    End Sub
    Protected m_path0, m_path1 As System.Drawing.PointF()
    ''' <summary>
    ''' Derives the sampling value for EhGraphToPointArray as 0.05 * width / frequency for each
    ''' equation, keeping the smaller and never going below 1. Example: width 200 with frequencies 2
    ''' and 0.5 gives 5 and 20, so 5. A NaN frequency counts as 0.5, so the other wave still
    ''' decides.
    ''' </summary>
    Protected Function GraphAccuracy(ByVal reg As RectangleF) As Double
      Dim f0 As Double = Me.m_eq0.frequency
      Dim f1 As Double = Me.m_eq1.frequency
      If Double.IsNaN(f0) Then f0 = 0.5
      If Double.IsNaN(f1) Then f1 = 0.5

      Dim acc0 As Double = 0.05 * (reg.Width / f0)
      Dim acc1 As Double = 0.05 * (reg.Width / f1)
      Dim accuracy = Math.Min(acc0, acc1)
      accuracy = Math.Max(accuracy, 1.0)

      Return (accuracy)
    End Function
    Public Overrides Function GDI_GraphPath(ByVal reg As RectangleF) As System.Drawing.PointF()

      Return (Me.EhGraphToPointArray(reg, Me.GraphAccuracy(reg)))

    End Function
    ''' <summary>
    ''' Normalises two corners into a rectangle of non-negative size. Convert.ToInt32 rounds halves
    ''' to even, so 2.5 becomes 2.
    ''' </summary>
    Protected Function RecFromPoints(ByVal a As PointF, ByVal b As PointF) As Rectangle
      Dim x0 As Int32 = Convert.ToInt32(Math.Min(a.X, b.X))
      Dim y0 As Int32 = Convert.ToInt32(Math.Min(a.Y, b.Y))
      Dim w As Int32 = Convert.ToInt32(Math.Abs(b.X - a.X))
      Dim h As Int32 = Convert.ToInt32(Math.Abs(b.Y - a.Y))
      Dim rec As New Rectangle(x0, y0, w, h)
      Return (rec)
    End Function
    ''' <summary>
    ''' Draws a guide rectangle around each equation's grip pair, once per pair, when the pair's
    ''' first grip (index 0 or 2) is rendered; other indices draw nothing.
    ''' </summary>
    Public Overrides Function Draw_PreRenderGrip(ByVal g As System.Drawing.Graphics, ByVal cnt As EH_GraphContainer, ByVal index As Int32) As EH_GraphDrawInstruction
      If index = 0 Then
        Dim a, b As PointF
        a = Me.Grips(0).Point
        b = Me.Grips(1).Point
        Dim rec As Rectangle = Me.RecFromPoints(cnt.ToRegionBox(a), cnt.ToRegionBox(b))
        Dim pen As Pen = EH_GraphContainer.Render_GuidePen()
        g.DrawRectangle(pen, rec)
        pen.Dispose()
        pen = Nothing
      End If
      If index = 2 Then
        Dim c, d As PointF
        c = Me.Grips(2).Point
        d = Me.Grips(3).Point
        Dim recF As Rectangle = Me.RecFromPoints(cnt.ToRegionBox(c), cnt.ToRegionBox(d))
        Dim penF As Pen = EH_GraphContainer.Render_GuidePen()
        g.DrawRectangle(penF, recF)
        penF.Dispose()
        penF = Nothing
      End If
    End Function

#Region " Rendering Properties "
    Public Overrides ReadOnly Property GraphTypeID() As System.Guid
      Get
        Dim id As New Guid("{9F521F71-1B63-41a1-BE58-993B4EECC773}")
        Return (id)
      End Get
    End Property
    Public Overrides ReadOnly Property Icon_16x16() As System.Drawing.Image
      Get
        Return (My.Resources.Graph_DoubleSine_16x16)
      End Get
    End Property
#End Region

#Region " IO "
    ''' <summary>
    ''' Both equations go into chunks named Equation, told apart by index 0 and 1.
    ''' </summary>
    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      Me.m_eq0.Write(writer.CreateChunk("Equation", 0))
      Me.m_eq1.Write(writer.CreateChunk("Equation", 1))

      Return (True)
    End Function
    ''' <summary>
    ''' Starts from fresh equations, so a missing chunk leaves that equation in its constructor
    ''' state. CreateGrips then keeps both equations because they are no longer Nothing. The
    ''' function returns True in every case.
    ''' </summary>
    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      Me.m_eq0 = New EH_SineEquation
      Me.m_eq1 = New EH_SineEquation

      Dim b0, b1 As GH_IO.Serialization.GH_IReader
      b0 = reader.FindChunk("Equation", 0)
      b1 = reader.FindChunk("Equation", 1)

      If (Not (b0 Is Nothing)) Then Me.m_eq0.Read(b0)
      If (Not (b1 Is Nothing)) Then Me.m_eq1.Read(b1)

      Me.CreateGrips()

      Return (True)
    End Function
#End Region

  End Class

End Namespace
