Imports Grasshopper.Kernel
Imports Grasshopper.Plugin
Imports RMA.OpenNURBS

Public Class PointTests
  ' Origin (1,2,3), x-axis world Y, y-axis world -X, z-axis world Z.
  Shared ReadOnly Turned As New OnPlane(Pt(1, 2, 3), Vec(0, 1, 0), Vec(-1, 0, 0))

  <Fact>
  Public Sub PartLoadsIntoTheVectorTab()
    ' Collects every registered proxy whose type comes from an assembly named VectorComponents…,
    ' so the counts cover that whole assembly.
    Dim part = EH_InstanceServer.ComponentServer.ObjectProxyCache.FindAll(Function(p) p.Type.Assembly.GetName().Name.StartsWith("VectorComponents"))
    ' 49 in all, of which 2 are hidden from the UI; every visible one has an icon, and 34 sit in
    ' the Vector category.
    Assert.Equal(49, part.Count)
    Assert.Equal(2, part.FindAll(Function(p) Not p.ExposeInUI).Count)
    Assert.All(part.FindAll(Function(p) p.ExposeInUI), Sub(p) Assert.NotNull(p.Icon))
    Assert.Equal(34, part.FindAll(Function(p) p.Category = "Vector").Count)
  End Sub

  <Fact>
  Public Sub PointFromCoordinatesAndBack()
    Near(Out(Solve("3581F42A-9592-4549-BD6B-1C0FC39D067B", 1.5, -2.0, 3.0), 0)(0), 1.5, -2, 3)
    Dim d = Solve("9ABAE6B7-FA1D-448c-9209-4A8155345841", Pt(1.5, -2, 3))
    Near(1.5, Out(d, 0)(0).Value) : Near(-2, Out(d, 1)(0).Value) : Near(3, Out(d, 2)(0).Value)
    ' (1,1,1) to (4,5,1) differs by (3,4,0), so the distance is 5.
    Near(5, Out(Solve("93B8E93D-F932-402c-B435-84BE04D87666", Pt(1, 1, 1), Pt(4, 5, 1)), 0)(0).Value)
  End Sub

  <Fact>
  Public Sub PointsInPlaneCoordinates()
    ' Oriented: origin + 2x + 3y + 4z; cylindrical: angle 90°, radius 2, elevation 1.
    Near(Out(Solve("AA333235-5922-424c-9002-1E0B866A854B", Turned, 2.0, 3.0, 4.0), 0)(0), -2, 4, 7)
    ' The angle π/2 with radius 2 gives (0,2) in the plane; with elevation 1 that is (1,2,3) +
    ' 2·(-1,0,0) + (0,0,1) = (-1,2,4).
    Near(Out(Solve("23603075-BE64-4d86-9294-C3C125A12104", Turned, Math.PI / 2, 2.0, 1.0), 0)(0), -1, 2, 4)
    ' Polar: xy 0, z 30°, offset 2 gives (√3, 0, 1) in the plane.
    Near(Out(Solve("A435F5C8-28A2-43e8-A52A-0B6E73C2E300", Turned, 0.0, Math.PI / 6, 2.0), 0)(0), 1, 2 + Math.Sqrt(3), 4)
  End Sub

  <Fact>
  Public Sub RectangularGrid()
    ' X 3, Y 2, size 2: 7 x 5 points from (-6,-4) to (6,4), y running fastest; 6 x 4 cells.
    Dim c = Solve("99F1E47C-978D-468f-BB3D-A3DF44552A8E", New OnPlane(), 3, 2, 2.0)
    Assert.Equal(35, Out(c, 0).Count)
    ' Index 1 is (-6,-2) rather than (-4,-4) because y runs fastest.
    Near(Out(c, 0)(0), -6, -4, 0) : Near(Out(c, 0)(1), -6, -2, 0) : Near(Out(c, 0)(34), 6, 4, 0)
    Assert.Equal(24, Out(c, 1).Count)
    Dim cell = Out(c, 1)(0).Curve
    ' Five vertices because the closing corner repeats the first.
    Assert.Equal(5, cell.IsPolyline()) : Assert.True(cell.IsClosed())
    ' Parameter 2 is the third corner of the first cell.
    Near(cell.PointAt(2.0), -4, -2, 0)
    Assert.Equal(24, Out(c, 2).Count)
    ' Cell planes sit at cell centres, midway between corners: (-5,-3).
    Near(Out(c, 2)(0).origin, -5, -3, 0)
  End Sub

  <Fact>
  Public Sub HexagonalGrid()
    ' Radius 2, size 2: the centre cell and a ring of six, their centres 2√3 apart.
    Dim c = Solve("8CE6A747-6D36-4bd4-8AF0-9A1081DF417D", New OnPlane(), 2, 2.0)
    ' 42 = 7 cells × 6 corners, so each cell lists its own corners without sharing.
    Assert.Equal(42, Out(c, 0).Count)
    Near(Out(c, 0)(0), 2, 0, 0)
    Assert.Equal(7, Out(c, 1).Count)
    Assert.Equal(7, Out(c, 1)(6).Curve.IsPolyline())
    Assert.Equal(7, Out(c, 2).Count)
    Near(Out(c, 2)(0).origin, 0, 0, 0)
    ' Neighbouring centres lie two apothems apart: 2·(2·cos30°) = 2√3.
    Near(Out(c, 2)(1).origin, 0, 2 * Math.Sqrt(3), 0)
    Near(Out(c, 2)(1).xaxis, 1, 0, 0)
    ' With Nothing the plane input keeps its stored value; a count of 0 gives no points.
    Assert.Empty(Out(Solve("8CE6A747-6D36-4bd4-8AF0-9A1081DF417D", Nothing, 0), 0))
  End Sub
End Class
