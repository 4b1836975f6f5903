Namespace GH_IO.Types

  ''' <summary>
  ''' A point in the plane with double coordinates x and y.
  ''' </summary>
  Public Structure GH_Point2D
    Public x As Double
    Public y As Double

    Public Sub New(ByVal x As Double, ByVal y As Double)
      Me.x = x
      Me.y = y
    End Sub
  End Structure

End Namespace
