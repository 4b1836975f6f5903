Namespace GH_IO.Types

  ''' <summary>
  ''' An interval from a to b; the constructor does not require a ≤ b.
  ''' </summary>
  Public Structure GH_Interval1D
    Public a As Double
    Public b As Double

    Public Sub New(ByVal a As Double, ByVal b As Double)
      Me.a = a
      Me.b = b
    End Sub
  End Structure

End Namespace
