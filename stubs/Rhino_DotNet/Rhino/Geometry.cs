// Stand-in for the CAD host SDK's geometry functions (RMA.Rhino: RhUtil.Rhino*, the loft and sweep
// argument classes, MRhinoPolyEdge, MRhinoLoftCurve) and the arc/box/circle getters.
// Computed here: curve division (by count or length), plane fit to points, curve to polyline,
// joining end-to-end curves, perpendicular frames along a curve, control-point-grid surfaces,
// one-face breps from 3 or 4 corners, point in a planar closed curve, curve extrusions (straight
// and to a point), brep closest point over untrimmed faces.
// The CAD kernel's heavy operations answer "failed" (False / Nothing / empty, never throwing): see
// the list in the README (loft, sweeps, revolves, brep intersections, inclusion tests, trims,
// offsets, projections, interpolation, planar regions, brep joins).
using System;
using System.Collections.Generic;
using RMA.OpenNURBS;

namespace RMA.Rhino
{
  public class IArgsRhinoLoft
  {
    public enum eLoftType { normal = 0, loose = 1, tight = 2, straight = 3, developable = 4, uniform = 5 }
    public enum eLoftSimplify { none = 0, rebuild = 1, refit = 2 }
    public enum eLoftEnds { }
  }

  public class MArgsRhinoLoft : IArgsRhinoLoft
  {
    public MRhinoLoftCurve[] m_loftcurves;
    public bool m_bClosed;
    public int m_loft_type;
    public int m_simplify_method;
    public int m_rebuild_point_count;
    public double m_refit_tolerance;

    public void SetClosed(bool bClosed) { m_bClosed = bClosed; }
    public void SetLoftType(int loft_type) { m_loft_type = loft_type; }
    public void SetSimplifyMethod(int simplify) { m_simplify_method = simplify; }
    public void SetRebuildPointCount(int count) { m_rebuild_point_count = count; }
    public void SetRefitTolerance(double tolerance) { m_refit_tolerance = tolerance; }
  }

  public class MRhinoLoftCurve
  {
    public OnCurve m_curve;
    public bool m_bClosed;
    public bool m_bPlanar;
  }

  public class MArgsRhinoSweep1
  {
    public MRhinoPolyEdge m_rail_curve;
    public Arraydouble m_rail_params = new Arraydouble();
    public OnCurve[] m_shape_curves;
    public bool m_bClosed;
    public On3dPoint m_pivot_point;
    public bool m_bUsePivotPoint;
    public bool[] m_bUsePoints = new bool[2];
    public double m_angle_tolerance;
    public int m_miter_attempts;
    public int m_miter_count;
    public int m_miter_type;
    public int m_simplify;
    public int m_style;
  }

  public class MArgsRhinoSweep2
  {
    public MRhinoPolyEdge[] m_rail_curves = new MRhinoPolyEdge[2];
    public Arraydouble[] m_rail_params = { new Arraydouble(), new Arraydouble() };
    public OnCurve[] m_shape_curves;
    public bool m_bClosed;
    public double m_angle_tolerance;
    public int m_simplify;
    public bool m_bSimpleSweep;
    public bool m_bSameHeight;
  }

  // A rail made of curves joined end to end.
  public class MRhinoPolyEdge : OnPolyCurve
  {
  }

  public static partial class RhUtil
  {
    // ------------------------------------------------------------ computed

    // Divides the curve into count segments of equal length, or into segments of the given length
    // (count = 0). Points and parameters go to the arrays; bReverse measures from the end.
    public static bool RhinoDivideCurve(IOnCurve curve, int count, double length, bool bReverse, bool bIncludeEnd, ArrayOn3dPoint points, Arraydouble parameters)
    {
      if (curve == null || points == null || parameters == null) return false;
      if (count <= 0 && !(length > 0.0)) return false;
      double total = 0.0;
      if (!curve.GetLength(ref total) || !(total > 0.0)) return false;

      List<double> targets = new List<double>();
      if (count > 0)
      {
        for (int i = 0; i <= count; i++) targets.Add(total * i / count);
        if (curve.IsClosed() || !bIncludeEnd) targets.RemoveAt(targets.Count - 1);
      }
      else
      {
        int n = (int)Math.Floor(total / length + 1e-9);
        if (n < 1) return false;
        for (int i = 0; i <= n; i++) targets.Add(Math.Min(i * length, total));
        if ((curve.IsClosed() || !bIncludeEnd) && Math.Abs(targets[targets.Count - 1] - total) < 1e-9 * Math.Max(1.0, total)) targets.RemoveAt(targets.Count - 1);
      }

      foreach (double s0 in targets)
      {
        double s = bReverse ? total - s0 : s0;
        double t = 0.0;
        if (!curve.GetNormalizedArcLengthPoint(s / total, ref t)) return false;
        points.Append(curve.PointAt(t));
        parameters.m_a.Add(t);
      }
      return true;
    }

    // Least-squares plane through the points. Returns 0, or -1 when the points don't fix a plane
    // (fewer than three, or all on a line). The box holds the points in plane coordinates.
    public static int RhinoFitPlaneToPoints(ArrayOn3dPoint points, ref OnPlane plane, ref OnBoundingBox box)
    {
      return FitPlane(points == null ? null : new List<On3dPoint>(points), ref plane, ref box);
    }

    public static int RhinoFitPlaneToPoints(IOn3dPointArray points, ref OnPlane plane, ref OnBoundingBox box)
    {
      return FitPlane(points == null ? null : new List<On3dPoint>(points), ref plane, ref box);
    }

    // Approximates the curve by a polyline whose segments turn by at most angle_tolerance.
    public static void RhinoConvertCurveToPolyline(OnNurbsCurve curve, int min_cv_count, int max_cv_count, double angle_tolerance, double tolerance_a, int flag_a, double tolerance_b, double tolerance_c, int flag_b, OnPolylineCurve polyline)
    {
      // The minimum and maximum control-point counts, the three other tolerances and both flags
      // are ignored in this stub, unlike the SDK, which honours them. Only angle_tolerance shapes
      // the polyline, and it becomes π/10 when it is not positive.
      if (curve == null || polyline == null) return;
      OnInterval dom = curve.Domain();
      if (angle_tolerance <= 0.0) angle_tolerance = Math.PI / 10.0;
      OnPolyline pl = new OnPolyline();
      pl.Append(curve.PointAt(dom.Min()));
      Subdivide(curve, dom.Min(), dom.Max(), angle_tolerance, 0, pl);
      polyline.m_pline = pl;
    }

    // Joins curves whose ends meet (within tol) into chains; the chains go to output.
    public static bool RhinoMergeCurves(OnCurve[] input, ref OnCurve[] output)
    {
      return RhinoMergeCurves(input, ref output, RhinoApp().ActiveDoc().AbsoluteTolerance(), false);
    }

    public static bool RhinoMergeCurves(OnCurve[] input, ref OnCurve[] output, double tolerance, bool bPreserveDirection)
    {
      output = null;
      if (input == null || input.Length == 0) return false;
      List<OnCurve> left = new List<OnCurve>();
      foreach (OnCurve c in input) if (c != null) left.Add(c.DuplicateCurve());
      if (left.Count == 0) return false;

      List<OnCurve> chains = new List<OnCurve>();
      while (left.Count > 0)
      {
        List<OnCurve> chain = new List<OnCurve>();
        chain.Add(left[0]);
        left.RemoveAt(0);
        bool grown = true;
        while (grown && !ChainClosed(chain, tolerance))
        {
          grown = false;
          for (int i = 0; i < left.Count; i++)
          {
            OnCurve c = left[i];
            On3dPoint head = chain[0].PointAtStart(), tail = chain[chain.Count - 1].PointAtEnd();
            if (c.PointAtStart().DistanceTo(tail) <= tolerance) chain.Add(c);
            else if (!bPreserveDirection && c.PointAtEnd().DistanceTo(tail) <= tolerance) { c.Reverse(); chain.Add(c); }
            else if (c.PointAtEnd().DistanceTo(head) <= tolerance) chain.Insert(0, c);
            else if (!bPreserveDirection && c.PointAtStart().DistanceTo(head) <= tolerance) { c.Reverse(); chain.Insert(0, c); }
            else continue;
            left.RemoveAt(i);
            grown = true;
            break;
          }
        }
        if (chain.Count == 1) { chains.Add(chain[0]); continue; }
        OnPolyCurve poly = new OnPolyCurve();
        foreach (OnCurve c in chain) poly.Append(c);
        chains.Add(poly);
      }
      output = chains.ToArray();
      return true;
    }

    // Frames perpendicular to the curve at the parameters (z = tangent), turned along the curve
    // without twist (rotation-minimizing); the first x-axis follows start_dir when it is set.
    public static bool RhinoGet1RailFrames(IOnCurve curve, double[] parameters, IOn3dVector start_dir, ref OnPlane[] planes)
    {
      planes = null;
      if (curve == null || parameters == null || parameters.Length == 0) return false;
      OnPlane[] result = new OnPlane[parameters.Length];
      On3dPoint prev_p = null;
      On3dVector prev_t = null, prev_x = null;
      for (int i = 0; i < parameters.Length; i++)
      {
        On3dPoint p = curve.PointAt(parameters[i]);
        On3dVector t = Unit(curve.TangentAt(parameters[i]));
        if (t == null) return false;
        On3dVector x;
        if (i == 0)
        {
          x = null;
          if (start_dir != null && Math.Abs(start_dir.x) < 1e300 && Math.Abs(start_dir.y) < 1e300 && Math.Abs(start_dir.z) < 1e300)
            x = Unit(Sub(start_dir, Scale(t, Dot(start_dir, t))));
          if (x == null) x = Unit(Cross(Math.Abs(t.z) < 0.9 ? new On3dVector(0, 0, 1) : new On3dVector(1, 0, 0), t));
        }
        else
        {
          // Double reflection (rotation-minimizing frame).
          On3dVector v1 = p - prev_p;
          double c1 = Dot(v1, v1);
          On3dVector x_l = prev_x, t_l = prev_t;
          if (c1 > 0.0)
          {
            x_l = Sub(prev_x, Scale(v1, 2.0 / c1 * Dot(v1, prev_x)));
            t_l = Sub(prev_t, Scale(v1, 2.0 / c1 * Dot(v1, prev_t)));
          }
          On3dVector v2 = Sub(t, t_l);
          double c2 = Dot(v2, v2);
          x = c2 > 0.0 ? Sub(x_l, Scale(v2, 2.0 / c2 * Dot(v2, x_l))) : x_l;
          x = Unit(Sub(x, Scale(t, Dot(x, t))));
          if (x == null) return false;
        }
        result[i] = new OnPlane(p, x, Cross(t, x));
        prev_p = p;
        prev_t = t;
        prev_x = x;
      }
      planes = result;
      return true;
    }

    // Surface with the given control points (point_count = {u count, v count}; the points run
    // along v first), of the given degrees.
    public static OnNurbsSurface RhinoSrfControlPtGrid(int[] point_count, int[] degree, IOn3dPointArray points)
    {
      if (point_count == null || degree == null || points == null || point_count.Length < 2 || degree.Length < 2) return null;
      int nu = point_count[0], nv = point_count[1];
      if (nu < 2 || nv < 2 || points.Count() != nu * nv) return null;
      int du = Math.Max(1, Math.Min(degree[0], nu - 1)), dv = Math.Max(1, Math.Min(degree[1], nv - 1));
      OnNurbsSurface srf = new OnNurbsSurface();
      srf.Create(du + 1, dv + 1, nu, nv);
      for (int i = 0; i < nu; i++)
        for (int j = 0; j < nv; j++)
          srf.SetCVPoint(i, j, GV.Of(points[i * nv + j]), 1.0);
      SetClampedKnots(srf, 0, du, nu);
      SetClampedKnots(srf, 1, dv, nv);
      return srf;
    }

    // One bilinear face through 4 corners (in order around the face), or 3 (the last side
    // collapses to the first corner).
    public static OnBrep RhinoCreate1FaceBrepFromPoints(On3dPoint[] corners)
    {
      if (corners == null || corners.Length < 3 || corners.Length > 4) return null;
      foreach (On3dPoint p in corners) if (p == null) return null;
      OnNurbsSurface srf = new OnNurbsSurface();
      srf.Create(2, 2, 2, 2);
      srf.m_knot[0] = new double[] { 0.0, 1.0 };
      srf.m_knot[1] = new double[] { 0.0, 1.0 };
      srf.SetCVPoint(0, 0, GV.Of(corners[0]), 1.0);
      srf.SetCVPoint(1, 0, GV.Of(corners[1]), 1.0);
      srf.SetCVPoint(1, 1, GV.Of(corners[2]), 1.0);
      srf.SetCVPoint(0, 1, GV.Of(corners.Length == 4 ? corners[3] : corners[0]), 1.0);
      return srf.BrepForm();
    }

    // ------------------------------------------------------------ the CAD kernel's: "failed"

    public static bool RhinoSdkLoftSurface(MArgsRhinoLoft args, ref OnNurbsSurface[] surfaces) { surfaces = null; return false; }
    /// <summary>
    /// This stub always fails, unlike the SDK, which sweeps the shape curves along the rail.
    /// </summary>
    public static bool RhinoSweep1(MArgsRhinoSweep1 args, ref OnBrep[] breps) { breps = null; return false; }
    /// <summary>
    /// This stub always fails, unlike the SDK, which sweeps the shape curves along both rails.
    /// </summary>
    public static bool RhinoSweep2(MArgsRhinoSweep2 args, ref OnBrep[] breps) { breps = null; return false; }
    // Straight extrusion: the sum surface of the curve and the direction; to a point: the ruled
    // surface from the curve to the curve's NURBS form with every control point moved onto the tip.
    public static OnSurface RhinoExtrudeCurveStraight(IOnCurve curve, IOn3dVector direction)
    {
      OnSumSurface s = new OnSumSurface();
      if (curve == null || direction == null) return null;
      GV p = GV.Of(curve.PointAtStart());
      return s.Create(curve, new OnLineCurve(p.Pt(), (p + GV.Of(direction)).Pt())) ? s : null;
    }
    public static OnSurface RhinoExtrudeCurveToPoint(IOnCurve curve, IOn3dPoint point)
    {
      OnNurbsCurve tip = curve == null || point == null ? null : curve.NurbsCurve();
      if (tip == null) return null;
      double[] q = { point.x, point.y, point.z };
      for (int i = 0; i < tip.m_cv_count; i++) for (int k = 0; k < 3; k++) tip.m_cv[i * 4 + k] = q[k] * tip.m_cv[i * 4 + 3];
      OnNurbsSurface s = new OnNurbsSurface();
      return s.CreateRuledSurface(curve, tip) == 1 ? s : null;
    }
    /// <summary>
    /// This stub gives null, unlike the SDK, which revolves the curve about the axis through the
    /// angle interval.
    /// </summary>
    public static OnSurface RhinoRevolve(IOnCurve curve, IOnLine axis, IOnInterval angle) { return null; }
    /// <summary>
    /// This stub leaves the surface untouched, unlike the SDK, which fills it with the profile
    /// revolved along the rail.
    /// </summary>
    public static void RhinoRailRevolve(IOnCurve profile, IOnCurve rail, IOnLine axis, bool bScaleHeight, OnNurbsSurface surface) { }
    /// <summary>
    /// This stub gives null, unlike the SDK, which joins the breps that meet within the tolerance.
    /// </summary>
    public static OnBrep RhinoJoinBreps(OnBrep[] breps, double tolerance) { return null; }
    public static OnBrep RhinoRetrimSurface(IOnBrepFace face, IOnSurface surface) { return null; }
    /// <summary>
    /// This stub always fails, unlike the SDK, which makes planar breps from closed planar curves.
    /// </summary>
    public static bool RhinoMakePlanarBreps(IOnCurve[] curves, ref OnBrep[] breps) { breps = null; return false; }
    public static void RhPlanarRegionBoolean(OnBrep[] regions, IOnPlane plane, double tolerance, ref OnBrep[] result) { result = null; }
    /// <summary>
    /// This stub gives null, unlike the SDK, which fits a surface through the point grid.
    /// </summary>
    public static OnNurbsSurface RhinoSrfPtGrid(int[] point_count, int[] degree, bool[] bClosed, IOn3dPointArray points) { return null; }
    /// <summary>
    /// This stub gives null, unlike the SDK, which interpolates a curve through the points.
    /// </summary>
    public static OnNurbsCurve RhinoInterpCurve(int degree, IOn3dPointArray points, IOn3dVector start_tangent, IOn3dVector end_tangent, int knot_style) { return null; }
    public static OnCurve RhinoInterpolatePointsOnSurface(IOnSurface surface, ArrayOn2dPoint points, int closed, double tolerance, int knot_style) { return null; }

    /// <summary>
    /// This stub always fails, unlike the SDK, which returns the overlap curves and intersection
    /// points.
    /// </summary>
    public static bool RhinoCurveBrepIntersect(IOnCurve curve, IOnBrep brep, double tolerance, out OnCurve[] curves, out On3dPointArray points)
    {
      curves = null;
      points = null;
      return false;
    }

    // Closest point over the brep's (untrimmed) faces.
    public static bool RhinoBrepClosestPoint(IOnBrep brep, IOn3dPoint point, OnCOMPONENT_INDEX ci, ref double u, ref double v, On3dPoint closest_point)
    {
      // ci is never written in this stub, while the SDK reports the nearest brep component in it.
      // Trims are not consulted, so the point found may lie on a trimmed-away part of a face.
      double best = double.MaxValue;
      if (brep == null || point == null) return false;
      foreach (OnBrepFace f in brep.m_F)
      {
        double a = 0, b = 0;
        if (!f.GetClosestPoint(point, ref a, ref b) || f.PointAt(a, b).DistanceTo(point) >= best) continue;
        best = f.PointAt(a, b).DistanceTo(point); u = a; v = b;
        if (closest_point != null) GV.Of(f.PointAt(a, b)).CopyTo(closest_point);
      }
      return best < double.MaxValue;
    }
    /// <summary>
    /// This stub always answers false, unlike the SDK, which tests whether the point is inside the
    /// brep.
    /// </summary>
    public static bool RhinoIsPointInBrep(IOnBrep brep, IOn3dPoint point, double tolerance, bool bStrictlyIn) { return false; }
    /// <summary>
    /// This stub always answers false, unlike the SDK, which tests the face at (u, v), with trims
    /// when asked.
    /// </summary>
    public static bool RhinoIsPointOnFace(IOnBrepFace face, double tolerance, bool bCheckTrim, double u, double v) { return false; }
    // 0 = outside, 1 = inside, 2 = on the curve (within tolerance): crossings of a ray from the point
    // with 512 chords of the curve, in the plane's coordinates.
    public static int RhinoPointInPlanarClosedCurve(IOn3dPoint point, IOnCurve curve, IOnPlane plane, double tolerance)
    {
      double px = 0, py = 0, ax = 0, ay = 0, bx = 0, by = 0, t0 = curve.Domain().Min(), t1 = curve.Domain().Max();
      if (!plane.ClosestPointTo(point, ref px, ref py) || !plane.ClosestPointTo(curve.PointAt(t0), ref ax, ref ay)) return 0;
      bool inside = false;
      for (int i = 1; i <= 512; i++, ax = bx, ay = by)
      {
        plane.ClosestPointTo(curve.PointAt(i == 512 ? t0 : t0 + i * (t1 - t0) / 512), ref bx, ref by);
        double dx = bx - ax, dy = by - ay, l2 = dx * dx + dy * dy;
        double u = l2 > 0 ? Math.Max(0, Math.Min(1, ((px - ax) * dx + (py - ay) * dy) / l2)) : 0;
        if (Math.Sqrt(Math.Pow(ax + u * dx - px, 2) + Math.Pow(ay + u * dy - py, 2)) <= tolerance) return 2;
        if ((ay > py) != (by > py) && px < ax + (py - ay) * dx / dy) inside = !inside;
      }
      return inside ? 1 : 0;
    }

    /// <summary>
    /// This stub always fails, unlike the SDK, which offsets the curve by the distance.
    /// </summary>
    public static bool RhinoOffsetCurve(IOnCurve curve, IOn3dVector normal, IOn3dPoint origin, double distance, out OnCurve[] curves, double tolerance, double angle_tolerance, int corner_style)
    {
      curves = null;
      return false;
    }

    /// <summary>
    /// This stub always fails, unlike the SDK, which projects the curves onto the breps along the
    /// direction.
    /// </summary>
    public static bool RhinoProjectCurvesToBreps(IOnBrep[] breps, IOnCurve[] curves, IOn3dVector direction, out OnCurve[] output, out Arrayint curve_indices, out Arrayint brep_indices, double tolerance)
    {
      output = null;
      curve_indices = null;
      brep_indices = null;
      return false;
    }

    // ------------------------------------------------------------ arc / box / circle getters

    // The arc getter is not offered at the command line: cancel.
    public static IRhinoCommand.result RhinoGetArc(MArgsRhinoGetArc args, OnArc arc) { return IRhinoCommand.result.cancel; }

    // Center point, then radius; the circle lies parallel to world XY.
    public static IRhinoCommand.result RhinoGetCircle(MArgsRhinoGetCircle args, OnCircle circle)
    {
      // The args settings are ignored in this stub. Only a typed centre and radius are asked for,
      // and a radius that is not positive cancels, while the SDK getter lets the user draw the
      // circle interactively with its options.
      MRhinoGetPoint gp = new MRhinoGetPoint();
      gp.SetCommandPrompt("Center of circle (x,y,z)");
      IRhinoGet.result rc = gp.GetPoint();
      if (rc != IRhinoGet.result.point) return rc == IRhinoGet.result.nothing ? IRhinoCommand.result.nothing : IRhinoCommand.result.cancel;
      MRhinoGetNumber gn = new MRhinoGetNumber();
      gn.SetCommandPrompt("Radius");
      rc = gn.GetNumber();
      if (rc != IRhinoGet.result.number || !(gn.Number() > 0.0)) return IRhinoCommand.result.cancel;
      circle.plane = new OnPlane(gp.Point(), new On3dVector(1, 0, 0), new On3dVector(0, 1, 0));
      circle.radius = gn.Number();
      return IRhinoCommand.result.success;
    }

    // Two opposite corners of a world-aligned box; corners come back in the order
    // bottom 0..3 (counter-clockwise), top 4..7.
    public static IRhinoCommand.result RhinoGetBox(MArgsRhinoGetBox args, ref On3dPoint[] corners)
    {
      // The args settings (three-point, centre and vertical modes) are ignored in this stub. Only
      // two typed corners are taken, while the SDK getter draws the box interactively.
      On3dPoint[] pts = new On3dPoint[2];
      for (int i = 0; i < 2; i++)
      {
        MRhinoGetPoint gp = new MRhinoGetPoint();
        gp.SetCommandPrompt(i == 0 ? "First corner of box (x,y,z)" : "Opposite corner of box (x,y,z)");
        IRhinoGet.result rc = gp.GetPoint();
        if (rc != IRhinoGet.result.point) return rc == IRhinoGet.result.nothing ? IRhinoCommand.result.nothing : IRhinoCommand.result.cancel;
        pts[i] = gp.Point();
      }
      double x0 = Math.Min(pts[0].x, pts[1].x), x1 = Math.Max(pts[0].x, pts[1].x);
      double y0 = Math.Min(pts[0].y, pts[1].y), y1 = Math.Max(pts[0].y, pts[1].y);
      double z0 = Math.Min(pts[0].z, pts[1].z), z1 = Math.Max(pts[0].z, pts[1].z);
      corners = new On3dPoint[]
      {
        new On3dPoint(x0, y0, z0), new On3dPoint(x1, y0, z0), new On3dPoint(x1, y1, z0), new On3dPoint(x0, y1, z0),
        new On3dPoint(x0, y0, z1), new On3dPoint(x1, y0, z1), new On3dPoint(x1, y1, z1), new On3dPoint(x0, y1, z1)
      };
      return IRhinoCommand.result.success;
    }

    // ------------------------------------------------------------ helpers

    private static void Subdivide(IOnCurve curve, double t0, double t1, double angle_tolerance, int depth, OnPolyline pl)
    {
      double tm = 0.5 * (t0 + t1);
      On3dVector a = Unit(curve.TangentAt(t0)), b = Unit(curve.TangentAt(t1)), m = Unit(curve.TangentAt(tm));
      bool flat = depth >= 10 || a == null || b == null || m == null ||
                  (Angle(a, m) <= angle_tolerance && Angle(m, b) <= angle_tolerance && (depth >= 2 || Angle(a, b) <= angle_tolerance));
      if (flat)
      {
        pl.Append(curve.PointAt(t1));
        return;
      }
      Subdivide(curve, t0, tm, angle_tolerance, depth + 1, pl);
      Subdivide(curve, tm, t1, angle_tolerance, depth + 1, pl);
    }

    private static bool ChainClosed(List<OnCurve> chain, double tolerance)
    {
      return chain[0].PointAtStart().DistanceTo(chain[chain.Count - 1].PointAtEnd()) <= tolerance &&
             (chain.Count > 1 || chain[0].IsClosed());
    }

    private static int FitPlane(List<On3dPoint> pts, ref OnPlane plane, ref OnBoundingBox box)
    {
      if (pts == null || pts.Count < 3) return -1;
      double cx = 0, cy = 0, cz = 0;
      foreach (On3dPoint p in pts) { cx += p.x; cy += p.y; cz += p.z; }
      cx /= pts.Count; cy /= pts.Count; cz /= pts.Count;
      double[,] a = new double[3, 3];
      foreach (On3dPoint p in pts)
      {
        double[] d = { p.x - cx, p.y - cy, p.z - cz };
        for (int i = 0; i < 3; i++)
          for (int j = 0; j < 3; j++) a[i, j] += d[i] * d[j];
      }
      double[] ev;
      double[,] vec;
      Jacobi(a, out ev, out vec);
      int[] order = { 0, 1, 2 };
      Array.Sort((double[])ev.Clone(), order);
      // order[2] = largest spread (x-axis), order[0] = smallest (normal).
      double scale = Math.Max(ev[order[2]], 1e-300);
      if (ev[order[1]] <= 1e-12 * scale) return -1;
      On3dVector x = new On3dVector(vec[0, order[2]], vec[1, order[2]], vec[2, order[2]]);
      On3dVector z = new On3dVector(vec[0, order[0]], vec[1, order[0]], vec[2, order[0]]);
      x = Unit(x);
      z = Unit(z);
      if (x == null || z == null) return -1;
      On3dVector y = Cross(z, x);
      On3dPoint origin = new On3dPoint(cx, cy, cz);
      plane = new OnPlane(origin, x, y);
      OnBoundingBox bb = new OnBoundingBox();
      bool first = true;
      foreach (On3dPoint p in pts)
      {
        On3dVector d = p - origin;
        bb.Set(new On3dPoint(Dot(d, x), Dot(d, y), Dot(d, z)), !first);
        first = false;
      }
      box = bb;
      return 0;
    }

    // Eigenvalues/vectors of a symmetric 3x3 matrix (columns of vec).
    private static void Jacobi(double[,] a, out double[] ev, out double[,] vec)
    {
      vec = new double[3, 3];
      for (int i = 0; i < 3; i++) vec[i, i] = 1.0;
      for (int sweep = 0; sweep < 50; sweep++)
      {
        double off = Math.Abs(a[0, 1]) + Math.Abs(a[0, 2]) + Math.Abs(a[1, 2]);
        if (off < 1e-300) break;
        for (int p = 0; p < 2; p++)
          for (int q = p + 1; q < 3; q++)
          {
            if (Math.Abs(a[p, q]) < 1e-300) continue;
            double theta = (a[q, q] - a[p, p]) / (2.0 * a[p, q]);
            double t = Math.Sign(theta) / (Math.Abs(theta) + Math.Sqrt(theta * theta + 1.0));
            if (theta == 0.0) t = 1.0;
            double c = 1.0 / Math.Sqrt(t * t + 1.0), s = t * c;
            for (int k = 0; k < 3; k++)
            {
              double akp = a[k, p], akq = a[k, q];
              a[k, p] = c * akp - s * akq;
              a[k, q] = s * akp + c * akq;
            }
            for (int k = 0; k < 3; k++)
            {
              double apk = a[p, k], aqk = a[q, k];
              a[p, k] = c * apk - s * aqk;
              a[q, k] = s * apk + c * aqk;
            }
            for (int k = 0; k < 3; k++)
            {
              double vkp = vec[k, p], vkq = vec[k, q];
              vec[k, p] = c * vkp - s * vkq;
              vec[k, q] = s * vkp + c * vkq;
            }
          }
      }
      ev = new double[] { a[0, 0], a[1, 1], a[2, 2] };
    }

    private static void SetClampedKnots(OnNurbsSurface srf, int dir, int degree, int cv_count)
    {
      int knot_count = cv_count + degree - 1;
      int spans = cv_count - degree;
      for (int i = 0; i < knot_count; i++)
      {
        int k = i - (degree - 1);
        srf.m_knot[dir][i] = Math.Max(0, Math.Min(spans, k));
      }
    }

    private static double Dot(IOn3dVector a, IOn3dVector b) { return a.x * b.x + a.y * b.y + a.z * b.z; }
    private static On3dVector Cross(IOn3dVector a, IOn3dVector b) { return new On3dVector(a.y * b.z - a.z * b.y, a.z * b.x - a.x * b.z, a.x * b.y - a.y * b.x); }
    private static On3dVector Sub(IOn3dVector a, IOn3dVector b) { return new On3dVector(a.x - b.x, a.y - b.y, a.z - b.z); }
    private static On3dVector Scale(IOn3dVector a, double s) { return new On3dVector(a.x * s, a.y * s, a.z * s); }
    private static double Angle(IOn3dVector a, IOn3dVector b) { return Math.Acos(Math.Max(-1.0, Math.Min(1.0, Dot(a, b)))); }
    private static On3dVector Unit(IOn3dVector v)
    {
      if (v == null) return null;
      double l = Math.Sqrt(Dot(v, v));
      return l > 1e-300 && !double.IsNaN(l) ? Scale(v, 1.0 / l) : null;
    }
  }
}
