using System;
using System.Linq;
using RMA.OpenNURBS;
using Xunit;

namespace CurveComponents.Tests
{
  public class MoreComponentTests
  {
    static On3dPoint P(double x, double y, double z = 0) { return new On3dPoint(x, y, z); }
    static On3dVector V(double x, double y, double z = 0) { return new On3dVector(x, y, z); }
    static OnLineCurve L(On3dPoint a, On3dPoint b) { return new OnLineCurve(a, b); }
    static void Near(double a, double b) { Assert.Equal(a, b, 6); }
    static void Near(IOn3dPoint a, IOn3dPoint b) { Assert.True(a.DistanceTo(b) < 1e-6, a + " != " + b); }
    static double Len(IOnCurve c) { double l = 0; Assert.True(c.GetLength(ref l)); return l; }
    static OnArcCurve Circle(double r) { return new OnArcCurve(new OnCircle(new OnPlane(OnPlane.World_xy), r)); }

    [Fact]
    public void CirclesArcsAndEllipse()
    {
      OnCircle c = new Comp("807B86E3-BE8D-4970-92B5-F8CDCB45B06B").In(1, -3.0).Solve().Out1(0);
      Near(3, c.radius);
      var c3 = new Comp("47886835-E3FF-4516-A3ED-1B419F055464").In(0, P(2, 1)).In(1, P(1, 2)).In(2, P(0, 1)).Solve();
      Near(P(1, 1), ((OnPlane)c3.Out1(1)).origin); Near(1, c3.Out1(2));
      var arc = new Comp("BB59BFFC-F54C-4682-9778-F6C3FE74FCE3").In(1, 2.0).In(2, new OnInterval(0, Math.PI / 2)).Solve();
      Near(Math.PI, arc.Out1(1));
      Near(P(0, 2), new OnArcCurve((OnArc)arc.Out1(0)).PointAtEnd());
      // Start (0,0), end (2,0), leaving along +y: the half circle about (1,0).
      var sed = new Comp("9D2583DD-6CF5-497c-8C40-C9A290598396").In(0, P(0, 0)).In(1, P(2, 0)).In(2, V(0, 1)).Solve();
      Near(1, sed.Out1(2));
      Near(P(1, 1), new OnArcCurve((OnArc)sed.Out1(0)).PointAt(new OnArcCurve((OnArc)sed.Out1(0)).Domain().Mid()));
      var ell = new Comp("46B5564D-D3EB-4bf1-AE16-15ED132CFD88").In(1, 5.0).In(2, 3.0).Solve();
      Near(P(-4, 0), ell.Out1(1)); Near(P(4, 0), ell.Out1(2));
      Near(P(0, 3), ((OnCurve)ell.Out1(0)).PointAt(((OnCurve)ell.Out1(0)).Domain().ParameterAt(0.25)));
    }

    [Fact]
    public void LinesPolylinesAndSpans()
    {
      OnLine line = new Comp("4C4E56EB-2F04-43f9-95A3-CC46A14F495A").In(0, P(1, 2)).In(1, P(4, 6)).Solve().Out1(0);
      Near(5, line.Length());
      OnLine sdl = new Comp("4C619BC9-39FD-4717-82A6-1E07EA237BBE").In(0, P(1, 1, 1)).In(1, V(0, 3)).In(2, 2.0).Solve().Out1(0);
      Near(P(1, 3, 1), sdl.to);
      var pl = new Comp("71B5B089-500A-4ea6-81C5-2F960441A0E8").In(0, P(0, 0), P(3, 0), P(3, 4)).In(1, true).Solve();
      Assert.True(((OnCurve)pl.Out1(0)).IsClosed()); Near(12, Len(pl.Out1(0)));
      Assert.Equal("Not enough points for a polyline", pl.In(0, P(0, 0)).Solve().Errors);
      // Control points (0,0) (1,0) (3,0) (3,0): at t = 1/2 the cubic is at (3/8)*1 + (3/8)*3 + (1/8)*3 = 1.875.
      var bz = new Comp("30CE59CE-22A1-49ee-9E21-E6D16B3684A8").In(0, P(0, 0)).In(1, V(1, 0)).In(2, P(3, 0)).In(3, V(0, 0)).Solve();
      Near(3, bz.Out1(1)); Near(P(1.875, 0), ((OnCurve)bz.Out1(0)).PointAt(0.5));
      // Out along x and back, turning twice (speed 0): the distance run along x.
      double at0 = bz.In(1, V(5, 0)).In(2, P(1, 0)).In(3, V(-5, 0)).Solve().Out1(1);
      Near(5.2761799, at0);
      // Moved to (1e6, 1e6) it keeps that length, to the rounding of its points.
      Assert.Equal(at0, (double)bz.In(0, P(1e6, 1e6)).In(2, P(1e6 + 1, 1e6)).Solve().Out1(1), 10);
      // Poly arc through (0,0) (1,1) (2,0) then on to (2,-2): a half circle and a tangent line.
      var pa = new Comp("A5E4F966-417E-465d-AFA9-F6607AFEA056").In(0, P(0, 0), P(1, 1), P(2, 0), P(2, -2)).Solve();
      Near(Math.PI + 2, Len(pa.Out1(0)));
      Assert.Equal("Not enough points for a polyarc", pa.In(0, P(0, 0)).Solve().Errors);
    }

    [Fact]
    public void CurveAnalysis()
    {
      var line = L(P(0, 0), P(10, 0));
      var ep = new Comp("11BBD48B-BB0A-4f1b-8167-FA297590390D").In(0, line).Solve();
      Near(P(0, 0), ep.Out1(0)); Near(P(10, 0), ep.Out1(1));
      var k = new Comp("AAA665BD-FD6E-4ccb-8D2C-C5B33072125D").In(0, Circle(2)).In(1, 0.0).Solve();
      Near(P(-0.5, 0), new On3dPoint((On3dVector)k.Out1(1)));
      Near(4 * Math.PI, Len(k.Out1(2)));
      Assert.Equal("Curvature is infinite at: 0", k.In(0, line).Solve().Errors);
      var alp = new Comp("6B021F56-B194-4210-B9A1-6CEF3B7D0848").In(0, line).In(1, 0.3).Solve();
      Near(P(3, 0), alp.Out1(0)); Near(3, alp.Out1(2));
      Near(P(4, 0), alp.In(1, 4.0).In(2, false).Solve().Out1(0));
      Assert.Equal("Normalized length cannot be larger than one", alp.In(1, 2.0).In(2, true).Solve().Errors);
      var ctr = new Comp("AFFF17ED-5975-460b-9883-525AE0677088").In(0, new OnArc(new OnCircle(new OnPlane(P(1, 2), V(0, 0, 1)), 3), Math.PI)).Solve();
      Near(P(1, 2), ctr.Out1(0)); Near(3, ctr.Out1(1));
      var cl = new Comp("323F3245-AF49-4489-8677-7A2C73664077").In(0, Circle(1)).Solve();
      Assert.True(cl.Out1(0));
      Assert.False(new Comp("F2030FA9-DB3F-437e-9B50-5607DB6DAF87").In(0, line).Solve().Out1(0));
      var pln = new Comp("5816EC9C-F170-4c59-AC44-364401FF84CD").In(0, Circle(1)).Solve();
      Assert.True(pln.Out1(0)); Near(0, pln.Out1(2));
      var ex = new Comp("AFB96615-C59A-45c9-9CAC-E27ACB1C7CA0").In(0, new Comp("71B5B089-500A-4ea6-81C5-2F960441A0E8").In(0, P(0, 0), P(1, 0), P(1, 1), P(0, 1)).Solve().Out1(0)).Solve();
      Assert.Equal(3, ex.Out(0).Length); Assert.Equal(4, ex.Out(1).Length);
      Near(P(1, 1), (On3dPoint)ex.Out(1)[2]);
      // A circle has no gap in position: one segment, from and back to (2,0).
      Assert.Single(ex.In(0, Circle(2)).Solve().Out(0));
      Assert.Equal(new[] { 2.0, 2.0 }, ((object[])ex.Out(1)).Cast<On3dPoint>().Select(p => Math.Round(p.x, 6)));
    }

    [Fact]
    public void SubCurveShatterAndIntersections()
    {
      var line = L(P(0, 0), P(10, 0));
      Near(3, Len(new Comp("429CBBA9-55EE-4e84-98EA-876C44DB879A").In(0, line).In(1, new OnInterval(5, 2)).Solve().Out1(0)));
      OnCurve arc = new Comp("429CBBA9-55EE-4e84-98EA-876C44DB879A").In(0, Circle(2)).In(1, new OnInterval(1, 5)).Solve().Out1(0);
      Near(8, Len(arc)); Near(P(2 * Math.Cos(1), 2 * Math.Sin(1)), arc.PointAtStart()); Near(P(2 * Math.Cos(5), 2 * Math.Sin(5)), arc.PointAtEnd());
      var sh = new Comp("2AD2A4D4-3DE1-42f6-A4B8-F71835F35710").In(0, line).In(1, 7.0, 3.0).Solve();
      Assert.Equal(new[] { 3.0, 4.0, 3.0 }, sh.Out(0).Cast<OnCurve>().Select(c => Math.Round(Len(c), 6)));
      Assert.Equal("Curve shattering failed", sh.In(1, 20.0).Solve().Errors);
      var cc = new Comp("84627490-0FB2-4498-8138-AD134EE4CB36").In(0, line).In(1, L(P(2, -1), P(2, 3))).Solve();
      Near(P(2, 0), cc.Out1(0)); Near(2, cc.Out1(1)); Near(1, cc.Out1(2));
      // B lies on the circle A across A's seam: the overlaps run to B's ends and meet at the seam.
      cc.In(0, Circle(2)).In(1, new OnArcCurve(new OnArc(new OnCircle(new OnPlane(OnPlane.World_xy), 2), new OnInterval(-0.5, 0.5)))).Solve();
      Assert.Equal(new[] { 0, 0.5, 5.783185, 6.283185 }, cc.Out(1).Select(t => Math.Round((double)t, 6)).OrderBy(t => t));
      Assert.Equal(new[] { -0.5, 0, 0, 0.5 }, cc.Out(2).Select(t => Math.Round((double)t, 6)).OrderBy(t => t));
      // Open polylines sharing the edge x = 4 between corners of both: the overlap ends at the corners.
      const string PolyLine = "71B5B089-500A-4ea6-81C5-2F960441A0E8";
      cc.In(0, new Comp(PolyLine).In(0, P(0, 0), P(4, 0), P(4, 4), P(0, 4)).Solve().Out1(0)).In(1, new Comp(PolyLine).In(0, P(5, 0), P(4, 0), P(4, 4), P(5, 4)).Solve().Out1(0)).Solve();
      Assert.Equal(new[] { 1.0, 2.0 }, cc.Out(1).Select(t => Math.Round((double)t, 6)));
      Near(P(4, 0), (On3dPoint)cc.Out(0)[0]); Near(P(4, 4), (On3dPoint)cc.Out(0)[1]);
      // Closed squares sharing that edge: B runs it from its seam backwards, so its seam is given as 4, not 0.
      cc.In(0, new Comp(PolyLine).In(0, P(0, 0), P(4, 0), P(4, 4), P(0, 4)).In(1, true).Solve().Out1(0)).In(1, new Comp(PolyLine).In(0, P(4, 0), P(8, 0), P(8, 4), P(4, 4)).In(1, true).Solve().Out1(0)).Solve();
      Assert.Equal(new[] { 1.0, 2.0, 4.0, 3.0 }, cc.Out(1).Concat(cc.Out(2)).Select(t => Math.Round((double)t, 6)));
      // B is A started at (4,0): B's parameter wraps round at its seam inside the overlap, which is cut in two there.
      cc.In(1, new Comp(PolyLine).In(0, P(4, 0), P(4, 4), P(0, 4), P(0, 0)).In(1, true).Solve().Out1(0)).Solve();
      Assert.Equal(new[] { 0.0, 1.0, 1.0, 4.0, 3.0, 4.0, 0.0, 3.0 }, cc.Out(1).Concat(cc.Out(2)).Select(t => Math.Round((double)t, 6)));
      // B meets the closed A at A's seam and runs on along A's last edge: one overlap, no point event at A's start.
      cc.In(1, new Comp(PolyLine).In(0, P(-2, 0), P(0, 0), P(0, 2)).Solve().Out1(0)).Solve();
      Assert.Equal(new[] { 3.5, 4.0, 2.0, 1.0 }, cc.Out(1).Concat(cc.Out(2)).Select(t => Math.Round((double)t, 6)));
      // B leaves the line A at shallow corners: the overlap ends at them, not where B is a tolerance off A.
      cc.In(0, L(P(0, 0), P(10, 0))).In(1, new Comp(PolyLine).In(0, P(-2, 1), P(3, 0), P(7, 0), P(9, 1)).Solve().Out1(0)).Solve();
      Assert.Equal(new[] { 3.0, 7.0, 1.0, 2.0 }, cc.Out(1).Concat(cc.Out(2)).Select(t => Math.Round((double)t, 6)));
      // The line is taken as infinite: the short segment on the x axis still cuts the circle twice.
      var cl = new Comp("9396BE03-8159-43bf-B3E7-2C86C8D04FC0").In(0, Circle(2)).In(1, new OnLine(P(0, 0), P(0.5, 0))).Solve();
      Assert.Equal(new[] { -2.0, 2.0 }, cl.Out(0).Cast<On3dPoint>().Select(p => Math.Round(p.x, 6)).OrderBy(x => x));
      Assert.Equal(2, cl.Out1(2));
      Assert.Equal(1, cl.In(2, true).Solve().Out1(2));
    }
  }
}
