using System;
using System.Linq;
using RMA.OpenNURBS;
using RMA.Rhino;
using Xunit;

namespace CurveComponents.Tests
{
  public class OperationTests
  {
    static On3dPoint P(double x, double y, double z = 0) { return new On3dPoint(x, y, z); }
    static OnLineCurve L(On3dPoint a, On3dPoint b) { return new OnLineCurve(a, b); }
    static void Near(double a, double b) { Assert.Equal(a, b, 6); }
    static void Near(IOn3dPoint a, IOn3dPoint b) { Assert.True(a.DistanceTo(b) < 1e-6, a + " != " + b); }
    static double Len(OnCurve c) { double l = 0; Assert.True(c.GetLength(ref l)); return l; }

    [Fact]
    public void JoinMakesOneOpenOrClosedCurve()
    {
      var join = new Comp("8073A420-6BEC-49e3-9B18-367F6FD76AC3").In(0, L(P(0, 0), P(1, 0)), L(P(1, 0), P(1, 1))).Solve();
      OnCurve open = join.Out1(0);
      Assert.False(open.IsClosed());
      Near(P(0, 0), open.PointAtStart()); Near(P(1, 1), open.PointAtEnd()); Near(2, Len(open));
      // The second line runs the wrong way: Join may reverse it unless Preserve is set.
      OnCurve closed = join.In(0, L(P(0, 0), P(1, 0)), L(P(0, 1), P(1, 0)), L(P(0, 1), P(0, 0))).Solve().Out1(0);
      Assert.True(closed.IsClosed()); Near(2 + Math.Sqrt(2), Len(closed));
      Assert.Equal(2, join.In(1, true).Solve().Out(0).Length);
      Near(P(0, 0), ((OnCurve)join.In(0, L(P(0, 0), P(1, 0))).Solve().Out1(0)).PointAtStart());
    }

    [Fact]
    public void FlipReversesTheCurveOrFollowsTheGuide()
    {
      var line = L(P(0, 0), P(4, 0));
      var flip = new Comp("22990B1F-9BE6-477c-AD89-F775CD347105").In(0, line).Solve();
      Near(P(4, 0), ((OnCurve)flip.Out1(0)).PointAtStart());
      Assert.True(flip.Out1(1));
      Assert.False(flip.In(1, L(P(0, 1), P(1, 1))).Solve().Out1(1));
      Near(P(0, 0), ((OnCurve)flip.Out1(0)).PointAtStart());
      Assert.True(flip.In(1, L(P(1, 1), P(0, 1))).Solve().Out1(1));
      Near(P(4, 0), ((OnCurve)flip.Out1(0)).PointAtStart());
    }

    [Fact]
    public void CurvePlaneAndLinePlaneIntersections()
    {
      // Circle of radius 2 about the origin in XY, cut by the XZ plane: at angles 0 and pi.
      var xz = new OnPlane(P(0, 0), new On3dVector(1, 0, 0), new On3dVector(0, 0, 1));
      var cpx = new Comp("B7C12ED1-B09A-4e15-996F-3FA9F3F16B1C").In(0, new OnArcCurve(new OnCircle(new OnPlane(OnPlane.World_xy), 2))).In(1, xz).Solve();
      var pts = cpx.Out(0).Cast<On3dPoint>().OrderBy(p => p.x).ToArray();
      Assert.Equal(2, pts.Length);
      Near(P(-2, 0), pts[0]); Near(P(2, 0), pts[1]);
      Assert.Equal(new[] { 0, Math.PI }, cpx.Out(1).Cast<double>().Select(t => Math.Round(t, 6)).OrderBy(t => t), new RoundedComparer());
      Near(P(-2, 0), cpx.Out(2).Cast<On3dPoint>().OrderBy(p => p.x).First());
      // A line lying in the plane is one overlap: its two ends.
      cpx.In(0, L(P(0, 0), P(10, 0))).In(1, new OnPlane(OnPlane.World_xy)).Solve();
      Assert.Equal(new[] { 0.0, 10.0 }, cpx.Out(1).Cast<double>(), new RoundedComparer());
      Near(P(10, 0), (On3dPoint)cpx.Out(0)[1]);

      var lpx = new Comp("75D0442C-1AA3-47cf-BD94-457B42C16E9F").In(0, new OnLine(P(0, 0, -1), P(0, 0, 3))).In(1, new OnPlane(P(5, 5, 1), new On3dVector(1, 0, 0), new On3dVector(0, 1, 0))).Solve();
      Near(P(0, 0, 1), lpx.Out1(0));
      Near(0.5, lpx.Out1(1));
      Near(P(-5, -5), lpx.Out1(2));
      Assert.Empty(lpx.In(0, new OnLine(P(0, 0, 0), P(1, 0, 0))).Solve().Out(0));
    }

    [Fact]
    public void CurvePlaneFindsTheCrossingAtTheCurveStart()
    {
      // A line starting on World XY and leaving it to its + side.
      var line = new Comp("4C4E56EB-2F04-43f9-95A3-CC46A14F495A").In(0, P(0, 0)).In(1, P(0, 0, 4));
      var cpx = new Comp("B7C12ED1-B09A-4e15-996F-3FA9F3F16B1C", line).Wire(0, line, 0).In(1, new OnPlane(OnPlane.World_xy)).Solve();
      Near(P(0, 0), cpx.Out1(0)); Near(0, cpx.Out1(1));
      // The line from (0,0,4) down to (0,0,0) crosses z = 1 at one of its sample points: once.
      line.In(0, P(0, 0, 4)).In(1, P(0, 0)); cpx.In(1, new OnPlane(P(0, 0, 1), new On3dVector(1, 0, 0), new On3dVector(0, 1, 0))).Solve();
      Assert.Equal(new[] { 3.0 }, cpx.Out(1).Cast<double>(), new RoundedComparer());
      // A circle whose seam (2,0,0) lies on a plane with normal +y: the seam once, and the point at pi.
      var circle = new Comp("807B86E3-BE8D-4970-92B5-F8CDCB45B06B").In(1, 2.0);
      cpx = new Comp("B7C12ED1-B09A-4e15-996F-3FA9F3F16B1C", circle).Wire(0, circle, 0).In(1, new OnPlane(P(0, 0), new On3dVector(1, 0, 0), new On3dVector(0, 0, -1))).Solve();
      Assert.Equal(new[] { 0, Math.PI }, cpx.Out(1).Cast<double>(), new RoundedComparer());
      Near(P(2, 0), (On3dPoint)cpx.Out(0)[0]);
      // Tilted, its seam on the plane only to rounding: still the seam once.
      circle.In(0, new OnPlane(P(0, 0), new On3dVector(0.6, 0, 0.8), new On3dVector(-0.8, 0, 0.6)));
      cpx.In(1, new OnPlane(P(0, 0), new On3dVector(0.6, 0, 0.8), new On3dVector(0, 1, 0))).Solve();
      Assert.Equal(new[] { 0, Math.PI }, cpx.Out(1).Cast<double>(), new RoundedComparer());
      // Flat, its seam 0.005 off a plane x = 1.995 that it crosses on both sides of the seam: both crossings.
      circle.In(0, new OnPlane(OnPlane.World_xy));
      cpx.In(1, new OnPlane(P(1.995, 0), new On3dVector(0, 1, 0), new On3dVector(0, 0, 1))).Solve();
      Assert.Equal(new[] { Math.Acos(0.9975), 2 * Math.PI - Math.Acos(0.9975) }, cpx.Out(1).Cast<double>(), new RoundedComparer());
      // An arc over World XY from angle 0 to pi, its end on it only to rounding: both ends.
      var arc = new Comp("BB59BFFC-F54C-4682-9778-F6C3FE74FCE3").In(0, new OnPlane(P(0, 0), new On3dVector(1, 0, 0), new On3dVector(0, 0, 1))).In(1, 2.0);
      cpx = new Comp("B7C12ED1-B09A-4e15-996F-3FA9F3F16B1C", arc).Wire(0, arc, 0).In(1, new OnPlane(OnPlane.World_xy)).Solve();
      Assert.Equal(new[] { 0, Math.PI }, cpx.Out(1).Cast<double>(), new RoundedComparer());
      // A closed polyline ends exactly where it starts, on the plane: still once.
      var pline = new Comp("71B5B089-500A-4ea6-81C5-2F960441A0E8").In(0, P(0, 0), P(4, 0, 4), P(-4, 0, 4)).In(1, true);
      cpx = new Comp("B7C12ED1-B09A-4e15-996F-3FA9F3F16B1C", pline).Wire(0, pline, 0).In(1, new OnPlane(OnPlane.World_xy)).Solve();
      Near(P(0, 0), cpx.Out1(0)); Near(0, cpx.Out1(1));
      // Its seam 0.005 above the plane and its first crossing just over tolerance from it: the two crossings, no seam event.
      pline.In(0, P(0, 0, 0.005), P(2, 0, -0.295), P(4, 0, 1), P(2, 2, 1)).Solve();
      Assert.Equal(new[] { 1 / 60.0, 1 + 0.295 / 1.295 }, cpx.Out(1).Cast<double>(), new RoundedComparer());
    }

    [Fact]
    public void TrimWithRegionSplitsInsideFromOutside()
    {
      var line = L(P(-2, 0), P(2, 0));
      var circle = new OnArcCurve(new OnCircle(new OnPlane(OnPlane.World_xy), 1));
      var circle2 = new OnArcCurve(new OnCircle(new OnPlane(OnPlane.World_xy), 2));
      OnCurve box = new Comp("71B5B089-500A-4ea6-81C5-2F960441A0E8").In(0, P(1, -5), P(5, -5), P(5, 5), P(1, 5)).In(1, true).Solve().Out1(0);
      foreach (string id in new[] { "3092CAF0-7CF9-4885-BCC0-E635D878832A", "26949C81-9B50-43b7-AC49-3203DEB6EEC7" })
      {
        var trim = new Comp(id).In(0, line).In(1, circle).Solve();
        OnCurve inside = trim.Out1(0);
        Near(2, Len(inside));
        Assert.Equal(new[] { 1.0, 1.0 }, trim.Out(1).Cast<OnCurve>().Select(c => Math.Round(Len(c), 6)));
        // The piece inside lies level with the region's seam; a polyline region cuts a circle where they cross.
        trim.In(0, L(P(1.9, -3), P(1.9, 3))).In(1, circle2).In(2, new OnPlane(OnPlane.World_xy)).Solve();
        Assert.Equal(new[] { 1.249, 2.3755, 2.3755 }, trim.Out(0).Concat(trim.Out(1)).Cast<OnCurve>().Select(c => Math.Round(Len(c), 6)));
        trim.In(0, circle2).In(1, box).Solve();
        Assert.Equal(new[] { 2.094395, 2.094395, 8.37758 }, trim.Out(0).Concat(trim.Out(1)).Cast<OnCurve>().Select(c => Math.Round(Len(c), 6)));
        Near(P(1, Math.Sqrt(3)), ((OnCurve)trim.Out(0)[0]).PointAtEnd());
      }
    }

    [Fact]
    public void KernelOperationsTheStandInCannotDoReportAnError()
    {
      var line = L(P(-2, 0), P(2, 0));
      OnBrep brep = RhUtil.RhinoCreate1FaceBrepFromPoints(new[] { P(0, -1, -1), P(0, 1, -1), P(0, 1, 1), P(0, -1, 1) });
      var cases = new[]
      {
        new Comp("F5EA9D41-F062-487e-8DBF-7666CA53FBCD").In(0, P(0, 0), P(1, 1), P(2, 0)),   // Interpolate
        new Comp("6F0993E8-5F2F-4fc0-BD73-B84BC240E78E").In(0, P(0, 0), P(1, 1), P(2, 0)),   // Kinky Curve
        new Comp("FFE2DBED-9B5D-4f91-8FE3-10C8961AC2F8").In(0, brep).In(1, P(0.1, 0.1), P(0.9, 0.9)), // Curve On Surface
        new Comp("8E2F63D7-0EC4-43f8-8AAC-E105EB92224B").In(0, line).In(1, 1.0),             // Offset
        new Comp("D7EE52FF-89B8-4d1a-8662-3E0DD391D0AF").In(0, line).In(1, brep).In(2, new On3dVector(0, 0, 1)), // Project
        new Comp("4BDC2EB0-24ED-4c90-A27B-A32DB069EAEF").In(0, line).In(1, brep),           // Split with BRep
        new Comp("5B742537-9BCB-4f06-9613-866DA5BF845E").In(0, line).In(1, brep),           // Split with BReps
        new Comp("3EBA04BC-00E8-416d-B58F-A3DC8B3E22E2").In(0, line).In(1, brep),           // Trim with BRep
        new Comp("916E7EBC-524C-47ce-8936-E50A09A7B43C").In(0, line).In(1, brep),           // Trim with BReps
      };
      foreach (var c in cases)
      {
        c.Solve();
        Assert.True(c.C.RuntimeErrors.Count > 0, c.C.Name + ": " + c.Errors);
        Assert.All(c.C.OutputParams, o => Assert.Equal(0, o.VolatileDataCount));
      }
      // Their own checks come before the kernel call.
      Assert.Equal("Insufficient vertices for a curve", cases[0].In(0, P(0, 0)).Solve().Errors);
      Near(P(-2, 0), ((OnCurve)cases[3].In(1, 0.0).Solve().Out1(0)).PointAtStart());
      Assert.Equal("Projection vector is zero-length", cases[4].In(2, new On3dVector(0, 0, 0)).Solve().Errors);
    }

    private class RoundedComparer : System.Collections.Generic.IEqualityComparer<double>
    {
      public bool Equals(double a, double b) { return Math.Abs(a - b) < 1e-6; }
      public int GetHashCode(double a) { return 0; }
    }
  }
}
