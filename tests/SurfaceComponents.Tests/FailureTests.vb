Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

' Components whose result rests on a CAD-kernel operation that the host stand-in answers with
' failure: each reports its own runtime message, leaves its first output empty and does not throw.
Public Class FailureTests

  ' A lone list input takes a trailing Nothing, so that it is not read as the whole ParamArray.
  Private Sub AssertFails(ByVal typeName As String, ByVal message As String, ByVal ParamArray inputs() As Object)
    Dim c = Solve(typeName, inputs)
    Assert.Contains(message, Errors(c) & "|" & Warnings(c))
    Assert.Equal(0, Out(c, 0).Count)
  End Sub

  <Fact>
  Public Sub KernelFailuresAreReported()
    Dim l1 = Line(P(0, 0, 0), P(2, 0, 0)), l2 = Line(P(0, 5, 0), P(2, 5, 1)), rail = Line(P(0, 0, 0), P(0, 5, 0))
    Dim axis As New OnLine(P(0, 0, 0), P(0, 0, 1))
    Dim circle As New EH_Curve(New OnArcCurve(New OnCircle(New OnPlane(OnPlane.World_xy), 1)))
    Dim box As New EH_Box(New OnBoundingBox(P(0, 0, 0), P(2, 4, 6)))
    AssertFails("Component_LoftSurface", "Loft operation failed", New Object() {l1, l2}, Nothing)
    AssertFails("Component_LoftSurface_OBSOLETE", "Loft operation failed", New Object() {l1, l2}, Nothing)
    AssertFails("Component_Sweep1Surface", "Sweep1 operation failed", rail, New Object() {l1})
    AssertFails("Component_Sweep2Surface", "Sweep2 operation failed", rail, Line(P(2, 0, 0), P(2, 5, 0)), New Object() {l1})
    AssertFails("Component_PipeSurface", "Pipe operation failed", rail, 0.5)
    AssertFails("Component_RevSurface", "Revolution failed", Line(P(1, 0, 0), P(1, 0, 2)), axis)
    AssertFails("Component_RevRailSurface", "Rail revolution failed", Line(P(1, 0, 0), P(1, 0, 2)), circle, axis)
    AssertFails("Component_OffsetSurface", "Surface offset failed", Sphere(2), 1.0)
    AssertFails("Component_PlanarSurfaces", "Planar surface routine failed", New Object() {circle}, Nothing)
    AssertFails("Component_PointGridSurface", "Surface could not be fitted", New Object() {New EH_Point(0, 0, 0), New EH_Point(0, 1, 0), New EH_Point(2, 0, 0), New EH_Point(2, 1, 1)}, 2, True)
    ' Extruding a surface joins the side faces to the caps: the brep join fails.
    AssertFails("Component_Extrude", "Extrusion failed", New EH_Surface(Rect()), New On3dVector(0, 0, 1))
    AssertFails("Component_ExtrudeLinear", "Extrusion failed", New EH_Surface(Rect()), New OnPlane(OnPlane.World_xy), axis)
    AssertFails("Component_ExtrudeToPoint", "Extrusion failed", New EH_Surface(Rect()), P(1, 1, 5))
    AssertFails("Component_CurveBooleanUnion", "No valid curves remained", New Object() {circle, circle}, Nothing)
    Assert.Equal(1, Out(Solve("Component_CurveBooleanUnion", New Object() {circle}, Nothing), 0).Count)
    AssertFails("Component_BRepWireframe", "No wireframe curves", box.BRep)
    For Each name As String In {"Component_BRepLineIntersect", "Component_BRepLineIntersect_OBSOLETE"}
      AssertFails(name, "Intersection failed", box.BRep, axis)
    Next
    For Each name As String In {"Component_SurfaceLineIntersect", "Component_SurfaceLineIntersect_OBSOLETE", "Component_SurfaceCurveIntersect", "Component_SurfaceCurveIntersect_OBSOLETE"}
      AssertFails(name, "Intersection failed", Rect(), New OnLine(P(1, 1, -1), P(1, 1, 1)))
    Next
  End Sub

End Class
