Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

''' <summary>
''' Box components, checked through corners A (first) and G (opposite) and their brep bounds.
''' </summary>
Public Class BoxTests

  <Fact>
  Public Sub Box2PtOnWorldAndTurnedPlanes()
    Dim b As EH_Box = Out(Solve("Component_Box2Points", P(1, 2, 3), P(4, 6, 8)), 0)(0)
    AssertPoint(1, 2, 3, b.A)
    AssertPoint(4, 6, 8, b.G)
    Dim bb As OnBoundingBox = b.BRep.BoundingBox()
    AssertPoint(1, 2, 3, bb.m_min)
    AssertPoint(4, 6, 8, bb.m_max)
    ' Plane turned 90 degrees about z (its x axis is world y): B-A = 3 along plane x, 2 along plane y.
    Dim turned As New OnPlane(P(0, 0, 0), New On3dVector(0, 1, 0), New On3dVector(-1, 0, 0))
    ' The plane x axis is world y and the plane y axis is world -x. So B - A = (-2,3,1) is 3 along
    ' plane x, which puts B at (0,3,0).
    b = Out(Solve("Component_Box2Points", P(0, 0, 0), P(-2, 3, 1), turned), 0)(0)
    AssertPoint(0, 0, 0, b.A)
    AssertPoint(0, 3, 0, b.B)
    AssertPoint(-2, 3, 1, b.G)
  End Sub

  <Fact>
  Public Sub CenterAndIntervalBoxes()
    ' The sizes act as half-extents around (1,2,3): A = (0,0,0) and G = (2,4,6).
    Dim b As EH_Box = Out(Solve("Component_CenterBox", New OnPlane(P(1, 2, 3), New On3dVector(0, 0, 1)), 1.0, 2.0, 3.0), 0)(0)
    AssertPoint(0, 0, 0, b.A)
    AssertPoint(2, 4, 6, b.G)
    b = Out(Solve("Component_IntervalBox", New OnPlane(OnPlane.World_xy), New OnInterval(0, 1), New OnInterval(2, 3), New OnInterval(4, 6)), 0)(0)
    AssertPoint(0, 2, 4, b.A)
    AssertPoint(1, 3, 6, b.G)
  End Sub

  <Fact>
  Public Sub BoxComponentsCornersAndEvaluate()
    Dim box As New EH_Box(New OnBoundingBox(P(0, 0, 0), P(2, 4, 6)))
    Dim c = Solve("Component_BoxComponents", box)
    ' A box made from a bounding box sits on a plane through its center.
    AssertPoint(1, 2, 3, CType(Out(c, 0)(0), OnPlane).origin)
    Assert.Equal(2.0, CType(Out(c, 2)(0), OnInterval).Max())
    Assert.Equal(-3.0, CType(Out(c, 3)(0), OnInterval).Min())
    c = Solve("Component_BoxCorners", box)
    AssertPoint(2, 0, 0, Out(c, 1)(0).Point)
    AssertPoint(0, 4, 6, Out(c, 7)(0).Point)
    ' Normalized (0.5, 0.25, 1) gives (1,1,6) inside the box, while x = 1.5 gives (3,1,6) and
    ' output 2 is false.
    c = Solve("Component_BoxEvaluate", box, 0.5, 0.25, 1.0)
    AssertPoint(1, 1, 6, Out(c, 1)(0).Point)
    Assert.True(Out(c, 2)(0).Value)
    c = Solve("Component_BoxEvaluate", box, 1.5, 0.25, 1.0)
    AssertPoint(3, 1, 6, Out(c, 1)(0).Point)
    Assert.False(Out(c, 2)(0).Value)
  End Sub

  <Fact>
  Public Sub BoundingBoxOfPoints()
    Dim pts() As Object = {New EH_Point(1, 0, 0), New EH_Point(0, 2, 0), New EH_Point(0, 0, 3)}
    ' True gives one box around all points, and False gives one box per point.
    Dim c = Solve("Component_BoundingBox", pts, True)
    Assert.Equal(1, Out(c, 0).Count)
    AssertPoint(0, 0, 0, Out(c, 0)(0).A)
    AssertPoint(1, 2, 3, Out(c, 0)(0).G)
    Assert.Equal(3, Out(Solve("Component_BoundingBox", pts, False), 0).Count)
  End Sub

  <Fact>
  Public Sub PlaneThroughBoxSpansInflatedBox()
    Dim box As New EH_Box(New OnBoundingBox(P(0, 0, 0), P(2, 4, 6)))
    ' At z = 3, x 0 to 2 grows by 1 and then by 1 more to -2 to 4, and y 0 to 4 grows to -2 to 6.
    Dim s As EH_Surface = Out(Solve("Component_PlaneThroughBox", New OnPlane(P(0, 0, 3), New On3dVector(0, 0, 1)), box, 1.0), 0)(0)
    Dim bb As OnBoundingBox = s.Surface.BoundingBox()
    ' Inflation 1 plus the 1 unit margin of Param_Plane.PlaneThroughBox.
    AssertPoint(-2, -2, 3, bb.m_min)
    AssertPoint(4, 6, 3, bb.m_max)
  End Sub

End Class
