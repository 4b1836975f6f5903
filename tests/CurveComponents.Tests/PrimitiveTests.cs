/*
 * Drives the primitive-building components through Comp: each test sets inputs by index, solves,
 * reads outputs with Out1 and checks them against hand-worked geometry, then re-solves the same
 * component with bad input to match the exact error text. Point comparisons allow a distance under
 * 1e-6, and number comparisons round to six decimals.
 */
using System;
using RMA.OpenNURBS;
using Xunit;

namespace CurveComponents.Tests
{
  public class PrimitiveTests
  {
    static On3dPoint P(double x, double y, double z = 0) { return new On3dPoint(x, y, z); }
    static void Near(double a, double b) { Assert.Equal(a, b, 6); }
    static void Near(On3dPoint a, IOn3dPoint b) { Assert.True(a.DistanceTo(b) < 1e-6, a + " != " + b); }

    [Fact]
    public void CircleCnrHasCentreRadiusAndCircumference()
    {
      // The radius is given as -2 but checked as 2, so the circumference is 2π·2 = 4π.
      var c = new Comp("D114323A-E6EE-4164-946B-E4CA0CE15EFA").In(0, P(1, 2, 3)).In(1, new On3dVector(0, 0, 5)).In(2, -2.0).Solve();
      OnCircle circle = c.Out1(0);
      Near(P(1, 2, 3), circle.plane.origin);
      Near(2, circle.radius);
      double len = 0; Assert.True(new OnArcCurve(circle).GetLength(ref len)); Near(4 * Math.PI, len);
    }

    [Fact]
    public void Arc3PtPassesThroughItsPoints()
    {
      var c = new Comp("9FA1B081-B1C7-4a12-A163-0AA8DA9FF6C4").In(0, P(3, 0)).In(1, P(1, 2)).In(2, P(-1, 0)).Solve();
      var arc = new OnArcCurve((OnArc)c.Out1(0));
      Near(P(3, 0), arc.PointAtStart());
      Near(P(-1, 0), arc.PointAtEnd());
      // (1,2) is the top of the circle centred (1,0) with radius 2, and it lies halfway between
      // the ends (3,0) and (-1,0), so the mid-parameter lands on it.
      Near(P(1, 2), arc.PointAt(arc.Domain().Mid()));
      Near(2, c.Out1(2));
      Near(P(1, 0), ((OnPlane)c.Out1(1)).origin);
    }

    [Fact]
    public void PolygonHasItsCornersOnTheRadius()
    {
      var c = new Comp("845527A6-5CEA-4ae9-A667-96AE1667A4E8").In(0, new OnPlane(P(1, 1, 1), new On3dVector(0, 0, 1))).In(1, 2.0).In(2, 4).Solve();
      OnCurve poly = c.Out1(0);
      // The corners sit at quarter steps of the domain, each 2 from the plane's origin.
      for (int i = 0; i < 4; i++) Near(2, poly.PointAt(poly.Domain().ParameterAt(i / 4.0)).DistanceTo(P(1, 1, 1)));
      Assert.True(poly.IsClosed());
      // A square with circumradius 2 has side 2√2, so its perimeter is 8√2.
      Near(8 * Math.Sqrt(2), c.Out1(1));
      // Inputs persist between solves, so In(2, 4) restores the side count and only the zero span
      // fails.
      Assert.Equal("Polygon must have at least 3 sides", c.In(2, 2).Solve().Errors);
      Assert.Equal("Polygon span cannot be zero", c.In(2, 4).In(1, 0.0).Solve().Errors);
    }

    [Fact]
    public void RectangleHasItsCorners()
    {
      var c = new Comp("0CA0A214-396C-44ea-B22F-D3A1757C32D6").In(0, new OnPlane(P(1, 1), new On3dVector(1, 0, 0), new On3dVector(0, 1, 0))).In(1, 4.0).In(2, 2.0).Solve();
      OnCurve rec = c.Out1(0);
      // The rectangle is centred on the plane origin (1,1): x runs 1±2 and y runs 1±1, giving a
      // perimeter of 12.
      Near(P(-1, 0), rec.PointAtStart());
      Near(P(3, 0), rec.PointAt(rec.Domain().ParameterAt(0.25)));
      Near(P(3, 2), rec.PointAt(rec.Domain().ParameterAt(0.5)));
      Near(P(-1, 2), rec.PointAt(rec.Domain().ParameterAt(0.75)));
      Assert.True(rec.IsClosed());
      Near(12, c.Out1(1));
      // Corner radius 0.5 removes 4 of straight length and adds four quarter circles totalling π,
      // so 12 - 4 + π.
      Near(8 + Math.PI, c.In(3, 0.5).Solve().Out1(1));
      Assert.Equal("Rectangle diagonal cannot be zero length", c.In(1, 0.0).Solve().Errors);
    }

    [Fact]
    public void NurbsCurveFromControlPoints()
    {
      var c = new Comp("DDE71AEF-D6ED-40a6-AF98-6B0673983C82").In(0, P(0, 0), P(1, 1), P(2, 0)).In(1, 2).Solve();
      OnCurve crv = c.Out1(0);
      // At t = 0.5 the degree-2 curve gives 0.25·(0,0) + 0.5·(1,1) + 0.25·(2,0) = (1,0.5).
      Near(P(1, 0.5), crv.PointAt(0.5));
      Near(Math.Sqrt(2) + Math.Log(1 + Math.Sqrt(2)), c.Out1(1));
      Assert.Equal("Invalid curve degree (0)", c.In(1, 0).Solve().Errors);
      Assert.Equal("Insufficient vertices for a curve", c.In(1, 2).In(0, P(0, 0)).Solve().Errors);
    }
  }
}
