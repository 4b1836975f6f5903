Imports RMA.OpenNURBS

Public Class DivisionTests
  Shared Function Line(ByVal length As Double) As OnLineCurve
    Return New OnLineCurve(Pt(0, 0, 0), Pt(length, 0, 0)) ' domain 0 to length
  End Function
  Private Shared Sub Xs(ByVal c As Object, ByVal ParamArray x() As Double)
    Assert.Equal(x.Length, Out(c, 0).Count)
    For i As Integer = 0 To x.Length - 1
      Near(Out(c, 0)(i), x(i), 0, 0) : Near(Out(c, 1)(i), 1, 0, 0) : Near(x(i), Out(c, 2)(i).Value)
    Next
  End Sub
  Private Shared Sub Frame(ByVal p As Object, ByVal o As On3dPoint, ByVal x As On3dVector, ByVal z As On3dVector)
    Near(p.origin, o.x, o.y, o.z) : Near(p.xaxis, x.x, x.y, x.z) : Near(p.zaxis, z.x, z.y, z.z)
  End Sub

  <Fact>
  Public Sub DivideCurveByCountDistanceAndLength()
    Xs(Solve("2162E72E-72FC-4bf8-9459-D4D82FA8AA14", Line(8), 4), 0, 2, 4, 6, 8)
    Xs(Solve("93B1066F-060E-440d-A638-AAE8CBE7ACB7", Line(8), 4), 0, 2, 4, 6, 8)
    Xs(Solve("1E531C08-9C80-46d6-8850-1B50D1DAE69F", Line(10), 3.0), 0, 3, 6, 9)
    Xs(Solve("FDC466A9-D3B8-4056-852A-09DBA0F74ACA", Line(10), 3.0), 0, 3, 6, 9)
    ' A distance under 0.001, with a time limit: each point 0.0007 past the last, up to the end.
    Dim fine As Grasshopper.Kernel.IEH_Component = Nothing
    Assert.True(Threading.Tasks.Task.Run(Sub() fine = Solve("1E531C08-9C80-46d6-8850-1B50D1DAE69F", Line(1), 0.0007)).Wait(TimeSpan.FromMinutes(4)), "no end")
    Assert.Equal(1429, Out(fine, 0).Count) : Near(0.9996, Out(fine, 2)(1428).Value)
    ' Far from the origin the crossings carry rounding, and the end lies on the last sphere only to it: 11 points.
    Dim long20000 = Solve("1E531C08-9C80-46d6-8850-1B50D1DAE69F", Line(20000), 2000.0)
    Assert.Equal(11, Out(long20000, 0).Count) : Near(20000, Out(long20000, 2)(10).Value)
    ' A circle of radius 10 flat (its points reach the spheres' seams) and upright (their poles): 63 points, 2 asin 0.05 apart.
    For Each pl As OnPlane In {New OnPlane(), New OnPlane(Pt(0, 0, 0), Vec(1, 0, 0), Vec(0, 0, 1))}
      Dim circle = Solve("1E531C08-9C80-46d6-8850-1B50D1DAE69F", New OnArcCurve(New OnCircle(pl, 10)), 1.0)
      Assert.Equal(63, Out(circle, 0).Count) : Near(62 * 2 * Math.Asin(0.05), Out(circle, 2)(62).Value)
    Next
    ' A closed curve's seam is its start only: a circle r 2 by length π, as by count 4.
    Dim quarters = Solve("FDC466A9-D3B8-4056-852A-09DBA0F74ACA", New OnArcCurve(New OnCircle(New OnPlane(), 2)), Math.PI)
    Assert.Equal(4, Out(quarters, 0).Count) : Near(1.5 * Math.PI, Out(quarters, 2)(3).Value)
    For Each id As String In {"1E531C08-9C80-46d6-8850-1B50D1DAE69F", "FDC466A9-D3B8-4056-852A-09DBA0F74ACA"}
      Dim tiny = Solve(id, Line(10), 0.0)
      Assert.Single(tiny.RuntimeWarnings) : Assert.Empty(Out(tiny, 0))
    Next
  End Sub

  <Fact>
  Public Sub DivideCurveAtKinks()
    ' An L of length 4 (params 0..2, kink at 1) in two segments, plus its kink.
    Dim pl As New OnPolyline
    pl.Append(Pt(0, 0, 0)) : pl.Append(Pt(3, 0, 0)) : pl.Append(Pt(3, 1, 0))
    Dim c = Solve("2162E72E-72FC-4bf8-9459-D4D82FA8AA14", New OnPolylineCurve(pl), 2, True)
    Assert.Equal(4, Out(c, 0).Count)
    Near(Out(c, 0)(1), 2, 0, 0) : Near(Out(c, 0)(2), 3, 0, 0) : Near(1, Out(c, 2)(2).Value)
    Near(Out(c, 1)(3), 0, 1, 0)
  End Sub

  <Fact>
  Public Sub PerpendicularFrames()
    Dim c = Solve("983C7600-980C-44da-BC53-C804067F667F", Line(8), 4)
    Assert.Equal(5, Out(c, 0).Count)
    Frame(Out(c, 0)(1), Pt(2, 0, 0), Vec(0, 1, 0), Vec(1, 0, 0)) : Near(2, Out(c, 1)(1).Value)
    Dim u = Solve("983C7600-980C-44da-BC53-C804067F667F", Line(8), 4, False)
    Near(Out(u, 0)(4).origin, 8, 0, 0) : Near(Out(u, 0)(4).zaxis, 1, 0, 0)
    ' On a closed curve the twist is measured at the seam: a flat circle keeps its frames in plane.
    Dim cf = Solve("983C7600-980C-44da-BC53-C804067F667F", New OnArcCurve(New OnCircle(New OnPlane(), 2)), 4)
    Assert.Equal(4, Out(cf, 0).Count)
    For i As Integer = 0 To 3 : Near(Out(cf, 0)(i).xaxis, -Math.Cos(i * Math.PI / 2), -Math.Sin(i * Math.PI / 2), 0) : Next
    Dim f = Solve("983C7600-980C-44da-BC53-C804067F667F", Line(8), 0)
    Assert.Single(f.RuntimeErrors)
    Dim o = Solve("6DA4B70C-CE98-4d52-A2BB-2FADCCF39DA0", Line(8), 4)
    Assert.Equal(5, Out(o, 0).Count) : Near(Out(o, 0)(1).zaxis, 1, 0, 0)
    Frame(Out(Solve("69F3E5EE-4770-44b3-8851-AE10AE555398", Line(8), 4.0), 0)(0), Pt(4, 0, 0), Vec(0, 1, 0), Vec(1, 0, 0))
    Dim w = Solve("69F3E5EE-4770-44b3-8851-AE10AE555398", Line(8), 9.0)
    Assert.Single(w.RuntimeWarnings) : Near(Out(w, 0)(0).origin, 9, 0, 0)
  End Sub

  <Fact>
  Public Sub PerpendicularFramesCloseAtTheSeam()
    ' A periodic curve whose frames pick up a negative twist: across the seam frame 23 turns to frame 0
    ' about as far as its neighbours turn (not by some 100°).
    Dim loopCurve = Out(Solve("DDE71AEF-D6ED-40a6-AF98-6B0673983C82", {Pt(3, 0, 0), Pt(0, 2, 2), Pt(-3, 0, 0), Pt(0, -1, -1), Pt(1, -2, 2)}, 3, True), 0)(0)
    Dim f = Out(Solve("983C7600-980C-44da-BC53-C804067F667F", loopCurve, 24), 0)
    Assert.Equal(24, f.Count)
    Assert.True(f(23).xaxis * f(0).xaxis > Math.Cos(Math.PI / 6), "seam step " & Math.Acos(f(23).xaxis * f(0).xaxis) * 180 / Math.PI)
    ' A closed square's seam is a corner: no twist can be measured there, and its frames stay flat.
    Dim square = Out(Solve("71B5B089-500A-4ea6-81C5-2F960441A0E8", {Pt(0, 0, 0), Pt(4, 0, 0), Pt(4, 4, 0), Pt(0, 4, 0)}, True), 0)(0)
    Dim s = Out(Solve("983C7600-980C-44da-BC53-C804067F667F", square, 4), 0)
    Assert.Equal(4, s.Count)
    For i As Integer = 0 To 3
      Near(s(i).xaxis, -Math.Sin(i * Math.PI / 2), Math.Cos(i * Math.PI / 2), 0) : Near(s(i).yaxis, 0, 0, 1)
    Next
  End Sub

  <Fact>
  Public Sub HorizontalAndCurvatureFrames()
    Dim slope As New OnLineCurve(Pt(0, 0, 0), Pt(3, 4, 5))
    Frame(Out(Solve("C048AD76-FFCD-43b1-A007-4DD1B2373326", slope, 0.0), 0)(0), Pt(0, 0, 0), Vec(0.6, 0.8, 0), Vec(0, 0, 1))
    Dim h = Solve("8D058945-CE47-4e7c-82AF-3269295D7890", slope, 2)
    Assert.Equal(3, Out(h, 0).Count)
    Frame(Out(h, 0)(1), Pt(1.5, 2, 2.5), Vec(0.6, 0.8, 0), Vec(0, 0, 1))
    ' Circle of radius 2: x along the tangent, y towards the centre.
    Dim circle As New OnArcCurve(New OnCircle(New OnPlane(), 2))
    Frame(Out(Solve("6B2A5853-07AA-4329-BA84-0A5D46B51DBD", circle, 0.0), 0)(0), Pt(2, 0, 0), Vec(0, 1, 0), Vec(0, 0, 1))
    Dim f = Solve("0E94542A-2E46-4793-9F98-2200B06B28F4", circle, 4)
    Assert.Equal(4, Out(f, 0).Count)
    Frame(Out(f, 0)(1), Pt(0, 2, 0), Vec(-1, 0, 0), Vec(0, 0, 1)) : Near(Math.PI / 2, Out(f, 1)(1).Value)
  End Sub

  <Fact>
  Public Sub DivideSurface()
    ' A 4 x 2 plane surface in 2 x 1 segments: 3 x 2 points, v running fastest.
    Dim s As New OnPlaneSurface(New OnPlane())
    s.SetExtents(0, New OnInterval(0, 4), True) : s.SetExtents(1, New OnInterval(0, 2), True)
    Dim c = Solve("082976F0-C741-4df8-A1D4-89891BF8619F", s, 2, 1)
    Assert.Equal(6, Out(c, 0).Count)
    Near(Out(c, 0)(3), 2, 2, 0) : Near(Out(c, 1)(3), 0, 0, 1) : Near(Out(c, 2)(3), 2, 2, 0)
    Near(Out(c, 0)(5), 4, 2, 0)
    Dim f = Solve("59143F40-32F3-47c1-B9AE-1A09EB9C926B", s, 2, 1)
    Assert.Equal(6, Out(f, 0).Count)
    Frame(Out(f, 0)(3), Pt(2, 2, 0), Vec(1, 0, 0), Vec(0, 0, 1)) : Near(Out(f, 1)(3), 2, 2, 0)
  End Sub
End Class
