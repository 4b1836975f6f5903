// Stand-in for the CAD host SDK's geometry library (RMA.OpenNURBS): curves (the curve base with its
// evaluation, length, closest point, frames, discontinuities and tests; line, arc, polyline and poly curves).
// Written from the plug-in's call sites and computed for real. Curve/curve and curve/surface intersections
// are found by sampling and refining (no kernel). ChangeClosedCurveSeam answers failure for closed poly curves and
// closed polylines (it works on closed NURBS curves and circles).
using System;
using System.Collections.Generic;

namespace RMA.OpenNURBS
{
  public abstract partial class IOnCurve : IOnGeometry
  {
    // ---------------------------------------------------------------- what each kind provides
    internal abstract void Dom(out double t0, out double t1);
    /// <summary>Point and derivatives up to nd (nd &lt;= 2).</summary>
    internal abstract GV[] Ev(double t, int nd);
    internal abstract OnNurbsCurve ToNurbs();
    public abstract OnCurve DuplicateCurve();
    /// <summary>Interior parameters where the curve may kink (all = every span break).</summary>
    internal virtual List<double> Breaks(bool all) { return new List<double>(); }
    internal virtual IEnumerable<GV> Hull() { foreach (double t in Samples(8)) yield return Es(t, 0)[0]; }
    public virtual bool IsValid() { double a, b; Dom(out a, out b); return b > a; }

    // ---------------------------------------------------------------- evaluation
    public OnInterval Domain() { double a, b; Dom(out a, out b); return new OnInterval(a, b); }
    internal double T0 { get { double a, b; Dom(out a, out b); return a; } }
    internal double T1 { get { double a, b; Dom(out a, out b); return b; } }
    /// <summary>Evaluation that answers NaN points instead of throwing on an invalid curve.</summary>
    internal GV[] Es(double t, int nd)
    {
      try { return Ev(t, nd); }
      catch (Exception) { GV[] r = new GV[nd + 1]; for (int i = 0; i <= nd; i++) r[i] = new GV(double.NaN, double.NaN, double.NaN); return r; }
    }
    public On3dPoint PointAt(double t) { return Es(t, 0)[0].Pt(); }
    public On3dPoint PointAtStart() { return PointAt(T0); }
    public On3dPoint PointAtEnd() { return PointAt(T1); }

    internal GV Tan(double t)
    {
      GV[] e = Es(t, 2);
      if (e[1].Length > 1e-300) return e[1].Unit();
      return e[2].Unit();
    }
    public On3dVector TangentAt(double t) { return Tan(t).Vec(); }

    public On3dVector CurvatureAt(double t)
    {
      GV[] e = Es(t, 2);
      double l2 = GV.Dot(e[1], e[1]);
      if (l2 <= 1e-300) return new On3dVector(0, 0, 0);
      GV T = e[1].Unit();
      return ((e[2] - T * GV.Dot(e[2], T)) * (1.0 / l2)).Vec();
    }

    public bool FrameAt(double t, ref OnPlane plane)
    {
      GV[] e = Es(t, 2);
      GV T = e[1].Unit();
      if (T.Length == 0) return false;
      GV K = e[2] - T * GV.Dot(e[2], T);
      if (K.Length < 1e-12 * Math.Max(1.0, e[2].Length))
        K = GV.Cross(Math.Abs(T.Z) < 0.9 ? new GV(0, 0, 1) : new GV(1, 0, 0), T);
      GPlane f;
      if (!GPlane.Frame(e[0], T, K, out f)) return false;
      if (plane == null) plane = new OnPlane();
      f.CopyTo(plane);
      return true;
    }

    public int SpanCount() { return Breaks(true).Count + 1; }

    /// <summary>Parameters: every span cut into n equal parts, ends included.</summary>
    internal List<double> Samples(int n)
    {
      List<double> s = new List<double>();
      List<double> b = Breaks(true);
      b.Insert(0, T0); b.Add(T1);
      for (int i = 0; i + 1 < b.Count; i++)
        for (int k = 0; k < n; k++) s.Add(b[i] + (b[i + 1] - b[i]) * k / n);
      s.Add(T1);
      return s;
    }

    /// <summary>
    /// The box comes from Hull(). Curves that do not override it, arc curves among them, give
    /// sampled points there, so the box can fall short of the curve between samples; in OpenNURBS
    /// the box contains the curve.
    /// </summary>
    public override OnBoundingBox BoundingBox() { return G.Box(Hull()); }
    public bool GetTightBoundingBox(OnBoundingBox bbox)
    {
      List<GV> l = new List<GV>();
      // Only points at 32 samples per span are boxed, so the result can fall short of the curve
      // between samples, whereas the OpenNURBS tight box contains the curve.
      if (IsValid()) foreach (double t in Samples(32)) l.Add(Ev(t, 0)[0]);
      G.CopyBox(G.Box(l), bbox);
      return l.Count > 0;
    }
    public override IOn.object_type ObjectType() { return IOn.object_type.curve_object; }

    public bool IsKindOf(object class_id)
    {
      Type t = class_id as Type;
      return t != null && t.IsInstanceOfType(this);
    }

    // ---------------------------------------------------------------- length
    internal double Len(double a, double b)
    {
      if (b < a) { double x = a; a = b; b = x; }
      List<double> br = Breaks(true);
      br.Insert(0, T0); br.Add(T1);
      double s = 0;
      for (int i = 0; i + 1 < br.Count; i++)
      {
        double u = Math.Max(a, br[i]), v = Math.Min(b, br[i + 1]);
        if (!(v > u)) continue;
        // Halved until within 1e-13 of the span's length, and no finer than a tenth of the rounding of its points
        // (2.2e-16 of their distance from the origin), which bounds the work far out.
        Func<double, double> f = t => Ev(t, 1)[1].Length;
        double w = G.Gauss(f, u, v);
        s += G.Integrate(f, u, v, w, 1e-13 * w + 2.2e-17 * Ev(u, 0)[0].Length, 30);
      }
      return s;
    }

    /// <summary>Parameter where the length measured from a reaches s.</summary>
    internal double AtLength(double a, double s)
    {
      List<double> ts = Samples(2);
      double acc = 0, prev = a;
      foreach (double t in ts)
      {
        if (t <= a) continue;
        double l = Len(prev, t);
        if (acc + l >= s)
        {
          double lo = prev, hi = t, x = prev + (t - prev) * (l > 0 ? (s - acc) / l : 0);
          for (int it = 0; it < 40; it++)
          {
            double f = acc + Len(prev, x) - s;
            if (Math.Abs(f) < 1e-12 * Math.Max(1.0, s)) break;
            if (f > 0) hi = x; else lo = x;
            double d = Ev(x, 1)[1].Length;
            double nx = d > 0 ? x - f / d : 0.5 * (lo + hi);
            x = (nx > lo && nx < hi) ? nx : 0.5 * (lo + hi);
          }
          return x;
        }
        acc += l; prev = t;
      }
      return T1;
    }

    public bool GetLength(ref double length)
    {
      if (!IsValid()) return false;
      length = Len(T0, T1);
      return true;
    }
    public bool GetLength(ref double length, double fractional_tolerance, IOnInterval sub_domain)
    {
      // fractional_tolerance is ignored in this stub; the length is always integrated to the fixed
      // accuracy of Len.
      if (!IsValid()) return false;
      if (sub_domain == null) return GetLength(ref length);
      length = Len(Math.Max(T0, G.Min(sub_domain)), Math.Min(T1, G.Max(sub_domain)));
      return true;
    }

    public bool GetNormalizedArcLengthPoint(double s, ref double t)
    {
      if (!IsValid()) return false;
      double L = Len(T0, T1);
      if (s <= 0) { t = T0; return true; }
      if (s >= 1) { t = T1; return true; }
      t = AtLength(T0, s * L);
      return true;
    }

    // ---------------------------------------------------------------- closest point
    internal double Closest(GV P, double a, double b)
    {
      List<double> sp = Breaks(true);
      sp.Insert(0, T0); sp.Add(T1);
      double best = a, bd = GV.Dist(Ev(a, 0)[0], P);
      // Each span's part of a..b on its own (a short span's samples lie closer together than a long one's), sampled 16
      // times a span, its ends included: each sample no farther than its neighbours brackets a search with them.
      for (int i = 0; i + 1 < sp.Count; i++)
      {
        double lo = Math.Max(a, sp[i]), hi = Math.Min(b, sp[i + 1]);
        if (!(hi > lo)) continue;
        List<double> s = new List<double> { lo }, d = new List<double>();
        for (int k = 1; k < 16; k++) { double t = sp[i] + (sp[i + 1] - sp[i]) * k / 16; if (t > lo && t < hi) s.Add(t); }
        s.Add(hi);
        foreach (double t in s) d.Add(GV.Dist(Ev(t, 0)[0], P));
        for (int k = 0; k < s.Count; k++)
        {
          if (k > 0 && d[k - 1] < d[k] || k + 1 < s.Count && d[k + 1] < d[k]) continue;
          if (d[k] < bd) { bd = d[k]; best = s[k]; }
          // A Newton search kept in the bracket, from the sample, or from the bracket's middle where the sample is the
          // part's end (evaluated there, the derivative can be the next span's).
          double l = s[Math.Max(0, k - 1)], h = s[Math.Min(s.Count - 1, k + 1)], x = k == 0 || k == s.Count - 1 ? 0.5 * (l + h) : s[k];
          for (int it = 0; it < 30; it++)
          {
            GV[] e = Ev(x, 2);
            GV r = e[0] - P;
            double f = GV.Dot(e[1], r), df = GV.Dot(e[2], r) + GV.Dot(e[1], e[1]);
            if (df <= 0) break;
            double nx = Math.Min(h, Math.Max(l, x - f / df));
            if (Math.Abs(nx - x) <= 1e-15 * Math.Max(1.0, Math.Abs(x))) { x = nx; break; }
            x = nx;
          }
          double dx = GV.Dist(Ev(x, 0)[0], P);
          if (dx < bd) { bd = dx; best = x; }
        }
      }
      return best;
    }

    public bool GetClosestPoint(IOn3dPoint point, ref double t)
    {
      if (point == null || !IsValid()) return false;
      t = Closest(GV.Of(point), T0, T1);
      return true;
    }

    // ---------------------------------------------------------------- shape tests
    internal double Scale() { double s = 0; GV o = Ev(T0, 0)[0]; foreach (GV p in Hull()) s = Math.Max(s, GV.Dist(p, o)); return s; }
    internal double Tol() { return 1e-9 * Math.Max(1.0, Scale()); }

    public bool IsClosed()
    {
      if (!IsValid()) return false;
      GV a = Ev(T0, 0)[0], b = Ev(T1, 0)[0];
      if (GV.Dist(a, b) > Tol()) return false;
      return !IsLinear();
    }
    public virtual bool IsPeriodic() { return false; }

    public bool IsLinear() { return IsLinear(0); }
    internal bool IsLinear(double tolerance)
    {
      if (!IsValid()) return false;
      double tol = tolerance > 0 ? tolerance : Tol();
      GV a = Ev(T0, 0)[0], b = Ev(T1, 0)[0], d = b - a;
      if (d.Length <= tol) return false;
      GV u = d.Unit();
      foreach (double t in Samples(4))
      {
        GV r = Ev(t, 0)[0] - a;
        if ((r - u * GV.Dot(r, u)).Length > tol) return false;
      }
      return true;
    }

    /// <summary>Point count when the curve is a polyline (2 for a line), else 0.</summary>
    public virtual int IsPolyline() { return IsLinear() ? 2 : 0; }

    public bool IsPlanar() { return IsPlanar(null, 0); }
    public bool IsPlanar(OnPlane plane) { return IsPlanar(plane, 0); }
    internal bool IsPlanar(OnPlane plane, double tolerance)
    {
      if (!IsValid()) return false;
      double tol = tolerance > 0 ? tolerance : Tol();
      List<GV> pts = new List<GV>();
      foreach (double t in Samples(8)) pts.Add(Ev(t, 0)[0]);
      GV o = pts[0], far = o;
      foreach (GV p in pts) if (GV.Dist(p, o) > GV.Dist(far, o)) far = p;
      GV x = far - o, n = new GV();
      foreach (GV p in pts) { GV c = GV.Cross(x, p - o); if (c.Length > n.Length) n = c; }
      GPlane pl;
      if (x.Length == 0) return false;
      if (n.Length <= tol * x.Length)
      {
        GV y = GV.Cross(Math.Abs(x.Unit().Z) < 0.9 ? new GV(0, 0, 1) : new GV(1, 0, 0), x);
        GPlane.Frame(o, x, y, out pl);
      }
      else
      {
        GPlane.Frame(o, x, GV.Cross(n, x), out pl);
        foreach (GV p in pts) if (Math.Abs(GV.Dot(p - o, pl.Z)) > tol) return false;
        foreach (GV p in Hull()) if (Math.Abs(GV.Dot(p - o, pl.Z)) > Math.Max(tol, 1e-7 * x.Length) * 10) return false;
      }
      if (plane != null) pl.CopyTo(plane);
      return true;
    }

    /// <summary>Circle through start, middle and end, if every sample lies on it.</summary>
    internal bool FitArc(double tol, out GPlane pl, out double r, out double a0, out double a1)
    {
      pl = new GPlane(); r = 0; a0 = a1 = 0;
      if (!IsValid() || IsLinear()) return false;
      double tm = 0.5 * (T0 + T1);
      GV A = Ev(T0, 0)[0], B = Ev(tm, 0)[0], C = Ev(T1, 0)[0];
      if (GV.Dist(A, C) <= tol) B = Ev(T0 + (T1 - T0) / 3, 0)[0];
      if (GV.Dist(A, C) <= tol) C = Ev(T0 + 2 * (T1 - T0) / 3, 0)[0];
      GV ab = B - A, ac = C - A, n = GV.Cross(ab, ac);
      double nn = GV.Dot(n, n);
      if (nn <= 1e-300) return false;
      GV ctr = A + (GV.Cross(n, ab) * GV.Dot(ac, ac) + GV.Cross(ac, n) * GV.Dot(ab, ab)) * (0.5 / nn);
      r = GV.Dist(ctr, A);
      foreach (double t in Samples(8)) if (Math.Abs(GV.Dist(Ev(t, 0)[0], ctr) - r) > tol) return false;
      GV x = (A - ctr).Unit(), z = n.Unit();
      pl = new GPlane(ctr, x, GV.Cross(z, x), z);
      GV e = Ev(T1, 0)[0] - ctr;
      a0 = 0; a1 = Math.Atan2(GV.Dot(e, pl.Y), GV.Dot(e, pl.X));
      if (a1 <= 1e-12) a1 += 2 * Math.PI;
      if (IsClosed()) a1 = 2 * Math.PI;
      return true;
    }
    public bool IsArc() { GPlane p; double r, a, b; return FitArc(Tol(), out p, out r, out a, out b); }
    public bool IsArc(OnPlane plane, OnArc arc) { return IsArc(plane, arc, 0); }
    internal bool IsArc(OnPlane plane, OnArc arc, double tolerance)
    {
      GPlane p; double r, a, b;
      if (!FitArc(tolerance > 0 ? tolerance : Tol(), out p, out r, out a, out b)) return false;
      if (plane != null && plane.IsValid() && Math.Abs(GV.Dot(GPlane.Of(plane).Z, p.Z)) < 1 - 1e-9) return false;
      if (arc != null) { arc.plane = p.ToPlane(); arc.radius = r; arc.SetAngleIntervalRadians(new OnInterval(a, b)); }
      return true;
    }
    /// <summary>
    /// Only circles and arcs pass in this stub; OpenNURBS also recognises ellipses whose two radii
    /// differ.
    /// </summary>
    public bool IsEllipse() { return IsArc(); }

    // ---------------------------------------------------------------- discontinuities
    public bool GetNextDiscontinuity(IOn.continuity c, double t0, double t1, ref double t)
    {
      if (!(t1 > t0) || !IsValid()) return false;
      double eps = 1e-8 * Math.Max(1e-300, T1 - T0);
      foreach (double b in Breaks(false))
      {
        if (b <= t0 || b > t1) continue;
        GV[] l = Ev(b - eps, 1), r = Ev(b + eps, 1);
        // C0: a gap in position (both sides carried to b); otherwise a kink in the tangent.
        if (c == IOn.continuity.C0_continuous || c == IOn.continuity.unknown_continuity) { if (GV.Dist(l[0] + l[1] * eps, r[0] - r[1] * eps) > Tol()) { t = b; return true; } continue; }
        // Every continuity kind other than C0 and unknown is tested as a tangent kink only, so a
        // change in curvature alone is not reported, unlike the C2 and G2 tests in OpenNURBS.
        if (Kink(b)) { t = b; return true; }
      }
      if (t1 >= T1 && t0 < T1 && !(IsClosed() && c != IOn.continuity.C0_continuous)) { t = T1; return true; }
      return false;
    }

    /// <summary>True where the tangent turns at b (a break).</summary>
    internal bool Kink(double b)
    {
      double eps = 1e-8 * Math.Max(1e-300, T1 - T0);
      return GV.Dist(Ev(b - eps, 1)[1].Unit(), Ev(b + eps, 1)[1].Unit()) > 1e-6;
    }

    // ---------------------------------------------------------------- NURBS form
    public OnNurbsCurve NurbsCurve() { return NurbsCurve(null, 0, null); }
    public OnNurbsCurve NurbsCurve(OnNurbsCurve nurbs_curve) { return NurbsCurve(nurbs_curve, 0, null); }
    public OnNurbsCurve NurbsCurve(OnNurbsCurve nurbs_curve, double tolerance, IOnInterval sub_domain)
    {
      if (!IsValid()) return null;
      // A sub-domain is the curve's own: the curve is trimmed before its NURBS form is made.
      OnCurve c = DuplicateCurve();
      if (c == null || sub_domain != null && !c.Trim(sub_domain)) return null;
      OnNurbsCurve n = c.ToNurbs();
      if (n == null) return null;
      if (nurbs_curve == null) return n;
      nurbs_curve.CopyFrom(n);
      return nurbs_curve;
    }
    public int GetNurbForm(OnNurbsCurve nurbs_curve) { return NurbsCurve(nurbs_curve, 0, null) == null ? 0 : 1; }
    public int GetNurbForm(ref OnNurbsCurve nurbs_curve, double tolerance, IOnInterval sub_domain)
    {
      if (nurbs_curve == null) nurbs_curve = new OnNurbsCurve();
      return NurbsCurve(nurbs_curve, tolerance, sub_domain) == null ? 0 : 1;
    }

    // ---------------------------------------------------------------- intersections
    public void IntersectCurve(IOnCurve curveB, ArrayOnX_EVENT x) { IntersectCurve(curveB, ref x, 0); }
    public int IntersectCurve(IOnCurve curveB, ref ArrayOnX_EVENT x, double tolerance)
    {
      if (x == null) x = new ArrayOnX_EVENT();
      if (curveB == null || !IsValid() || !curveB.IsValid()) return 0;
      return Intersect.CurveCurve(this, curveB, x, tolerance > 0 ? tolerance : 0.001);
    }
    public void IntersectSurface(IOnSurface surfaceB, ArrayOnX_EVENT x, double tolerance, double overlap_tolerance, IOnInterval curve_domain)
    {
      if (x == null || surfaceB == null || !IsValid() || !surfaceB.IsValid()) return;
      double a = T0, b = T1;
      if (curve_domain != null) { a = Math.Max(a, G.Min(curve_domain)); b = Math.Min(b, G.Max(curve_domain)); }
      Intersect.CurveSurface(this, surfaceB, x, tolerance > 0 ? tolerance : Intersect.Zero(this, surfaceB), a, b);
    }
    public int IntersectSurface(IOnSurface surfaceB, ref ArrayOnX_EVENT x, double tolerance)
    {
      if (x == null) x = new ArrayOnX_EVENT();
      if (surfaceB == null || !IsValid() || !surfaceB.IsValid()) return 0;
      return Intersect.CurveSurface(this, surfaceB, x, tolerance > 0 ? tolerance : Intersect.Zero(this, surfaceB), T0, T1);
    }
  }

  public abstract partial class OnCurve : IOnCurve
  {
    public static IOnCurve ConstCast(IOnGeometry geometry) { return geometry as IOnCurve; }

    public abstract bool Transform(IOnXform xform);
    public abstract void Reverse();
    public abstract bool SetDomain(double t0, double t1);
    public virtual bool Trim(IOnInterval domain) { return false; }
    internal virtual bool SetStartPoint(GV p) { return false; }
    internal virtual bool SetEndPoint(GV p) { return false; }
    public virtual bool IsDeformable() { return false; }
    public virtual bool MakeDeformable() { return IsDeformable(); }
    public virtual bool IsMorphable() { return false; }
    public virtual bool Morph(IOnSpaceMorph morph) { return false; }
    public void ClearBoundingBox() { }
    public void Dispose() { }

    public bool Translate(IOn3dVector delta)
    {
      OnXform x = new OnXform();
      x.Translation(delta);
      return Transform(x);
    }

    /// <summary>Moves the start of a closed curve to t (closed NURBS curves only).</summary>
    public virtual bool ChangeClosedCurveSeam(double t)
    {
      // Curves without an override succeed here only for a t at an end of the domain, and then
      // change nothing; any other t fails. OpenNURBS moves the seam of any closed curve to t.
      if (!IsClosed()) return false;
      return Math.Abs(t - T0) < 1e-12 || Math.Abs(t - T1) < 1e-12;
    }
  }

  // ---------------------------------------------------------------- line curve
  public partial class OnLineCurve : OnCurve
  {
    public static readonly object m_ON_LineCurve_class_id = typeof(OnLineCurve);
    internal GV m_a, m_b;
    internal double m_t0 = 0, m_t1 = 1;

    public OnLineCurve() { }
    public OnLineCurve(IOnLine line) : this(line.from, line.to) { }
    public OnLineCurve(IOn3dPoint from, IOn3dPoint to)
    {
      m_a = GV.Of(from); m_b = GV.Of(to);
      double l = GV.Dist(m_a, m_b);
      m_t1 = l > 0 ? l : 1;
    }

    internal override void Dom(out double t0, out double t1) { t0 = m_t0; t1 = m_t1; }
    internal override GV[] Ev(double t, int nd)
    {
      double s = (t - m_t0) / (m_t1 - m_t0);
      GV[] r = new GV[nd + 1];
      r[0] = m_a + (m_b - m_a) * s;
      if (nd >= 1) r[1] = (m_b - m_a) * (1 / (m_t1 - m_t0));
      if (nd >= 2) r[2] = new GV();
      return r;
    }
    internal override IEnumerable<GV> Hull() { yield return m_a; yield return m_b; }
    public override bool IsValid() { return m_t1 > m_t0 && GV.Dist(m_a, m_b) > 0; }
    public override int IsPolyline() { return 2; }
    public override OnCurve DuplicateCurve() { return (OnCurve)MemberwiseClone(); }
    internal override OnNurbsCurve ToNurbs()
    {
      OnNurbsCurve n = new OnNurbsCurve(3, false, 2, 2);
      n.SetCVPoint(0, m_a, 1); n.SetCVPoint(1, m_b, 1);
      n.m_knot[0] = m_t0; n.m_knot[1] = m_t1;
      return n;
    }
    public override bool Transform(IOnXform xform) { m_a = m_a.XformPoint(xform); m_b = m_b.XformPoint(xform); return true; }
    public override void Reverse() { GV x = m_a; m_a = m_b; m_b = x; double t = m_t0; m_t0 = -m_t1; m_t1 = -t; }
    public override bool SetDomain(double t0, double t1) { if (!(t1 > t0)) return false; m_t0 = t0; m_t1 = t1; return true; }
    public override bool Trim(IOnInterval domain)
    {
      double a = Math.Max(m_t0, G.Min(domain)), b = Math.Min(m_t1, G.Max(domain));
      if (!(b > a)) return false;
      GV pa = Ev(a, 0)[0], pb = Ev(b, 0)[0];
      m_a = pa; m_b = pb; m_t0 = a; m_t1 = b;
      return true;
    }
    internal override bool SetStartPoint(GV p) { m_a = p; return true; }
    internal override bool SetEndPoint(GV p) { m_b = p; return true; }
    public override bool IsDeformable() { return true; }
    public override bool IsMorphable() { return true; }
    public override bool Morph(IOnSpaceMorph morph)
    {
      if (morph == null) return false;
      m_a = GV.Of(morph.MorphPoint(m_a.Pt())); m_b = GV.Of(morph.MorphPoint(m_b.Pt()));
      return true;
    }
  }

  // ---------------------------------------------------------------- arc curve
  public partial class OnArcCurve : OnCurve
  {
    public static readonly object m_ON_ArcCurve_class_id = typeof(OnArcCurve);
    internal GPlane m_plane;
    internal double m_r, m_a0, m_a1, m_t0, m_t1;

    public OnArcCurve() { }
    public OnArcCurve(IOnArc arc)
    {
      OnInterval d = arc.DomainRadians();
      Init(GPlane.Of(arc.plane), arc.radius, d.Min(), d.Max());
    }
    public OnArcCurve(IOnCircle circle) { Init(GPlane.Of(circle.plane), circle.radius, 0, 2 * Math.PI); }
    internal OnArcCurve(GPlane pl, double r, double a0, double a1) { Init(pl, r, a0, a1); }
    void Init(GPlane pl, double r, double a0, double a1) { m_plane = pl; m_r = r; m_a0 = a0; m_a1 = a1; m_t0 = a0; m_t1 = a1; }

    internal double Angle(double t) { return m_a0 + (t - m_t0) * (m_a1 - m_a0) / (m_t1 - m_t0); }
    internal override void Dom(out double t0, out double t1) { t0 = m_t0; t1 = m_t1; }
    internal override GV[] Ev(double t, int nd)
    {
      double a = Angle(t), k = (m_a1 - m_a0) / (m_t1 - m_t0), c = Math.Cos(a), s = Math.Sin(a);
      GV[] r = new GV[nd + 1];
      r[0] = m_plane.O + m_plane.X * (m_r * c) + m_plane.Y * (m_r * s);
      if (nd >= 1) r[1] = (m_plane.X * (-m_r * s) + m_plane.Y * (m_r * c)) * k;
      if (nd >= 2) r[2] = (m_plane.X * (-m_r * c) + m_plane.Y * (-m_r * s)) * (k * k);
      return r;
    }
    public override bool IsValid() { return m_r > 0 && m_t1 > m_t0 && m_a1 > m_a0 && m_a1 - m_a0 <= 2 * Math.PI + 1e-12; }
    public override bool IsPeriodic() { return m_a1 - m_a0 >= 2 * Math.PI - 1e-12; }
    public override int IsPolyline() { return 0; }
    public override OnCurve DuplicateCurve() { return (OnCurve)MemberwiseClone(); }
    internal override OnNurbsCurve ToNurbs()
    {
      OnNurbsCurve n = Conics.Arc(m_plane, m_r, m_a0, m_a1);
      n.SetDomain(m_t0, m_t1);
      return n;
    }
    public override bool Transform(IOnXform xform)
    {
      GV o = m_plane.O.XformPoint(xform), x = m_plane.X.XformVector(xform), y = m_plane.Y.XformVector(xform);
      double sx = x.Length, sy = y.Length;
      if (sx == 0 || Math.Abs(sx - sy) > 1e-9 * sx || Math.Abs(GV.Dot(x, y)) > 1e-9 * sx * sy) return false;
      GV z = GV.Cross(x, y).Unit();
      m_plane = new GPlane(o, x.Unit(), y.Unit(), z);
      m_r *= sx;
      return true;
    }
    public override void Reverse()
    {
      // Same points in the mirrored plane (y flipped), angles -a1..-a0.
      m_plane = new GPlane(m_plane.O, m_plane.X, -m_plane.Y, -m_plane.Z);
      double a0 = m_a0; m_a0 = -m_a1; m_a1 = -a0;
      double t0 = m_t0; m_t0 = -m_t1; m_t1 = -t0;
    }
    public override bool SetDomain(double t0, double t1) { if (!(t1 > t0)) return false; m_t0 = t0; m_t1 = t1; return true; }
    public override bool ChangeClosedCurveSeam(double t)
    {
      if (!IsPeriodic()) return false;
      double len = m_t1 - m_t0, a = Angle(t);
      m_a0 = a; m_a1 = a + 2 * Math.PI;
      m_t0 = t; m_t1 = t + len;
      return true;
    }
    public override bool Trim(IOnInterval domain)
    {
      double a = Math.Max(m_t0, G.Min(domain)), b = Math.Min(m_t1, G.Max(domain));
      if (!(b > a)) return false;
      double na0 = Angle(a), na1 = Angle(b);
      m_a0 = na0; m_a1 = na1; m_t0 = a; m_t1 = b;
      return true;
    }
  }

  // ---------------------------------------------------------------- polyline curve
  public abstract partial class IOnPolylineCurve : OnCurve
  {
    public OnPolyline m_pline = new OnPolyline();
  }

  public partial class OnPolylineCurve : IOnPolylineCurve
  {
    public static readonly object m_ON_PolylineCurve_class_id = typeof(OnPolylineCurve);
    internal List<double> m_t = new List<double>();

    public OnPolylineCurve() { }
    public OnPolylineCurve(IOnPolyline polyline)
    {
      for (int i = 0; i < polyline.Count(); i++) m_pline.Append(new On3dPoint(polyline[i]));
    }
    public static IOnPolylineCurve ConstCast(IOnCurve curve) { return curve as IOnPolylineCurve; }

    internal int N { get { return m_pline.Count(); } }
    internal GV P(int i) { return GV.Of(m_pline[i]); }
    internal List<double> Ts()
    {
      if (m_t.Count != N) { m_t.Clear(); for (int i = 0; i < N; i++) m_t.Add(i); }
      return m_t;
    }
    internal int Seg(double t)
    {
      return Upper(Ts(), t, N - 2);
    }

    /// <summary>Largest i in 0..last with ts[i] &lt;= t (0 when t is below ts[1]).</summary>
    internal static int Upper(List<double> ts, double t, int last)
    {
      int lo = 0, hi = last;
      while (lo < hi) { int m = (lo + hi + 1) / 2; if (t >= ts[m]) lo = m; else hi = m - 1; }
      return Math.Max(0, lo);
    }
    internal override void Dom(out double t0, out double t1)
    {
      List<double> ts = Ts();
      if (ts.Count < 2) { t0 = t1 = 0; return; }
      t0 = ts[0]; t1 = ts[ts.Count - 1];
    }
    internal override GV[] Ev(double t, int nd)
    {
      List<double> ts = Ts();
      int i = Seg(t);
      double h = ts[i + 1] - ts[i];
      GV a = P(i), b = P(i + 1);
      GV[] r = new GV[nd + 1];
      r[0] = a + (b - a) * ((t - ts[i]) / h);
      if (nd >= 1) r[1] = (b - a) * (1 / h);
      if (nd >= 2) r[2] = new GV();
      return r;
    }
    internal override List<double> Breaks(bool all) { List<double> l = new List<double>(Ts()); if (l.Count > 0) { l.RemoveAt(0); l.RemoveAt(l.Count - 1); } return l; }
    internal override IEnumerable<GV> Hull() { for (int i = 0; i < N; i++) yield return P(i); }
    public override bool IsValid()
    {
      if (N < 2) return false;
      for (int i = 1; i < N; i++) if (GV.Dist(P(i), P(i - 1)) > 0) return true;
      return false;
    }
    public override int IsPolyline() { return N; }
    public override OnCurve DuplicateCurve()
    {
      OnPolylineCurve c = new OnPolylineCurve(m_pline);
      c.m_t = new List<double>(Ts());
      return c;
    }
    internal override OnNurbsCurve ToNurbs()
    {
      OnNurbsCurve n = new OnNurbsCurve(3, false, 2, N);
      for (int i = 0; i < N; i++) { n.SetCVPoint(i, P(i), 1); n.m_knot[i] = Ts()[i]; }
      return n;
    }
    void SetPoints(List<GV> pts)
    {
      List<double> ts = new List<double>(Ts());
      m_pline = new OnPolyline();
      foreach (GV p in pts) m_pline.Append(p.Pt());
      m_t = ts;
    }
    List<GV> Points() { List<GV> l = new List<GV>(); for (int i = 0; i < N; i++) l.Add(P(i)); return l; }
    public override bool Transform(IOnXform xform)
    {
      List<GV> l = Points();
      for (int i = 0; i < l.Count; i++) l[i] = l[i].XformPoint(xform);
      SetPoints(l);
      return true;
    }
    public override void Reverse()
    {
      List<GV> l = Points(); l.Reverse();
      List<double> ts = new List<double>();
      foreach (double t in Ts()) ts.Insert(0, -t);
      SetPoints(l); m_t = ts;
    }
    public override bool SetDomain(double t0, double t1)
    {
      double a = T0, b = T1;
      if (!(t1 > t0) || !(b > a)) return false;
      List<double> ts = Ts();
      for (int i = 0; i < ts.Count; i++) ts[i] = t0 + (ts[i] - a) * (t1 - t0) / (b - a);
      return true;
    }
    public override bool Trim(IOnInterval domain)
    {
      double a = Math.Max(T0, G.Min(domain)), b = Math.Min(T1, G.Max(domain));
      if (!(b > a)) return false;
      List<GV> pts = new List<GV> { Ev(a, 0)[0] };
      List<double> ts = new List<double> { a };
      for (int i = 0; i < N; i++) if (Ts()[i] > a && Ts()[i] < b) { pts.Add(P(i)); ts.Add(Ts()[i]); }
      pts.Add(Ev(b, 0)[0]); ts.Add(b);
      SetPoints(pts); m_t = ts;
      return true;
    }
    internal override bool SetStartPoint(GV p) { List<GV> l = Points(); l[0] = p; SetPoints(l); return true; }
    internal override bool SetEndPoint(GV p) { List<GV> l = Points(); l[l.Count - 1] = p; SetPoints(l); return true; }
    public override bool IsDeformable() { return true; }
    public override bool IsMorphable() { return true; }
    public override bool Morph(IOnSpaceMorph morph)
    {
      if (morph == null) return false;
      List<GV> l = Points();
      for (int i = 0; i < l.Count; i++) l[i] = GV.Of(morph.MorphPoint(l[i].Pt()));
      SetPoints(l);
      return true;
    }
  }

  // ---------------------------------------------------------------- poly curve
  public abstract partial class IOnPolyCurve : OnCurve
  {
    internal List<OnCurve> m_segment = new List<OnCurve>();
    internal List<double> m_t = new List<double>();
    public int Count() { return m_segment.Count; }
    public IOnCurve[] SegmentCurves() { return m_segment.ToArray(); }
  }

  public partial class OnPolyCurve : IOnPolyCurve
  {
    public static readonly object m_ON_PolyCurve_class_id = typeof(OnPolyCurve);
    public OnPolyCurve() { }
    public static IOnPolyCurve ConstCast(IOnCurve curve) { return curve as IOnPolyCurve; }

    public bool Append(OnCurve curve)
    {
      if (curve == null || !curve.IsValid()) return false;
      if (m_t.Count == 0) m_t.Add(curve.T0);
      m_segment.Add(curve);
      m_t.Add(m_t[m_t.Count - 1] + (curve.T1 - curve.T0));
      return true;
    }
    /// <summary>Appends the curve, moving its start onto the current end when they differ.</summary>
    public bool AppendAndMatch(OnCurve curve)
    {
      if (curve == null) return false;
      if (m_segment.Count > 0)
      {
        GV end = m_segment[m_segment.Count - 1].Ev(m_segment[m_segment.Count - 1].T1, 0)[0];
        if (GV.Dist(curve.Ev(curve.T0, 0)[0], end) > 0) curve.SetStartPoint(end);
      }
      return Append(curve);
    }

    internal int Seg(double t)
    {
      return OnPolylineCurve.Upper(m_t, t, m_segment.Count - 1);
    }
    internal override void Dom(out double t0, out double t1)
    {
      if (m_t.Count < 2) { t0 = t1 = 0; return; }
      t0 = m_t[0]; t1 = m_t[m_t.Count - 1];
    }
    internal override GV[] Ev(double t, int nd)
    {
      int i = Seg(t);
      OnCurve c = m_segment[i];
      double k = (c.T1 - c.T0) / (m_t[i + 1] - m_t[i]);
      GV[] r = c.Ev(c.T0 + (t - m_t[i]) * k, nd);
      if (nd >= 1) r[1] = r[1] * k;
      if (nd >= 2) r[2] = r[2] * (k * k);
      return r;
    }
    internal override List<double> Breaks(bool all)
    {
      List<double> l = new List<double>();
      for (int i = 0; i < m_segment.Count; i++)
      {
        OnCurve c = m_segment[i];
        double k = (m_t[i + 1] - m_t[i]) / (c.T1 - c.T0);
        if (i > 0) l.Add(m_t[i]);
        foreach (double b in c.Breaks(all)) l.Add(m_t[i] + (b - c.T0) * k);
      }
      return l;
    }
    internal override IEnumerable<GV> Hull() { foreach (OnCurve c in m_segment) foreach (GV p in c.Hull()) yield return p; }
    public override bool IsValid() { if (m_segment.Count == 0) return false; foreach (OnCurve c in m_segment) if (!c.IsValid()) return false; return true; }
    public override int IsPolyline()
    {
      int n = 1;
      foreach (OnCurve c in m_segment) { int k = c.IsPolyline(); if (k < 2) return 0; n += k - 1; }
      return n;
    }
    public override OnCurve DuplicateCurve()
    {
      OnPolyCurve p = new OnPolyCurve();
      foreach (OnCurve c in m_segment) p.m_segment.Add(c.DuplicateCurve());
      p.m_t = new List<double>(m_t);
      return p;
    }
    internal override OnNurbsCurve ToNurbs()
    {
      List<OnNurbsCurve> parts = new List<OnNurbsCurve>();
      int p = 1;
      for (int i = 0; i < m_segment.Count; i++)
      {
        OnNurbsCurve n = m_segment[i].ToNurbs();
        if (n == null) return null;
        n.SetDomain(m_t[i], m_t[i + 1]);
        parts.Add(n); p = Math.Max(p, n.Degree);
      }
      List<double> cv = new List<double>(), kn = new List<double>();
      bool rat = false;
      foreach (OnNurbsCurve n in parts)
      {
        n.Trim(n.Domain());
        n.RaiseDegree(p);
        rat |= n.m_is_rat;
        // Weights are scaled so the shared end point has the same weight.
        double s = 1;
        bool first = cv.Count == 0;
        if (!first) { s = cv[cv.Count - 1] / n.m_cv[3]; cv.RemoveRange(cv.Count - 4, 4); }
        for (int i = 0; i < n.m_cv.Length; i++) cv.Add(n.m_cv[i] * s);
        // The join keeps multiplicity p: the next part's first p knots repeat it.
        for (int i = first ? 0 : p; i < n.m_knot.Length; i++) kn.Add(n.m_knot[i]);
      }
      OnNurbsCurve r = new OnNurbsCurve();
      r.Set(p + 1, cv.ToArray(), kn.ToArray(), rat);
      return r;
    }
    public override bool Transform(IOnXform xform) { bool ok = true; foreach (OnCurve c in m_segment) ok &= c.Transform(xform); return ok; }
    public override void Reverse()
    {
      m_segment.Reverse();
      foreach (OnCurve c in m_segment) c.Reverse();
      List<double> t = new List<double>();
      foreach (double x in m_t) t.Insert(0, -x);
      m_t = t;
    }
    public override bool SetDomain(double t0, double t1)
    {
      double a = T0, b = T1;
      if (!(t1 > t0) || !(b > a)) return false;
      for (int i = 0; i < m_t.Count; i++) m_t[i] = t0 + (m_t[i] - a) * (t1 - t0) / (b - a);
      return true;
    }
    public override bool Trim(IOnInterval domain)
    {
      double a = Math.Max(T0, domain.Min()), b = Math.Min(T1, domain.Max());
      if (!(b > a)) return false;
      List<OnCurve> segs = new List<OnCurve>();
      List<double> ts = new List<double>();
      for (int i = 0; i < m_segment.Count; i++)
      {
        double s0 = m_t[i], s1 = m_t[i + 1], u = Math.Max(a, s0), v = Math.Min(b, s1);
        if (!(v > u)) continue;
        OnCurve c = m_segment[i];
        double k = (c.T1 - c.T0) / (s1 - s0);
        if ((u > s0 || v < s1) && !(c = c.DuplicateCurve()).Trim(new OnInterval(c.T0 + (u - s0) * k, c.T0 + (v - s0) * k))) continue;
        if (ts.Count == 0) ts.Add(u);
        segs.Add(c); ts.Add(v);
      }
      if (segs.Count == 0) return false;
      m_segment = segs; m_t = ts;
      return true;
    }
    internal override bool SetStartPoint(GV p) { return m_segment.Count > 0 && m_segment[0].SetStartPoint(p); }
    internal override bool SetEndPoint(GV p) { return m_segment.Count > 0 && m_segment[m_segment.Count - 1].SetEndPoint(p); }
    public override bool IsDeformable() { foreach (OnCurve c in m_segment) if (!c.IsDeformable()) return false; return true; }
    public override bool MakeDeformable()
    {
      for (int i = 0; i < m_segment.Count; i++)
        if (!m_segment[i].IsDeformable()) { OnNurbsCurve n = m_segment[i].ToNurbs(); if (n == null) return false; m_segment[i] = n; }
      return true;
    }
    public override bool IsMorphable() { foreach (OnCurve c in m_segment) if (!c.IsMorphable()) return false; return true; }
    public override bool Morph(IOnSpaceMorph morph) { bool ok = true; foreach (OnCurve c in m_segment) ok &= c.Morph(morph); return ok; }
  }
}

namespace RMA.OpenNURBS
{
  /// <summary>Intersections by sampling and refinement; where the curve lies on the other curve or surface, one overlap event.</summary>
  internal static class Intersect
  {
    public static int CurveCurve(IOnCurve A, IOnCurve B, ArrayOnX_EVENT x, double tol)
    {
      List<double> ta = A.Samples(16), tb = B.Samples(16);
      List<GV> pa = new List<GV>(), pb = new List<GV>();
      foreach (double t in ta) pa.Add(A.Ev(t, 0)[0]);
      foreach (double t in tb) pb.Add(B.Ev(t, 0)[0]);
      List<OnX_EVENT> found = new List<OnX_EVENT>();
      for (int i = 0; i + 1 < pa.Count; i++)
        for (int j = 0; j + 1 < pb.Count; j++)
        {
          double s, t;
          double d = SegSeg(pa[i], pa[i + 1], pb[j], pb[j + 1], out s, out t);
          if (d > tol + 0.25 * (GV.Dist(pa[i], pa[i + 1]) + GV.Dist(pb[j], pb[j + 1]))) continue;
          double u = ta[i] + s * (ta[i + 1] - ta[i]), v = tb[j] + t * (tb[j + 1] - tb[j]);
          for (int it = 0; it < 40; it++)
          {
            GV[] ea = A.Ev(u, 2), eb = B.Ev(v, 2);
            GV r = ea[0] - eb[0];
            double g0 = GV.Dot(ea[1], r), g1 = -GV.Dot(eb[1], r);
            double h00 = GV.Dot(ea[1], ea[1]) + GV.Dot(ea[2], r), h01 = -GV.Dot(ea[1], eb[1]), h11 = GV.Dot(eb[1], eb[1]) - GV.Dot(eb[2], r);
            double det = h00 * h11 - h01 * h01;
            if (Math.Abs(det) < 1e-300) break;
            double du = (h11 * g0 - h01 * g1) / det, dv = (h00 * g1 - h01 * g0) / det;
            u = Math.Min(A.T1, Math.Max(A.T0, u - du)); v = Math.Min(B.T1, Math.Max(B.T0, v - dv));
            if (Math.Abs(du) + Math.Abs(dv) < 1e-15 * (1 + Math.Abs(u) + Math.Abs(v))) break;
          }
          GV qa = A.Ev(u, 0)[0], qb = B.Ev(v, 0)[0];
          if (GV.Dist(qa, qb) > tol) continue;
          bool dup = false;
          foreach (OnX_EVENT e in found) if (GV.Dist(GV.Of(e.m_pointA[0]), qa) <= tol) dup = true;
          if (dup) continue;
          OnX_EVENT ev = new OnX_EVENT();
          ev.m_a[0] = ev.m_a[1] = u; ev.m_b[0] = ev.m_b[1] = v;
          ev.m_pointA[0] = qa.Pt(); ev.m_pointA[1] = qa.Pt(); ev.m_pointB[0] = qb.Pt(); ev.m_pointB[1] = qb.Pt();
          found.Add(ev);
        }
      found.Sort((p, q) => p.m_a[0].CompareTo(q.m_a[0]));
      // Neighbouring events with curve A lying on B in between become one overlap event.
      List<OnX_EVENT> merged = new List<OnX_EVENT>();
      foreach (OnX_EVENT e in found)
      {
        OnX_EVENT last = merged.Count > 0 ? merged[merged.Count - 1] : null;
        if (last != null)
        {
          double tm = 0.5 * (last.m_a[1] + e.m_a[0]), sb = 0;
          GV pm = A.Ev(tm, 0)[0];
          if (B.GetClosestPoint(pm.Pt(), ref sb) && GV.Dist(B.Ev(sb, 0)[0], pm) <= tol)
          {
            last.m_overlap = true;
            last.m_a[1] = e.m_a[0]; last.m_b[1] = e.m_b[0];
            last.m_pointA[1] = e.m_pointA[0]; last.m_pointB[1] = e.m_pointB[0];
            continue;
          }
        }
        merged.Add(e);
      }
      foreach (OnX_EVENT e in merged) if (e.m_overlap) { Part(A, B, e, 0, tol); Part(A, B, e, 1, tol); }
      int n = 0;
      foreach (OnX_EVENT e in merged)
      {
        // A point at an overlap's end is that end (a closed A's seam sorts them apart).
        if (!e.m_overlap && merged.Exists(o => o.m_overlap && Array.Exists(o.m_pointA, q => GV.Dist(GV.Of(q), GV.Of(e.m_pointA[0])) <= tol))) continue;
        OnX_EVENT s = e.m_overlap && B.IsClosed() ? Seam(A, B, e, tol) : null;
        x.Append(e); n++;
        if (s != null) { x.Append(s); n++; }
      }
      return n;
    }

    /// <summary>Where B's seam lies inside an overlap, B's parameter wraps round there: the overlap is cut in two at the seam,
    /// and the second part is returned.</summary>
    static OnX_EVENT Seam(IOnCurve A, IOnCurve B, OnX_EVENT e, double tol)
    {
      GV q = B.Ev(B.T0, 0)[0];
      double t = A.Closest(q, e.m_a[0], e.m_a[1]);
      GV p = A.Ev(t, 0)[0];
      if (GV.Dist(p, q) > tol || GV.Dist(p, GV.Of(e.m_pointA[0])) <= tol || GV.Dist(p, GV.Of(e.m_pointA[1])) <= tol) return null;
      double s = SeamEnd(A, B, t - Math.Min((A.T1 - A.T0) / (16 * A.SpanCount()), 0.5 * (t - e.m_a[0])));
      OnX_EVENT f = new OnX_EVENT();
      f.m_overlap = true;
      f.m_a[0] = t; f.m_b[0] = B.T0 + B.T1 - s; f.m_pointA[0] = p.Pt(); f.m_pointB[0] = q.Pt();
      f.m_a[1] = e.m_a[1]; f.m_b[1] = e.m_b[1]; f.m_pointA[1] = e.m_pointA[1]; f.m_pointB[1] = e.m_pointB[1];
      e.m_a[1] = t; e.m_b[1] = s; e.m_pointA[1] = p.Pt(); e.m_pointB[1] = q.Pt();
      return f;
    }

    /// <summary>B's seam as the end of B's domain (T0 or T1) nearer B's closest point to A at t.</summary>
    static double SeamEnd(IOnCurve A, IOnCurve B, double t)
    {
      double si = 0;
      B.GetClosestPoint(A.Ev(t, 0)[0].Pt(), ref si);
      return si - B.T0 < B.T1 - si ? B.T0 : B.T1;
    }

    /// <summary>Carries end k (0 start, 1 end) of an overlap on along A to where A leaves B: A's end, B's end or kink projected
    /// onto A, A's kink, or the parting point.</summary>
    static void Part(IOnCurve A, IOnCurve B, OnX_EVENT e, int k, double tol)
    {
      double h = (k == 0 ? -1 : 1) * (A.T1 - A.T0) / (16 * A.SpanCount()), t = e.m_a[k], n, sb = 0;
      Func<double, bool> on = u => B.GetClosestPoint(A.Ev(u, 0)[0].Pt(), ref sb) && GV.Dist(B.Ev(sb, 0)[0], A.Ev(u, 0)[0]) <= tol;
      while ((n = Math.Min(A.T1, Math.Max(A.T0, t + h))) != t && on(n)) t = n;
      for (int it = 0; it < 60 && n != t; it++) { double m = 0.5 * (t + n); if (on(m)) t = m; else n = m; }
      on(t);
      if (t > A.T0 && t < A.T1)
      {
        double t0 = t;
        List<double> bb = B.Breaks(false);
        // The curves part at an end or kink of B (its point projected onto A), else at the nearest kink of A on B, or of B on A
        // (where B turns off A at a shallow angle), within the last step.
        if (sb == B.T0 || sb == B.T1 || bb.Contains(sb) && B.Kink(sb)) t = A.Closest(B.Ev(sb, 0)[0], Math.Max(A.T0, t - Math.Abs(h)), Math.Min(A.T1, t + Math.Abs(h)));
        else
        {
          double kb = double.NaN;
          foreach (double c in A.Breaks(false))
            if ((c - t0) * h <= 0 && Math.Abs(c - t0) < Math.Abs(h) && (t == t0 || Math.Abs(c - t0) < Math.Abs(t - t0)) && A.Kink(c) && on(c)) t = c;
          foreach (double c in bb)
          {
            GV q = B.Ev(c, 0)[0];
            double ta = A.Closest(q, Math.Max(A.T0, t0 - Math.Abs(h)), Math.Min(A.T1, t0 + Math.Abs(h)));
            if ((ta - t0) * h <= 0 && (t == t0 || Math.Abs(ta - t0) < Math.Abs(t - t0)) && GV.Dist(A.Ev(ta, 0)[0], q) <= tol && B.Kink(c)) { t = ta; kb = c; }
          }
          on(t);
          if (!double.IsNaN(kb)) sb = kb;
        }
      }
      // B's seam is given as the end of B's domain that the overlap comes from.
      if ((sb == B.T0 || sb == B.T1) && B.IsClosed()) sb = SeamEnd(A, B, t - Math.Sign(h) * Math.Min(Math.Abs(h), 0.5 * Math.Abs(e.m_a[1] - e.m_a[0])));
      GV p = A.Ev(t, 0)[0];
      e.m_a[k] = t; e.m_b[k] = sb; e.m_pointA[k] = p.Pt(); e.m_pointB[k] = B.Ev(sb, 0)[0].Pt();
    }

    /// <summary>Distance between segments ab and cd, with the parameters of the closest points.</summary>
    static double SegSeg(GV a, GV b, GV c, GV d, out double s, out double t)
    {
      GV u = b - a, v = d - c, w = a - c;
      double A = GV.Dot(u, u), B = GV.Dot(u, v), C = GV.Dot(v, v), D = GV.Dot(u, w), E = GV.Dot(v, w);
      double den = A * C - B * B;
      s = den > 1e-300 ? Math.Min(1, Math.Max(0, (B * E - C * D) / den)) : 0;
      t = C > 1e-300 ? Math.Min(1, Math.Max(0, (B * s + E) / C)) : 0;
      s = A > 1e-300 ? Math.Min(1, Math.Max(0, (B * t - D) / A)) : 0;
      return GV.Dist(a + u * s, c + v * t);
    }

    /// <summary>A tolerance of 0: as near zero as the numbers of the curve and surface allow, scaled to their size and coordinates.</summary>
    public static double Zero(IOnCurve C, IOnSurface S)
    {
      double m = 0;
      foreach (OnBoundingBox b in new[] { C.BoundingBox(), S.BoundingBox() })
        foreach (On3dPoint p in new[] { b.m_min, b.m_max }) m = Math.Max(m, Math.Max(Math.Abs(p.x), Math.Max(Math.Abs(p.y), Math.Abs(p.z))));
      return Math.Max(OnUtil.On_ZERO_TOLERANCE, 1e-12 * m);
    }

    static double Signed(IOnSurface S, GV p, out double u, out double v)
    {
      u = v = 0;
      S.GetClosestPoint(p.Pt(), ref u, ref v);
      return GV.Dot(p - S.Ev(u, v, 0)[0], S.Normal(u, v));
    }

    public static int CurveSurface(IOnCurve C, IOnSurface S, ArrayOnX_EVENT x, double tol, double a, double b)
    {
      int count = 0;
      double u, v, pu, pv;
      List<double> ts = new List<double> { a };
      foreach (double t in C.Samples(16)) if (t > a && t < b) ts.Add(t);
      ts.Add(b);
      double prev = Signed(S, C.Ev(a, 0)[0], out pu, out pv);
      // A start or end within tolerance of the surface counts as a crossing; a closed curve's end is its start again.
      if (Math.Abs(prev) <= tol) prev = 0;
      bool closed = GV.Dist(C.Ev(a, 0)[0], C.Ev(b, 0)[0]) <= tol, seam = prev == 0 && closed;
      OnX_EVENT last = null;
      for (int i = 1; i < ts.Count; i++)
      {
        double cur = Signed(S, C.Ev(ts[i], 0)[0], out u, out v);
        // Where the first event was not the seam, a closed curve's last span is tested with its own end value.
        if (i == ts.Count - 1 && Math.Abs(cur) <= tol && (seam || !closed)) cur = 0;
        if (i == 1 && prev == 0) prev = -cur;
        if (seam && i == ts.Count - 1) cur = prev;
        if (Math.Abs(prev) <= tol && Math.Abs(cur) <= tol && Math.Abs(Signed(S, C.Ev(0.5 * (ts[i - 1] + ts[i]), 0)[0], out u, out v)) <= tol)
        {
          // The span lies on the surface: it lengthens the event of the span before (an overlap, or
          // the point where the curve met the surface), else starts an overlap event of its own.
          if (last == null || last.m_a[1] < ts[i - 2]) { last = new OnX_EVENT(); SetEnd(last, 0, C, S, ts[i - 1]); x.Append(last); count++; }
          last.m_overlap = true;
          SetEnd(last, 1, C, S, ts[i]);
        }
        else if ((prev < 0) != (cur < 0) && prev != 0 || cur == 0)
        {
          double lo = ts[i - 1], hi = ts[i], flo = prev;
          for (int it = 0; it < 50 && hi - lo > 1e-14 * (1 + Math.Abs(hi)); it++)
          {
            double m = 0.5 * (lo + hi), fm = Signed(S, C.Ev(m, 0)[0], out u, out v);
            if ((fm < 0) == (flo < 0) && fm != 0) { lo = m; flo = fm; } else hi = m;
          }
          double t = 0.5 * (lo + hi);
          GV p = C.Ev(t, 0)[0];
          Signed(S, p, out u, out v);
          GV q = S.Ev(u, v, 0)[0];
          if (GV.Dist(p, q) <= tol)
          {
            OnX_EVENT ev = new OnX_EVENT();
            ev.m_a[0] = ev.m_a[1] = t; ev.m_b[0] = ev.m_b[2] = u; ev.m_b[1] = ev.m_b[3] = v;
            ev.m_pointA[0] = p.Pt(); ev.m_pointA[1] = p.Pt(); ev.m_pointB[0] = q.Pt(); ev.m_pointB[1] = q.Pt();
            x.Append(ev); count++; last = ev;
            // The seam rule holds only where the first event is the seam point itself.
            if (count == 1 && GV.Dist(p, C.Ev(a, 0)[0]) > tol) seam = false;
          }
        }
        prev = cur;
      }
      return count;
    }

    /// <summary>Sets end k (0 start, 1 end) of a curve/surface event at curve parameter t.</summary>
    static void SetEnd(OnX_EVENT ev, int k, IOnCurve C, IOnSurface S, double t)
    {
      double u, v;
      GV p = C.Ev(t, 0)[0];
      Signed(S, p, out u, out v);
      ev.m_a[k] = t; ev.m_b[2 * k] = u; ev.m_b[2 * k + 1] = v;
      ev.m_pointA[k] = p.Pt(); ev.m_pointB[k] = S.Ev(u, v, 0)[0].Pt();
    }
  }
}
