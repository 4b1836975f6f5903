Namespace GH_IO.Types

  ''' <summary>A point or a vector in three dimensions.</summary>
  Public Structure GH_Point3D
    Public x As Double
    Public y As Double
    Public z As Double

    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
      Me.x = x
      Me.y = y
      Me.z = z
    End Sub
  End Structure

End Namespace
