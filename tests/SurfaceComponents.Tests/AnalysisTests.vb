Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

Public Class AnalysisTests

  <Fact>
  Public Sub AreaAndVolumeProperties()
    Dim c = Solve("Component_BRepAreaProperties", Rect().BrepForm())
    Assert.Equal(6.0, Out(c, 0)(0).Value, 6)
    AssertPoint(1, 1.5, 0, Out(c, 1)(0).Point)
    Dim box As New EH_Box(New OnBoundingBox(P(0, 0, 0), P(2, 4, 6)))
    c = Solve("Component_BRepVolumeProperties", box.BRep)
    Assert.Equal(48.0, Out(c, 0)(0).Value, 6)
    AssertPoint(1, 2, 3, Out(c, 1)(0).Point)
    ' A sphere far off: its centroid is its centre.
    c = Solve("Component_BRepVolumeProperties", Out(Solve("Component_Sphere", New OnPlane(P(1000000.0, 1000000.0, 1000000.0), New On3dVector(0, 0, 1)), 2.0), 0)(0))
    Assert.Equal(32 * Math.PI / 3, Out(c, 0)(0).Value, 6)
    AssertPoint(1000000.0, 1000000.0, 1000000.0, Out(c, 1)(0).Point)
    ' Mirrored in the plane x = 1, the sphere keeps its volume (the kernel flips a mirrored brep, once).
    Dim mirrored = Out(Solve("Component_Mirror", Out(Solve("Component_Sphere", New OnPlane(OnPlane.World_xy), 2.0), 0)(0), New OnPlane(P(1, 0, 0), New On3dVector(1, 0, 0))), 0)(0)
    c = Solve("Component_BRepVolumeProperties", mirrored)
    Assert.Equal(32 * Math.PI / 3, Out(c, 0)(0).Value, 6)
    AssertPoint(2, 0, 0, Out(c, 1)(0).Point)
    Assert.Contains("not solid", Warnings(Solve("Component_BRepVolumeProperties", Rect().BrepForm())))
  End Sub

  <Fact>
  Public Sub CurvatureOfSphereAndCylinder()
    ' Sphere of radius 2: both principal curvatures 1/2 (sign follows the normal).
    Dim c = Solve("Component_SurfaceCurvature", Sphere(2), P(1, 1, 0))
    Assert.Equal(0.25, Out(c, 1)(0).Value, 6)
    Assert.Equal(0.5, Math.Abs(Out(c, 2)(0).Value), 6)
    ' At a pole the curvature can't be evaluated: the component's own message.
    Assert.Contains("could not be determined", Errors(Solve("Component_SurfaceCurvature", Sphere(2), P(1, Math.PI / 2, 0))))
    ' Cylinder of radius 0.5: curvatures 0 (along the axis) and 2.
    Dim cyl As New OnCylinder(New OnCircle(New OnPlane(OnPlane.World_xy), 0.5), 1.0)
    c = Solve("Component_SurfacePrincipalCurvature", cyl.RevSurfaceForm(), P(1, 0.5, 0))
    Dim k() As Double = {Math.Abs(Out(c, 1)(0).Value), Math.Abs(Out(c, 2)(0).Value)}
    Array.Sort(k)
    Assert.Equal(0.0, k(0), 6)
    Assert.Equal(2.0, k(1), 6)
    ' On the sphere both osculating circles have the sphere's center and radius.
    c = Solve("Component_SurfaceOsculatingCircles", Sphere(2), P(1, 1, 0))
    Assert.Equal(2.0, Out(c, 0)(0).Point.DistanceTo(P(0, 0, 0)), 6)
    For Each o As Integer In {1, 2}
      Dim crv As OnCurve = Out(c, o)(0).Curve
      Assert.Equal(2.0, crv.PointAt(crv.Domain().ParameterAt(0.3)).DistanceTo(P(0, 0, 0)), 6)
    Next
  End Sub

End Class
