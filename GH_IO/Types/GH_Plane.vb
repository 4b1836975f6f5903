Namespace GH_IO.Types

  ''' <summary>A plane as origin, x axis and y axis.</summary>
  Public Structure GH_Plane
    Public Origin As GH_Point3D
    Public XAxis As GH_Point3D
    Public YAxis As GH_Point3D

    ''' <summary>
    ''' Takes nine coordinates in groups of three: origin, x axis, y axis, the order GH_ItemCodec
    ''' packs them in. The axes are stored as given, with no normalising or checking.
    ''' </summary>
    Public Sub New(ByVal ox As Double, ByVal oy As Double, ByVal oz As Double, _
                   ByVal xx As Double, ByVal xy As Double, ByVal xz As Double, _
                   ByVal yx As Double, ByVal yy As Double, ByVal yz As Double)
      Origin = New GH_Point3D(ox, oy, oz)
      XAxis = New GH_Point3D(xx, xy, xz)
      YAxis = New GH_Point3D(yx, yy, yz)
    End Sub
  End Structure

End Namespace
