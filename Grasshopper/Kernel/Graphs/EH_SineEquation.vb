' Models a curve through two grip points as a negated cosine that covers half a period between
' them. Only the grips are serialised. SetEquationFromGrips derives the four coefficients from the
' grips and must run again after any grip changes, as the constructor and Read do.
Imports Microsoft.VisualBasic
Imports System
Imports GH_IO.Serialization
Namespace Kernel.Graphs
  Public Class EH_SineEquation
    Implements GH_IO.GH_ISerializable

    Public amplitude As Double
    Public frequency As Double
    Public offset As Double
    Public shift As Double
    Public X0 As Double = 0.0
    Public Y0 As Double = 0.0
    Public X1 As Double = 1.0
    Public Y1 As Double = 1.0

    Public Sub New()
      SetEquationFromGrips()
    End Sub

    Public Function ValueAt(ByVal t As Double) As Double
      ' When the X grips are equal, frequency is NaN and the curve is flat at the mean of Y0 and
      ' Y1.
      If Double.IsNaN(frequency) Then Return offset
      Return amplitude * (-Math.Cos(frequency * (t - shift))) + offset
    End Function

    ''' <summary>
    ''' With the default grips (0,0) and (1,1) this gives offset 0.5, amplitude 0.5 and frequency π.
    ''' Then t=0 gives 0.5·(−1)+0.5=0 and t=1 gives 0.5·1+0.5=1.
    ''' </summary>
    Public Sub SetEquationFromGrips()
      Dim gX As Double = X1 - X0
      Dim gY As Double = Y1 - Y0

      offset = 0.5 * (Y0 + Y1)
      amplitude = 0.5 * gY
      shift = X0
      If (gX = 0.0) Then
        frequency = Double.NaN
      Else
        frequency = Math.PI / gX
      End If

    End Sub

    Public Function Write(ByVal writer As GH_IWriter) As Boolean Implements GH_IO.GH_ISerializable.Write
      writer.SetDouble("px", 0, Me.X0)
      writer.SetDouble("py", 0, Me.Y0)
      writer.SetDouble("px", 1, Me.X1)
      writer.SetDouble("py", 1, Me.Y1)
      Return True
    End Function
    Public Function Read(ByVal reader As GH_IReader) As Boolean Implements GH_IO.GH_ISerializable.Read
      Me.X0 = reader.GetDouble("px", 0)
      Me.Y0 = reader.GetDouble("py", 0)
      Me.X1 = reader.GetDouble("px", 1)
      Me.Y1 = reader.GetDouble("py", 1)
      SetEquationFromGrips()
      Return True
    End Function
  End Class
End Namespace
