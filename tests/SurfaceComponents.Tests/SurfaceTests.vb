Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

Public Class SurfaceTests

  <Fact>
  Public Sub PlaneSurfaceDomainAndCorners()
    Dim c = Solve("Component_PlaneSurface", New OnPlane(P(0, 0, 1), New On3dVector(0, 0, 1)), New OnInterval(0, 2), New OnInterval(-1, 3))
    Dim s As OnSurface = Out(c, 0)(0).Surface
    ' The domain starts at 0 in u and ends at 1 in v rather than taking the extents 0..2 and
    ' -1..3, which show up only in the corners at z 1.
    Assert.Equal(0.0, s.Domain(0).Min())
    Assert.Equal(1.0, s.Domain(1).Max())
    AssertCorners(s, 0, -1, 1, 2, -1, 1, 0, 3, 1, 2, 3, 1)
    ' Zero size: no surface.
    Assert.Equal(0, Out(Solve("Component_PlaneSurface", New OnPlane(OnPlane.World_xy), New OnInterval(0, 0), New OnInterval(0, 3)), 0).Count)
  End Sub

  <Fact>
  Public Sub EvaluateSurfaceAndDomain()
    ' Rect's domain is 0..1, so uv (0.5, 0.25) lands at x = 0.5·2 = 1, y = 0.25·3 = 0.75; outputs
    ' 0, 1 and 2 are point, normal and frame.
    Dim c = Solve("Component_EvaluateSurface", Rect(), P(0.5, 0.25, 0))
    AssertPoint(1, 0.75, 0, Out(c, 0)(0).Point)
    Dim n As On3dVector = Out(c, 1)(0)
    AssertPoint(0, 0, 1, New On3dPoint(n.x, n.y, n.z))
    AssertPoint(1, 0.75, 0, CType(Out(c, 2)(0), OnPlane).origin)
    ' A sphere's u is the angle around its axis, v the latitude; at a pole off the origin the normal and the frame's z are the axis.
    Dim sphere = Out(Solve("Component_Sphere", New OnPlane(P(10, 20, 30), New On3dVector(0, 0, 1)), 2.0), 0)(0)
    ' An array gives the input two values, evaluated in order: a point on the equator, then the
    ' south pole at v = -π/2.
    c = Solve("Component_EvaluateSurface", sphere, {P(Math.PI / 3, 0, 0), P(1, -Math.PI / 2, 0)})
    ' On the radius-2 sphere about (10,20,30), x = 10 + 2·cos(π/3) = 11 and y = 20 + 2·sin(π/3) =
    ' 20 + √3.
    AssertPoint(11, 20 + Math.Sqrt(3), 30, Out(c, 0)(0).Point)
    n = Out(c, 1)(1)
    Assert.Equal(-1.0, n.z, 12)
    AssertPoint(0, 0, -1, New On3dPoint(CType(Out(c, 2)(1), OnPlane).zaxis))
    ' Just below the north pole the normal is the axis, not its reverse.
    n = Out(Solve("Component_EvaluateSurface", sphere, P(0, Math.PI / 2 - 0.000000001, 0)), 1)(0)
    Assert.Equal(1.0, n.z, 9)
    ' So too on the NURBS form that Scale NU makes of it, where the u derivative at the pole is only rounding.
    c = Solve("Component_EvaluateSurface", Out(Solve("Component_ScaleNU", sphere, New OnPlane(P(10, 20, 30), New On3dVector(0, 0, 1)), 2.0, 1.0, 1.0), 0)(0), P(2, Math.PI / 2, 0))
    ' v = π/2 puts the evaluation on the north pole of the scaled surface.
    n = Out(c, 1)(0)
    Assert.Equal(1.0, n.z, 12)
    AssertPoint(0, 0, 1, New On3dPoint(CType(Out(c, 2)(0), OnPlane).zaxis))
    ' Output 0 holds Rect's domain as an EH_Interval2D, whose u and v ends are both 1.
    Dim d As EH_Interval2D = Out(Solve("Component_SurfaceDomain_OBSOLETE", Rect()), 0)(0)
    Assert.Equal(1.0, d.U1)
    Assert.Equal(1.0, d.V1)
  End Sub

  <Fact>
  Public Sub SurfaceAndBRepClosestPoint()
    ' Straight above Rect at height 5: the foot is (0.5, 1, 0), its uv (0.5/2, 1/3) comes back as
    ' a point, and the distance is 5.
    Dim c = Solve("Component_SurfaceClosestPoint", P(0.5, 1, 5), Rect())
    AssertPoint(0.5, 1, 0, Out(c, 0)(0).Point)
    AssertPoint(0.25, 1 / 3, 0, Out(c, 1)(0).Point)
    Assert.Equal(5.0, Out(c, 2)(0).Value, 9)
    Dim box As New EH_Box(New OnBoundingBox(P(0, 0, 0), P(2, 4, 6)))
    ' (1,9,3) lies 5 beyond the box's y = 4 face, so its foot is (1,4,3).
    c = Solve("Component_BRepClosestPoint", P(1, 9, 3), box.BRep)
    AssertPoint(1, 4, 3, Out(c, 0)(0).Point)
    Assert.Equal(5.0, Out(c, 1)(0).Value, 9)
    ' A sphere and a cylinder (radius 2) from their components: points just before the seam and over the pole. Far off,
    ' where the distance is rounded, the search still goes on to the exact point.
    For Each o As On3dPoint In {P(0, 0, 0), P(100000.0, 0, 0)}
      Dim sphere As OnSurface = Out(Solve("Component_Sphere", New OnPlane(o, New On3dVector(0, 0, 1)), 2.0), 0)(0).Surface
      For Each q As On3dPoint In {P(3 * Math.Cos(-0.09), 3 * Math.Sin(-0.09), 0.3), P(-0.05, -0.01, 3)}
        ' The nearest sphere point is q pulled in to radius 2 along its direction from the centre,
        ' 2·q/r, at distance r − 2; with o at x = 100000 only x is shifted.
        Dim r As Double = q.DistanceTo(P(0, 0, 0))
        c = Solve("Component_SurfaceClosestPoint", P(o.x + q.x, q.y, q.z), sphere)
        AssertPoint(o.x + 2 * q.x / r, 2 * q.y / r, 2 * q.z / r, Out(c, 0)(0).Point)
        ' y and z, untouched by the shift, are held to 9 decimals, tighter than AssertPoint's
        ' 1e-6.
        Assert.Equal(2 * q.y / r, Out(c, 0)(0).Point.y, 9)
        Assert.Equal(2 * q.z / r, Out(c, 0)(0).Point.z, 9)
        Assert.Equal(r - 2, Out(c, 2)(0).Value, 9)
      Next
    Next
    Dim cylinder As OnSurface = Out(Solve("Component_Cylinder", New OnPlane(OnPlane.World_xy), 2.0, 5.0), 0)(0).Surface
    ' A point at radius 3, 0.08 rad short of the seam, projects to radius 2 at the same angle and
    ' height, 1 away.
    c = Solve("Component_SurfaceClosestPoint", P(3 * Math.Cos(-0.08), 3 * Math.Sin(-0.08), 1), cylinder)
    AssertPoint(2 * Math.Cos(-0.08), 2 * Math.Sin(-0.08), 1, Out(c, 0)(0).Point)
    Assert.Equal(1.0, Out(c, 2)(0).Value, 9)
    ' From far off a tilted cone, the nearest point is on its rim (v at its bound), not the nearest sample.
    Dim cone = Out(Solve("Component_Cone", New OnPlane(P(10, 20, 30), New On3dVector(1, 1, 0), New On3dVector(-1, 1, 1)), 2.0, 4.0), 0)(0)
    c = Solve("Component_SurfaceClosestPoint", P(-90, 20, 30), cone)
    AssertPoint(8.1742581416, 19.6348516283, 30.7302967433, Out(c, 0)(0).Point)
    Assert.Equal(98.1776534061, Out(c, 2)(0).Value, 9)
  End Sub

  ' Points of the surface sampled over its domain.
  Private Function Samples(ByVal s As OnSurface) As List(Of On3dPoint)
    ' Twenty-five points at 0, 1/4, 1/2, 3/4 and 1 of each domain, so both ends of each direction
    ' are included, v varying fastest.
    Dim r As New List(Of On3dPoint)
    For i As Integer = 0 To 4
      For j As Integer = 0 To 4
        r.Add(s.PointAt(s.Domain(0).ParameterAt(i / 4), s.Domain(1).ParameterAt(j / 4)))
      Next
    Next
    Return r
  End Function

  <Fact>
  Public Sub SphereCylinderAndCone()
    ' Centre (1,0,0), radius 2: every sample lies 2 from the centre.
    Dim s As OnSurface = Out(Solve("Component_Sphere", New OnPlane(P(1, 0, 0), New On3dVector(0, 0, 1)), 2.0), 0)(0).Surface
    For Each q As On3dPoint In Samples(s)
      Assert.Equal(2.0, q.DistanceTo(P(1, 0, 0)), 9)
    Next
    ' Radius 0.5 and height 3: each sample is 0.5 from the z axis, and since samples include the
    ' domain ends, z reaches exactly 0 and 3.
    s = Out(Solve("Component_Cylinder", New OnPlane(OnPlane.World_xy), 0.5, 3.0), 0)(0).Surface
    Dim zs As New List(Of Double)
    For Each q As On3dPoint In Samples(s)
      Assert.Equal(0.5, Math.Sqrt(q.x * q.x + q.y * q.y), 9)
      zs.Add(q.z)
    Next
    Assert.Equal(0.0, zs.Min(), 9)
    Assert.Equal(3.0, zs.Max(), 9)
    Dim c = Solve("Component_Cone", New OnPlane(OnPlane.World_xy), 0.5, 2.0)
    ' Output 1 is the apex, 2 above the base origin.
    AssertPoint(0, 0, 2, Out(c, 1)(0).Point)
    For Each q As On3dPoint In Samples(Out(c, 0)(0).Surface)
      ' The radius shrinks linearly from 0.5 at z 0 to 0 at the apex; at z 1 it is 0.5·(2 − 1)/2 =
      ' 0.25.
      Assert.Equal(0.5 * (2 - q.z) / 2, Math.Sqrt(q.x * q.x + q.y * q.y), 9)
    Next
    ' A base plane wired from another component is left where it was.
    Dim up = Emit("Component_BoxComponents")
    ' The box goes to the upstream component's first input; Solve wires that component's first
    ' output, a plane, to the cone's base input.
    CObj(up.InputParams(0)).AddPersistentData(New EH_Box(New OnBoundingBox(P(0, 0, 0), P(2, 4, 6))))
    c = Solve("Component_Cone", up, 0.5, 2.0)
    ' That plane's origin is the box centre (1,2,3), so the apex sits 2 higher at (1,2,5); the
    ' upstream output must still read (1,2,3) afterwards.
    AssertPoint(1, 2, 5, Out(c, 1)(0).Point)
    AssertPoint(1, 2, 3, CType(Out(up, 0)(0), OnPlane).origin)
  End Sub

  <Fact>
  Public Sub SumSurfaceAndCorners()
    ' The second line adds only its run from its own start, (0,2,0), to the first line's points,
    ' so its position at (5,5,5) does not show in the corners.
    Dim c = Solve("Component_SumSurface", Line(P(0, 0, 0), P(1, 0, 0)), Line(P(5, 5, 5), P(5, 7, 5)))
    AssertCorners(Out(c, 0)(0).Surface, 0, 0, 0, 1, 0, 0, 0, 2, 0, 1, 2, 0)
    ' The points go round the quad: the third becomes the (u1,v1) corner and the fourth the
    ' (u0,v1) corner.
    c = Solve("Component_Corners", P(0, 0, 0), P(2, 0, 0), P(2, 1, 1), P(0, 1, 0))
    AssertCorners(Out(c, 0)(0).Surface, 0, 0, 0, 2, 0, 0, 0, 1, 0, 2, 1, 1)
    ' With the fourth input empty the surface is a triangle whose (u0,v1) corner collapses onto
    ' the first point.
    c = Solve("Component_Corners", P(0, 0, 0), P(2, 0, 0), P(2, 1, 0))
    AssertCorners(Out(c, 0)(0).Surface, 0, 0, 0, 2, 0, 0, 0, 0, 0, 2, 1, 0)
  End Sub

  <Fact>
  Public Sub SubSurfaceFlipAndOffset()
    ' u 0.5..1 and v 0..0.5 of Rect's unit domain map to x 1..2 and y 0..1.5.
    Dim c = Solve("Component_SubSurface", Rect(), New EH_Interval2D(New OnInterval(0.5, 1), New OnInterval(0, 0.5)))
    AssertCorners(Out(c, 0)(0).Surface, 1, 0, 0, 2, 0, 0, 1, 1.5, 0, 2, 1.5, 0)
    ' A zero-length u interval is reported as a warning.
    c = Solve("Component_SubSurface", Rect(), New EH_Interval2D(New OnInterval(0.5, 0.5), New OnInterval(0, 0.5)))
    Assert.Contains("zero-length", Warnings(c))
    ' An extruded circle far off, cut at u 0..pi: u stays the circle's angle.
    Dim ext = Emit("Component_Extrude")
    ' A radius-2 circle in a plane parallel to world XY, centred at x = 100000, extruded 3 along
    ' z; the unsolved Extrude component is wired in by Solve.
    CObj(ext.InputParams(0)).AddPersistentData(New EH_Curve(New OnArcCurve(New OnCircle(New OnPlane(P(100000.0, 0, 0), New On3dVector(1, 0, 0), New On3dVector(0, 1, 0)), 2))))
    CObj(ext.InputParams(1)).AddPersistentData(New On3dVector(0, 0, 3))
    Dim half As OnSurface = Out(Solve("Component_SubSurface", ext, New EH_Interval2D(New OnInterval(0, Math.PI), New OnInterval(0, 3))), 0)(0).Surface
    ' Angle 0 gives x = 100002 and angle π gives 99998; v 0..3 covers the whole height of 3.
    AssertCorners(half, 100002, 0, 0, 99998, 0, 0, 100002, 0, 3, 99998, 0, 3)
    ' u = 1 is the point at angle 1 rad on the circle.
    AssertPoint(100000 + 2 * Math.Cos(1), 2 * Math.Sin(1), 0, half.PointAt(1, 0))
    c = Solve("Component_FlipSurface", Rect())
    ' Output 1 reports whether the surface was flipped; the flipped Rect's normal points down.
    Assert.True(Out(c, 1)(0).Value)
    Dim flipped = Out(c, 0)(0)
    Assert.Equal(-1.0, flipped.NormalAt(0.5, 0.5).z, 9)
    ' A guide facing the same way leaves the surface as it is; a flipped guide, or a plain one for the flipped surface, turns it.
    c = Solve("Component_FlipSurface", Rect(), Rect())
    Assert.False(Out(c, 1)(0).Value)
    Assert.True(Out(Solve("Component_FlipSurface", Rect(), flipped), 1)(0).Value)
    Assert.True(Out(Solve("Component_FlipSurface", flipped, Rect()), 1)(0).Value)
    ' With the third input False, the offset by 2 lifts every corner of Rect to z 2 along its
    ' upward normal.
    c = Solve("Component_OffsetSurface", Rect(), 2.0, False)
    AssertCorners(Out(c, 0)(0).Surface, 0, 0, 2, 2, 0, 2, 0, 3, 2, 2, 3, 2)
  End Sub

  <Fact>
  Public Sub PointGridSurface()
    Dim pts() As Object = {New EH_Point(0, 0, 0), New EH_Point(0, 1, 0), New EH_Point(2, 0, 0), New EH_Point(2, 1, 1)}
    Dim c = Solve("Component_PointGridSurface", pts, 2, False)
    ' Four points in rows of 2 fill v first: the second point is the (u0,v1) corner and the third
    ' the (u1,v0) corner.
    AssertCorners(Out(c, 0)(0).Surface, 0, 0, 0, 2, 0, 0, 0, 1, 0, 2, 1, 1)
    ' Four points cannot form rows of 3, and a count of 1 is refused.
    Assert.Contains("not valid for this amount", Errors(Solve("Component_PointGridSurface", pts, 3, False)))
    Assert.Contains("larger than 1", Errors(Solve("Component_PointGridSurface", pts, 1, False)))
  End Sub

  <Fact>
  Public Sub ExtrusionsOfALine()
    ' The profile on world XY is carried to the axis frame at (5,0,0), then extruded along the axis.
    Dim c = Solve("Component_ExtrudeLinear", Line(P(0, 0, 0), P(1, 0, 0)), New OnPlane(OnPlane.World_xy), New OnLine(P(5, 0, 0), P(5, 0, 2)))
    ' The brep's first face carries the sweep: x 5..6 from the moved profile, z 0..2 from the axis
    ' length.
    AssertCorners(Out(c, 0)(0).BRep.m_F(0), 5, 0, 0, 6, 0, 0, 5, 0, 2, 6, 0, 2)
    c = Solve("Component_Extrude", Line(P(0, 0, 0), P(1, 0, 0)), New On3dVector(0, 2, 0))
    ' Extruding along (0,2,0) sweeps the line over y 0..2.
    AssertCorners(Out(c, 0)(0).BRep.m_F(0), 0, 0, 0, 1, 0, 0, 0, 2, 0, 1, 2, 0)
    c = Solve("Component_ExtrudeToPoint", Line(P(0, 0, 0), P(2, 0, 0)), P(1, 1, 0))
    ' Both v1 corners are the target point (1,1,0): the far edge collapses there.
    AssertCorners(Out(c, 0)(0).BRep.m_F(0), 0, 0, 0, 2, 0, 0, 1, 1, 0, 1, 1, 0)
  End Sub

  <Fact>
  Public Sub BRepExplode()
    Dim box As New EH_Box(New OnBoundingBox(P(0, 0, 0), P(2, 4, 6)))
    Dim c = Solve("Component_BRepExplode", box.BRep)
    ' A box brep explodes into 6 faces, 12 edges and 8 vertices.
    Assert.Equal(6, Out(c, 0).Count)
    Assert.Equal(12, Out(c, 1).Count)
    Assert.Equal(8, Out(c, 2).Count)
  End Sub

  <Fact>
  Public Sub UntrimRetrimAndCopyTrimOfUntrimmedSurfaces()
    Dim moved As OnPlaneSurface = Rect()
    Dim up As New OnXform
    ' moved is Rect lifted 4 along z.
    up.Translation(0, 0, 4)
    moved.Transform(up)
    AssertCorners(Out(Solve("Component_Untrim", Rect()), 0)(0).Surface, 0, 0, 0, 2, 0, 0, 0, 3, 0, 2, 3, 0)
    ' ReTrim and CopyTrims keep the second surface's geometry, so their corners come out at z 4.
    AssertCorners(Out(Solve("Component_ReTrim", Rect(), moved), 0)(0).Surface, 0, 0, 4, 2, 0, 4, 0, 3, 4, 2, 3, 4)
    AssertCorners(Out(Solve("Component_CopyTrims", Rect(), moved), 0)(0).Surface, 0, 0, 4, 2, 0, 4, 0, 3, 4, 2, 3, 4)
  End Sub

  <Fact>
  Public Sub ObsoleteComponents()
    ' Each obsolete component is checked against a point or corners it must still produce.
    AssertPoint(4, 6, 8, Out(Solve("Component_Box2Points_OBSOLETE", P(1, 2, 3), P(4, 6, 8)), 0)(0).G)
    AssertPoint(2, 3, 0, Out(Solve("Component_BoundingBox_OBSOLETE", New EH_Surface(Rect())), 0)(0).G)
    Dim cone As OnSurface = Out(Solve("Component_Cone_OBSOLETE", New OnPlane(OnPlane.World_xy), 0.5, 2.0), 0)(0).Surface
    ' The old cone's apex is at the upper bound of v, 2 above the base.
    AssertPoint(0, 0, 2, cone.PointAt(0, cone.Domain(1).Max))
    AssertCorners(Out(Solve("Component_CurveExtrusion_OBSOLETE", Line(P(0, 0, 0), P(1, 0, 0)), New On3dVector(0, 0, 2)), 0)(0).Surface, 0, 0, 0, 1, 0, 0, 0, 0, 2, 1, 0, 2)
    AssertCorners(Out(Solve("Component_CurveExtrudeToPoint_OBSOLETE", Line(P(0, 0, 0), P(2, 0, 0)), P(1, 1, 0)), 0)(0).Surface, 0, 0, 0, 2, 0, 0, 1, 1, 0, 1, 1, 0)
  End Sub

End Class
