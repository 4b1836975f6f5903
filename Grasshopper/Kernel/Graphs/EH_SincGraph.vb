' Evaluates a shifted and scaled sinc curve, amplitude * sin(pi*f*(t - x_shift)) / (pi*f*(t -
' x_shift)) + y_shift, whose coefficients come from two draggable grips. CreateGrips places the
' grips at the stored coordinates and calls UpdateEquation, which reads the grip positions back
' and derives amplitude, shifts and frequency; ValueAt and GDI_GraphPath then use those. Only the
' four grip coordinates are persisted, and Read rebuilds the grips so the coefficients are derived
' again. Two grips at the same X set frequency to NaN, which makes the graph invalid and ValueAt
' flat.
Imports GH_IO.Serialization

Namespace Kernel.Graphs
  Public Class EH_SincGraph
    Inherits EH_AbstractGraph

    Private x_shift As Double = 0.0
    Private y_shift As Double = 0.0
    Private amplitude As Double = 1.0
    Private frequency As Double = 1.0
    ''' <summary>
    ''' Grip coordinates. With these defaults UpdateEquation gives amplitude 0.8-0.3 = 0.5, x_shift
    ''' 0.5, y_shift 0.3 and frequency 1/(0.6-0.5) = 10, replacing the field defaults above.
    ''' </summary>
    Private X0 As Double = 0.5
    Private Y0 As Double = 0.8
    Private X1 As Double = 0.6
    Private Y1 As Double = 0.3

    Public Sub New()
      MyBase.New("Sinc", "Sinus Cardinalis distribution")
    End Sub
    ''' <summary>
    ''' Both the derived coefficients and the grip coordinates are copied, so the duplicate
    ''' evaluates identically before its own grips exist.
    ''' </summary>
    Protected Overrides Function CreateDerivedDuplicate() As EH_AbstractGraph
      Dim rc As New EH_SincGraph()
      rc.amplitude = Me.amplitude
      rc.frequency = Me.frequency
      rc.x_shift = Me.x_shift
      rc.y_shift = Me.y_shift

      rc.X0 = Me.X0
      rc.Y0 = Me.Y0
      rc.X1 = Me.X1
      rc.Y1 = Me.Y1
      Return rc
    End Function

    'calculate
    Public Overrides Function ValueAt(ByVal t As Double) As Double
      ' A NaN frequency comes from two grips sharing one X; the curve then degenerates to the
      ' constant y_shift.
      If (Double.IsNaN(frequency)) Then Return Me.y_shift

      ' After this mapping the first grip is the peak (t = X0 gives amplitude + Y1 = Y0) and the
      ' second grip is the first zero crossing (t = X1 gives sin(pi) = 0, so the value is Y1).
      t -= x_shift
      t *= frequency
      t *= Math.PI

      Dim val As Double = 0
      ' At t = 0 the limit of sin(t)/t is 1, so the amplitude is used directly instead of dividing
      ' 0 by 0.
      If (t = 0) Then
        val = amplitude
      Else
        val = amplitude * (Math.Sin(t) / t)
      End If
      val += y_shift

      Return val
    End Function


    Protected Overrides Sub CreateGrips()
      Me.ClearGrips()
      Me.AddGrip(New EH_GraphGrip(Me.X0, Me.Y0))
      Me.AddGrip(New EH_GraphGrip(Me.X1, Me.Y1))
      Me.UpdateEquation()
    End Sub
    ''' <summary>
    ''' Requires exactly two grips in the order CreateGrips adds them; the first is the peak, the
    ''' second the zero crossing.
    ''' </summary>
    Protected Overrides Sub UpdateEquation()
      X0 = Me.Grips(0).X
      Y0 = Me.Grips(0).Y
      X1 = Me.Grips(1).X
      Y1 = Me.Grips(1).Y

      Dim dx As Double = X1 - X0
      Dim dy As Double = Y0 - Y1

      amplitude = dy
      x_shift = X0
      y_shift = Y1
      If (dx = 0) Then
        frequency = Double.NaN
      Else
        frequency = 1 / dx
      End If

    End Sub
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        Return Not (Double.IsNaN(frequency))
      End Get
    End Property
    Public Overrides Function GDI_GraphPath(ByVal reg As System.Drawing.RectangleF) As System.Drawing.PointF()
      If (Double.IsNaN(frequency)) Then Return Nothing

      ' Passes 5% of the region width divided by frequency, never below 1; width 400 with
      ' frequency 2 gives 10, width 200 with frequency 10 gives 1.
      Dim t As Double = 0.05 * (reg.Width / frequency)
      t = Math.Max(t, 1)
      Return EhGraphToPointArray(reg, t)
    End Function
    Public Overrides ReadOnly Property GraphTypeID() As System.Guid
      Get
        Return New Guid("{DAA9ECB9-8839-4be7-B0CC-00324C695249}")
      End Get
    End Property
    Public Overrides ReadOnly Property Icon_16x16() As System.Drawing.Image
      Get
        Return My.Resources.Graph_Sinc_16x16
      End Get
    End Property

    ''' <summary>
    ''' Only the grip coordinates are stored; the coefficients are rebuilt from them on Read.
    ''' </summary>
    Public Overrides Function Write(ByVal writer As GH_IWriter) As Boolean


      Dim master As GH_IWriter = writer.CreateChunk("Equation")
      master.SetDouble("X0", Me.X0)
      master.SetDouble("Y0", Me.Y0)
      master.SetDouble("X1", Me.X1)
      master.SetDouble("Y1", Me.Y1)

      Return True
    End Function
    Public Overrides Function Read(ByVal reader As GH_IReader) As Boolean

      'Access private chunk.
      Dim master As GH_IReader = reader.FindChunk("Equation")

      'Read from chunk.
      If (Not master Is Nothing) Then
        X0 = master.GetDouble("X0")
        Y0 = master.GetDouble("Y0")
        X1 = master.GetDouble("X1")
        Y1 = master.GetDouble("Y1")
      Else
        ' Without the chunk the grips and coefficients keep their current values and False is
        ' returned.
        reader.AddMessage("Equation chunk is missing from Sinc graph.", GH_IO.Serialization.GH_Message_Type.[error])
        Return False
      End If

      ' Rebuilding the grips also runs UpdateEquation, so the loaded coordinates take effect in
      ' ValueAt.
      CreateGrips()
      Return True
    End Function
  End Class
End Namespace
