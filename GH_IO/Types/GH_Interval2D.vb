Namespace GH_IO.Types

  ''' <summary>
  ''' Two intervals, u and v; the constructor takes u0, u1, v0, v1 in the order GH_ItemCodec uses.
  ''' </summary>
  Public Structure GH_Interval2D
    Public u As GH_Interval1D
    Public v As GH_Interval1D

    Public Sub New(ByVal u0 As Double, ByVal u1 As Double, ByVal v0 As Double, ByVal v1 As Double)
      u = New GH_Interval1D(u0, u1)
      v = New GH_Interval1D(v0, v1)
    End Sub
  End Structure

End Namespace
