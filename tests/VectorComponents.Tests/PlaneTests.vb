Imports RMA.OpenNURBS

Public Class PlaneTests
  ''' <summary>
  ''' Origin (1,2,3), x-axis world Y and y-axis world -X, so its z-axis is (0,1,0)×(-1,0,0) =
  ''' (0,0,1), world Z.
  ''' </summary>
  Shared ReadOnly Turned As New OnPlane(Pt(1, 2, 3), Vec(0, 1, 0), Vec(-1, 0, 0))
  ''' <summary>
  ''' The three planes meet in the single point (3,1,2), and each pair meets in a line parallel to
  ''' one world axis.
  ''' </summary>
  Shared ReadOnly A As New OnPlane(Pt(0, 0, 2), Vec(1, 0, 0), Vec(0, 1, 0)) ' z = 2
  Shared ReadOnly B As New OnPlane(Pt(3, 0, 0), Vec(0, 1, 0), Vec(0, 0, 1)) ' x = 3
  Shared ReadOnly C As New OnPlane(Pt(0, 1, 0), Vec(1, 0, 0), Vec(0, 0, 1)) ' y = 1

  ''' <summary>
  ''' Only the origin, x-axis and z-axis are compared; the y-axis is left unchecked.
  ''' </summary>
  Private Shared Sub Axes(ByVal p As Object, ByVal o As On3dPoint, ByVal x As On3dVector, ByVal z As On3dVector)
    Near(p.origin, o.x, o.y, o.z) : Near(p.xaxis, x.x, x.y, x.z) : Near(p.zaxis, z.x, z.y, z.z)
  End Sub

  <Fact>
  Public Sub PlanesFromPointsAndVectors()
    Dim o = Pt(1, 2, 3)
    ' The first vector (0,2,0) is unitised to the x-axis (0,1,0), and (-1,1,0) only sets the side,
    ' giving z = (0,1,0)×(-1,1,0) = (0,0,1).
    Axes(Out(Solve("BC3E379E-7206-4e7b-B63A-FF61F4B38A3E", o, Vec(0, 2, 0), Vec(-1, 1, 0)), 0)(0), o, Vec(0, 1, 0), Vec(0, 0, 1))
    Near(Out(Solve("CFB6B17F-CA82-4f5d-B604-D4F69F569DE3", o, Vec(0, 0, 2)), 0)(0).zaxis, 0, 0, 1)
    ' From the origin, (1,5,3) gives direction (0,3,0), so the x-axis is (0,1,0); (0,2,3) gives
    ' (-1,0,0), so z = +Z.
    Axes(Out(Solve("C98A6015-7A2F-423c-BC66-BDC505249B45", o, Pt(1, 5, 3), Pt(0, 2, 3)), 0)(0), o, Vec(0, 1, 0), Vec(0, 0, 1))
    ' Collinear points span no plane: the output is an invalid plane, not world XY.
    Assert.False(DirectCast(Out(Solve("C98A6015-7A2F-423c-BC66-BDC505249B45", Pt(0, 0, 0), Pt(1, 0, 0), Pt(2, 0, 0)), 0)(0), Grasshopper.Kernel.Types.EH_Plane).IsValid)
    ' These three take only an origin: x +X with z +Z, then x +X with z -Y (x × world Z), then x
    ' +Y with z +X.
    Axes(Out(Solve("17B7152B-D30D-4d50-B9EF-C9FE25576FC2", o), 0)(0), o, Vec(1, 0, 0), Vec(0, 0, 1))
    Axes(Out(Solve("8CC3A196-F6A0-49ea-9ED9-0CB343A3AE64", o), 0)(0), o, Vec(1, 0, 0), Vec(0, -1, 0))
    Axes(Out(Solve("FAD344BC-09B1-4855-A2E6-437EF5715FE3", o), 0)(0), o, Vec(0, 1, 0), Vec(1, 0, 0))
    Dim d = Solve("3CD2949B-4EA8-4ffb-A70C-5C380F9F46EA", Turned)
    ' The outputs come in the order origin, x-axis, y-axis, z-axis.
    Near(Out(d, 0)(0), 1, 2, 3) : Near(Out(d, 1)(0), 0, 1, 0) : Near(Out(d, 2)(0), -1, 0, 0) : Near(Out(d, 3)(0), 0, 0, 1)
  End Sub

  <Fact>
  Public Sub PlaneIntersections()
    Dim l = Solve("290CF9C4-0711-4704-851E-4C99E3343AC5", A, B)
    ' A (z=2) and B (x=3) meet along x=3, z=2, reported as a unit-length segment from (3,0,2) to
    ' (3,1,2).
    Near(Out(l, 0)(0).from, 3, 0, 2) : Near(Out(l, 0)(0).to, 3, 1, 2)
    ' The default plane lies at z=0, parallel to A, so this component gives no item at all.
    Assert.Empty(Out(Solve("290CF9C4-0711-4704-851E-4C99E3343AC5", A, New OnPlane()), 0))
    Dim p = Solve("F1EA5A4B-1A4F-4cf4-AD94-1ECFB9302B6E", A, B, C)
    Near(Out(p, 0)(0), 3, 1, 2)
    ' The outputs are the point, then lines AB, AC and BC; AC starts at (0,1,2) on y=1, z=2.
    Near(Out(p, 1)(0).from, 3, 0, 2) : Near(Out(p, 2)(0).from, 0, 1, 2) : Near(Out(p, 3)(0).to, 3, 1, -1)
    ' A and C parallel: no point (A's origin stands in), AC an empty line.
    Dim q = Solve("F1EA5A4B-1A4F-4cf4-AD94-1ECFB9302B6E", A, B, New OnPlane())
    Near(Out(q, 0)(0), 0, 0, 2)
    ' Unlike the two-plane component above, a failed pair here still gives one item.
    Assert.Equal(1, Out(q, 2).Count)
  End Sub

  <Fact>
  Public Sub ClosestPointAndRotations()
    Dim cp = Solve("B075C065-EFDA-4c9f-9CC9-288362B1B4B9", Pt(3, 4, 5), Turned)
    ' (3,4,5) drops onto the plane z=3 at (3,4,3); relative (2,2,0) projects to (2,-2,0) on
    ' x=(0,1,0), y=(-1,0,0); distance 5-3 = 2.
    Near(Out(cp, 0)(0), 3, 4, 3) : Near(Out(cp, 1)(0), 2, -2, 0) : Near(2, Out(cp, 2)(0).Value)
    ' A quarter turn about +Z takes the x-axis from (0,1,0) to (-1,0,0).
    Axes(Out(Solve("F6F14B09-6497-4564-8403-09E4EB5A6B82", Turned, Math.PI / 2), 0)(0), Pt(1, 2, 3), Vec(-1, 0, 0), Vec(0, 0, 1))
    Dim al = Solve("E76040EC-3B91-41e1-8E00-C74C23B89391", Turned, Vec(1, 1, 0))
    ' Going from x-axis (0,1,0) to (1,1,0) is a clockwise eighth turn, hence -π/4 on the next
    ' line.
    Axes(Out(al, 0)(0), Pt(1, 2, 3), Vec(Math.Sqrt(0.5), Math.Sqrt(0.5), 0), Vec(0, 0, 1))
    Near(-Math.PI / 4, Out(al, 1)(0).Value)
    Dim z = Solve("E76040EC-3B91-41e1-8E00-C74C23B89391", Turned, Vec(0, 0, 0))
    ' A zero direction raises one error and leaves the plane unturned with angle 0.
    Assert.Single(z.RuntimeErrors)
    Near(Out(z, 0)(0).xaxis, 0, 1, 0) : Near(0, Out(z, 1)(0).Value)
    ' The second plane (x-axis -X) is turned to follow the first (x-axis +X).
    Dim flipped As New OnPlane(Pt(0, 0, 5), Vec(-1, 0, 0), Vec(0, -1, 0))
    ' The array feeds both planes into input 0, and Nothing leaves input 1 at its stored value.
    Dim ap = Solve("2318AEE8-01FE-4ea8-9524-6966023FC622", New OnPlane() {New OnPlane(), flipped}, Nothing)
    Assert.Equal(2, Out(ap, 0).Count)
    Axes(Out(ap, 0)(1), Pt(0, 0, 5), Vec(1, 0, 0), Vec(0, 0, 1))
  End Sub
End Class
