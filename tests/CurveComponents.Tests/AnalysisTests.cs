using System;
using System.Linq;
using RMA.OpenNURBS;
using Xunit;

namespace CurveComponents.Tests
{
  public class AnalysisTests
  {
    const string Evaluate = "FDF09135-FAE5-4e5f-B427-B1F384CA3009", ClosestPoint = "2DC44B22-B1DD-460a-A704-6462D6E91096", Length = "C75B62FA-0A33-4da7-A5BD-03FD0068FD93";
    static On3dPoint P(double x, double y, double z = 0) { return new On3dPoint(x, y, z); }
    static void Near(double a, double b) { Assert.Equal(a, b, 6); }
    static void Near(IOn3dPoint a, IOn3dPoint b) { Assert.True(a.DistanceTo(b) < 1e-6, a + " != " + b); }

    [Fact]
    public void EvaluateClosestPointAndLengthOnALine()
    {
      var line = new OnLineCurve(P(0, 0), P(10, 0)); // domain [0, 10]
      var ev = new Comp(Evaluate).In(0, line).In(1, 2.5).Solve();
      Near(P(2.5, 0), ev.Out1(0));
      Near(P(1, 0), new On3dPoint((On3dVector)ev.Out1(1)));
      Near(2.5, ev.Out1(2));
      Assert.Equal("", ev.Errors);
      Assert.Equal("Parameter is outside the curve domain, results may be unpredictable", ev.In(1, 12.0).Solve().Errors);

      var cp = new Comp(ClosestPoint).In(0, P(3, 4)).In(1, line).Solve();
      Near(P(3, 0), cp.Out1(0));
      Near(3, cp.Out1(1));
      Near(4, cp.Out1(2));
      // On a circle (radius 2), a point just before the seam: its nearest point is there, not at the seam.
      var circle = new Comp("807B86E3-BE8D-4970-92B5-F8CDCB45B06B").In(1, 2.0);
      cp = new Comp(ClosestPoint, circle).In(0, P(3 * Math.Cos(-0.08), 3 * Math.Sin(-0.08))).Wire(1, circle, 0).Solve();
      Near(2 * Math.PI - 0.08, cp.Out1(1));
      Near(1, cp.Out1(2));
      // A closed square, one unit of t a side: a point off a side near a corner, and points beside the seam.
      var square = new Comp("71B5B089-500A-4ea6-81C5-2F960441A0E8").In(0, P(0, 0), P(2, 0), P(2, 2), P(0, 2)).In(1, true);
      cp = new Comp(ClosestPoint, square).In(0, P(1.98, -3), P(-3, 0.02), P(-5, 0.02)).Wire(1, square, 0).Solve();
      Assert.Equal(new[] { 0.99, 3.99, 3.99, 3, 3, 5 }, cp.Out(1).Concat(cp.Out(2)).Select(x => Math.Round((double)x, 6)));
      // A long side and a short one: the nearest point lies on the long side although the short side's samples lie nearer.
      var hook = new Comp("71B5B089-500A-4ea6-81C5-2F960441A0E8").In(0, P(-16, 0), P(0, 0), P(0, 0.16));
      cp = new Comp(ClosestPoint, hook).In(0, P(-0.4, 0.3), P(-0.4, 0.1)).Wire(1, hook, 0).Solve();
      Assert.Equal(new[] { 0.975, 0.975, 0.3, 0.1 }, cp.Out(1).Concat(cp.Out(2)).Select(x => Math.Round((double)x, 6)));

      Near(10, new Comp(Length).In(0, line).Solve().Out1(0));
    }

    [Fact]
    public void EvaluateClosestPointAndLengthOnANurbsCurve()
    {
      // The quadratic through control points (0,0) (1,1) (2,0) is y = x - x^2/2 for x = 2t; its length
      // is 2 * integral of sqrt(1 + u^2) over [0,1] = sqrt(2) + asinh(1).
      var crv = new Comp("DDE71AEF-D6ED-40a6-AF98-6B0673983C82").In(0, P(0, 0), P(1, 1), P(2, 0)).In(1, 2);
      double len = Math.Sqrt(2) + Math.Log(1 + Math.Sqrt(2));
      var ev = new Comp(Evaluate, crv).Wire(0, crv, 0).In(1, 0.5);
      var cp = new Comp(ClosestPoint, crv).In(0, P(1, 2)).Wire(1, crv, 0);
      var ln = new Comp(Length, crv).Wire(0, crv, 0).Solve();

      Near(P(1, 0.5), ev.Out1(0));
      Near(P(1, 0), new On3dPoint((On3dVector)ev.Out1(1)));
      Near(len / 2, ev.Out1(2));
      Near(P(1, 0.5), cp.Out1(0));
      Near(0.5, cp.Out1(1));
      Near(1.5, cp.Out1(2));
      Near(len, ln.Out1(0));
    }
  }
}
