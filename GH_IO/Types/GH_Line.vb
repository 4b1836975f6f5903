Namespace GH_IO.Types

  ''' <summary>
  ''' A segment from point A to point B; the constructor takes A's three coordinates, then B's.
  ''' </summary>
  Public Structure GH_Line
    Public A As GH_Point3D
    Public B As GH_Point3D

    Public Sub New(ByVal ax As Double, ByVal ay As Double, ByVal az As Double, _
                   ByVal bx As Double, ByVal by As Double, ByVal bz As Double)
      A = New GH_Point3D(ax, ay, az)
      B = New GH_Point3D(bx, by, bz)
    End Sub
  End Structure

End Namespace
