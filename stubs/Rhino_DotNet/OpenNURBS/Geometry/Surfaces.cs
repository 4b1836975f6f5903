// Stand-in for the CAD host SDK's geometry library (RMA.OpenNURBS): surfaces (the surface base with
// evaluation, normals, frames, closest point, iso-curves and splits; plane, NURBS, sum and revolved forms).
// Written from the plug-in's call sites and computed for real.
// Plain failure answers here: OnSurface.Offset of anything but a plane surface returns Nothing.
using System;
using System.Collections.Generic;

namespace RMA.OpenNURBS
{
  public abstract partial class IOnSurface : IOnGeometry
  {
    internal abstract void Dom(int dir, out double t0, out double t1);
    /// <summary>P, Su, Sv, Suu, Suv, Svv (nd 0, 1 or 2).</summary>
    internal abstract GV[] Ev(double u, double v, int nd);
    internal abstract OnNurbsSurface ToNurbs();
    public abstract OnSurface DuplicateSurface();
    internal virtual List<double> Breaks(int dir) { return new List<double>(); }
    public virtual bool IsValid() { double a, b, c, d; Dom(0, out a, out b); Dom(1, out c, out d); return b > a && d > c; }

    internal double Lo(int dir) { double a, b; Dom(dir, out a, out b); return a; }
    internal double Hi(int dir) { double a, b; Dom(dir, out a, out b); return b; }
    public OnInterval Domain(int dir) { double a, b; Dom(dir, out a, out b); return new OnInterval(a, b); }
    public int SpanCount(int dir) { return Breaks(dir).Count + 1; }

    internal List<double> Samples(int dir, int n)
    {
      List<double> b = Breaks(dir); b.Insert(0, Lo(dir)); b.Add(Hi(dir));
      List<double> s = new List<double>();
      for (int i = 0; i + 1 < b.Count; i++) for (int k = 0; k < n; k++) s.Add(b[i] + (b[i + 1] - b[i]) * k / n);
      s.Add(Hi(dir));
      return s;
    }

    /// <summary>Evaluation that answers NaN points instead of throwing on an invalid surface.</summary>
    internal GV[] Es(double u, double v, int nd)
    {
      try { return Ev(u, v, nd); }
      catch (Exception) { GV[] r = new GV[6]; for (int i = 0; i < 6; i++) r[i] = new GV(double.NaN, double.NaN, double.NaN); return r; }
    }
    public On3dPoint PointAt(double u, double v) { return Es(u, v, 0)[0].Pt(); }

    /// <summary>Es(u, v, 2), where a first derivative is only rounding (a pole) with its limit from inside the domain
    /// (the mixed derivative, turned away from the pole's end: the nearer end of the domain).</summary>
    internal GV[] Lim(double u, double v)
    {
      GV[] e = Es(u, v, 2);
      if (e[1].Length < 1e-8 * e[2].Length) e[1] = e[4] * (v - Lo(1) <= Hi(1) - v ? 1 : -1);
      else if (e[2].Length < 1e-8 * e[1].Length) e[2] = e[4] * (u - Lo(0) <= Hi(0) - u ? 1 : -1);
      return e;
    }

    internal GV Normal(double u, double v)
    {
      GV[] e = Lim(u, v);
      GV n = GV.Cross(e[1], e[2]);
      if (n.Length < 1e-14 * Math.Max(1e-300, e[1].Length * e[2].Length) || n.Length == 0)
      {
        // Singular point with no limit there: step a little into the domain.
        double du = 1e-6 * (Hi(0) - Lo(0)), dv = 1e-6 * (Hi(1) - Lo(1));
        double uu = u + (u + du <= Hi(0) ? du : -du), vv = v + (v + dv <= Hi(1) ? dv : -dv);
        GV[] f = Es(uu, vv, 1);
        n = GV.Cross(f[1], f[2]);
      }
      return n.Unit();
    }
    public On3dVector NormalAt(double u, double v) { return Normal(u, v).Vec(); }

    public bool EvNormal(double u, double v, On3dVector normal)
    {
      GV n = Normal(u, v);
      if (n.Length == 0) return false;
      n.CopyTo(normal);
      return true;
    }

    /// <summary>
    /// Ev2Der answers true even when evaluation fails and the outputs are NaN, unlike OpenNURBS,
    /// whose Ev2Der returns false when the surface can't be evaluated there.
    /// </summary>
    public bool Ev2Der(double u, double v, On3dPoint point, On3dVector du, On3dVector dv, On3dVector duu, On3dVector duv, On3dVector dvv)
    {
      GV[] e = Es(u, v, 2);
      e[0].CopyTo(point); e[1].CopyTo(du); e[2].CopyTo(dv); e[3].CopyTo(duu); e[4].CopyTo(duv); e[5].CopyTo(dvv);
      return true;
    }

    public bool FrameAt(double u, double v, ref OnPlane plane)
    {
      GV[] e = Lim(u, v);
      GV n = Normal(u, v), x = e[1] - n * GV.Dot(e[1], n);
      if (x.Length == 0) x = GV.Cross(e[2], n);
      GPlane f;
      if (!GPlane.Frame(e[0], x, GV.Cross(n, x), out f)) return false;
      if (plane == null) plane = new OnPlane();
      f.CopyTo(plane);
      return true;
    }

    public bool GetClosestPoint(IOn3dPoint point, ref double u, ref double v)
    {
      if (point == null || !IsValid()) return false;
      GV P = GV.Of(point);
      List<double> su = Samples(0, 6), sv = Samples(1, 6);
      int m = su.Count - 1, n = sv.Count - 1, bi = 0, bj = 0, si = -1, sj = -1;
      GV[,] g = new GV[m + 1, n + 1];
      double size = 0;
      for (int i = 0; i <= m; i++) for (int j = 0; j <= n; j++)
        {
          g[i, j] = Ev(su[i], sv[j], 0)[0];
          size = Math.Max(size, GV.Dist(g[i, j], g[0, 0]));
          if (GV.Dist(g[i, j], P) < GV.Dist(g[bi, bj], P)) { bi = i; bj = j; }
        }
      double bu = su[bi], bv = sv[bj], bd = GV.Dist(g[bi, bj], P), tol = 1e-9 * Math.Max(1.0, size);
      // In a closed direction (its first and last sample rows meet) the search goes on across the seam. Where
      // a derivative at the nearest sample is only rounding (a pole) the search can't leave it: it starts from
      // the nearest sample off that row.
      GV[] s0 = Ev(bu, bv, 1);
      bool[] closed = { true, true }, pole = { s0[1].Length < 1e-8 * s0[2].Length, s0[2].Length < 1e-8 * s0[1].Length };
      for (int i = 0; i <= m; i++) closed[1] &= GV.Dist(g[i, 0], g[i, n]) <= tol;
      for (int j = 0; j <= n; j++) closed[0] &= GV.Dist(g[0, j], g[m, j]) <= tol;
      for (int i = 0; i <= m; i++) for (int j = 0; j <= n; j++)
          if (!(pole[0] && j == bj) && !(pole[1] && i == bi) && (si < 0 || GV.Dist(g[i, j], P) < GV.Dist(g[si, sj], P))) { si = i; sj = j; }
      Func<int, double, double> W = (d, t) => closed[d] ? G.Wrap(t, Lo(d), Hi(d)) : t;
      double x = su[si], y = sv[sj];
      for (int it = 0; it < 40; it++)
      {
        GV[] e = Ev(W(0, x), W(1, y), 2);
        GV r = e[0] - P;
        double gu = GV.Dot(e[1], r), gv = GV.Dot(e[2], r);
        double huu = GV.Dot(e[1], e[1]) + GV.Dot(e[3], r), huv = GV.Dot(e[1], e[2]) + GV.Dot(e[4], r), hvv = GV.Dot(e[2], e[2]) + GV.Dot(e[5], r);
        // On a bound that the descent would cross, that parameter is held: the search goes on along the edge.
        if (!closed[0] && (x <= Lo(0) && gu > 0 || x >= Hi(0) && gu < 0)) { gu = huv = 0; huu = 1; }
        if (!closed[1] && (y <= Lo(1) && gv > 0 || y >= Hi(1) && gv < 0)) { gv = huv = 0; hvv = 1; }
        double det = huu * hvv - huv * huv;
        double sx, sy, nx = x, ny = y, d = GV.Dist(e[0], P) + 1e-15 * (P.Length + e[0].Length), eps = 1e-14 * (1 + Math.Abs(x) + Math.Abs(y));
        if (det > 1e-300 && huu > 0) { sx = (hvv * gu - huv * gv) / det; sy = (huu * gv - huv * gu) / det; }
        else { double l = GV.Dot(e[1], e[1]) + GV.Dot(e[2], e[2]); if (l <= 0) break; sx = gu / l; sy = gv / l; }
        // The step is halved until it comes no farther (d holds the rounding of the distance far from the origin); where
        // none does, the search ends.
        int k = 0;
        for (; k < 30; k++, sx *= 0.5, sy *= 0.5)
        {
          nx = closed[0] ? x - sx : Math.Min(Hi(0), Math.Max(Lo(0), x - sx)); ny = closed[1] ? y - sy : Math.Min(Hi(1), Math.Max(Lo(1), y - sy));
          if (Math.Abs(nx - x) + Math.Abs(ny - y) < eps || GV.Dist(Ev(W(0, nx), W(1, ny), 0)[0], P) <= d) break;
        }
        if (k == 30) break;
        bool done = Math.Abs(nx - x) + Math.Abs(ny - y) < eps;
        x = nx; y = ny;
        if (done) break;
      }
      x = W(0, x); y = W(1, y);
      if (GV.Dist(Ev(x, y, 0)[0], P) > bd) { x = bu; y = bv; }
      u = x; v = y;
      return true;
    }

    /// <summary>dir 0: the curve along u at v = c; dir 1: along v at u = c.</summary>
    public virtual OnCurve IsoCurve(int dir, double c)
    {
      if (!IsValid()) return null;
      OnNurbsSurface n = ToNurbs();
      return n == null ? null : n.Iso(dir, c);
    }

    public bool IsClosed(int dir)
    {
      if (!IsValid()) return false;
      double c0 = Lo(1 - dir), c1 = Hi(1 - dir);
      foreach (double c in new[] { c0, 0.5 * (c0 + c1), c1, c0 + 0.3 * (c1 - c0) })
      {
        GV a = dir == 0 ? Ev(Lo(0), c, 0)[0] : Ev(c, Lo(1), 0)[0];
        GV b = dir == 0 ? Ev(Hi(0), c, 0)[0] : Ev(c, Hi(1), 0)[0];
        if (GV.Dist(a, b) > 1e-9 * Math.Max(1.0, Size())) return false;
      }
      return true;
    }
    /// <summary>
    /// IsPeriodic gives false for every surface in this stub, in both directions, unlike OpenNURBS,
    /// where a periodic NURBS surface or a full revolution answers true in its periodic direction.
    /// </summary>
    public bool IsPeriodic(int dir) { return false; }
    /// <summary>side 0 south (v min), 1 east (u max), 2 north (v max), 3 west (u min): true when that edge collapses to a point.</summary>
    public bool IsSingular(int side)
    {
      if (!IsValid()) return false;
      int dir = side == 0 || side == 2 ? 0 : 1;
      double c = side == 0 ? Lo(1) : side == 2 ? Hi(1) : side == 1 ? Hi(0) : Lo(0);
      GV first = dir == 0 ? Ev(Lo(0), c, 0)[0] : Ev(c, Lo(1), 0)[0];
      foreach (double t in Samples(dir, 4))
        if (GV.Dist(dir == 0 ? Ev(t, c, 0)[0] : Ev(c, t, 0)[0], first) > 1e-9 * Math.Max(1.0, Size())) return false;
      return true;
    }
    internal double Size() { OnBoundingBox b = BoundingBox(); return b.m_min.DistanceTo(b.m_max); }

    public bool IsPlanar() { return IsPlanar(null, 0); }
    public bool IsPlanar(OnPlane plane) { return IsPlanar(plane, 0); }
    internal bool IsPlanar(OnPlane plane, double tolerance)
    {
      if (!IsValid()) return false;
      double tol = tolerance > 0 ? tolerance : 1e-9 * Math.Max(1.0, Size());
      double um = 0.5 * (Lo(0) + Hi(0)), vm = 0.5 * (Lo(1) + Hi(1));
      GV o = Ev(um, vm, 0)[0], n = Normal(um, vm);
      foreach (GV p in Hull()) if (Math.Abs(GV.Dot(p - o, n)) > tol) return false;
      foreach (double a in Samples(0, 4)) foreach (double b in Samples(1, 4)) if (Math.Abs(GV.Dot(Ev(a, b, 0)[0] - o, n)) > tol) return false;
      if (plane != null)
      {
        GPlane f;
        FrameAt(um, vm, ref plane);
        if (GPlane.Frame(o, GPlane.Of(plane).X, GV.Cross(n, GPlane.Of(plane).X), out f)) f.CopyTo(plane);
      }
      return true;
    }

    internal virtual IEnumerable<GV> Hull()
    {
      foreach (double a in Samples(0, 4)) foreach (double b in Samples(1, 4)) yield return Es(a, b, 0)[0];
    }
    public override OnBoundingBox BoundingBox() { return G.Box(Hull()); }
    public override IOn.object_type ObjectType() { return IOn.object_type.surface_object; }

    /// <summary>A one-face brep around a copy of the surface.</summary>
    public OnBrep BrepForm()
    {
      if (!IsValid()) return null;
      return OnBrep.FromSurface(DuplicateSurface());
    }
  }

  public abstract partial class OnSurface : IOnSurface
  {
    public abstract bool Transform(IOnXform xform);
    /// <summary>
    /// Dispose does nothing in this stub, unlike the SDK's wrapper classes, where it releases the
    /// native object behind the managed one.
    /// </summary>
    public void Dispose() { }
    internal virtual bool SetDomain(int dir, double t0, double t1) { return false; }
    public bool SetDomain(IOnInterval udomain, IOnInterval vdomain)
    {
      return SetDomain(0, udomain.Min(), udomain.Max()) & SetDomain(1, vdomain.Min(), vdomain.Max());
    }
    public virtual bool IsDeformable() { return true; }

    /// <summary>Splits at c in direction dir into the two NURBS pieces.</summary>
    public bool Split(int dir, double c, ref OnSurface west_or_south_side, ref OnSurface east_or_north_side)
    {
      if (!IsValid() || c <= Lo(dir) || c >= Hi(dir)) return false;
      OnSurface a = Part(dir, Lo(dir), c), b = Part(dir, c, Hi(dir));
      if (a == null || b == null) return false;
      west_or_south_side = a; east_or_north_side = b;
      return true;
    }
    /// <summary>The surface cut to t0..t1 in direction dir: a NURBS piece, unless the form cuts its own parts.</summary>
    internal virtual OnSurface Part(int dir, double t0, double t1)
    {
      OnNurbsSurface n = ToNurbs();
      return n != null && n.Sub(dir, t0, t1) ? n : null;
    }

    /// <summary>Offset: exact for plane surfaces; other surfaces need the CAD kernel and give Nothing.</summary>
    public OnSurface Offset(double offset_distance, double tolerance, ref double max_deviation)
    {
      OnPlaneSurface p = this as OnPlaneSurface;
      if (p == null) return null;
      OnPlaneSurface r = (OnPlaneSurface)p.DuplicateSurface();
      GV n = Normal(Lo(0), Lo(1));
      r.m_o = r.m_o + n * offset_distance;
      max_deviation = 0;
      return r;
    }
  }

  // ---------------------------------------------------------------- plane surface
  public partial class OnPlaneSurface : OnSurface
  {
    internal GV m_o, m_x = new GV(1, 0, 0), m_y = new GV(0, 1, 0);
    internal double[] m_ext = { 0, 1, 0, 1 }, m_dom = { 0, 1, 0, 1 };

    public OnPlaneSurface() { }
    public OnPlaneSurface(IOnPlane plane) { GPlane p = GPlane.Of(plane); m_o = p.O; m_x = p.X; m_y = p.Y; }

    public bool SetExtents(int dir, IOnInterval extents) { return SetExtents(dir, extents, false); }
    public bool SetExtents(int dir, IOnInterval extents, bool bSyncDomain)
    {
      if (dir < 0 || dir > 1 || extents == null || !(extents.Max() > extents.Min())) return false;
      m_ext[2 * dir] = extents.m_t[0]; m_ext[2 * dir + 1] = extents.m_t[1];
      if (bSyncDomain) { m_dom[2 * dir] = extents.m_t[0]; m_dom[2 * dir + 1] = extents.m_t[1]; }
      return true;
    }
    internal override bool SetDomain(int dir, double t0, double t1) { if (!(t1 > t0)) return false; m_dom[2 * dir] = t0; m_dom[2 * dir + 1] = t1; return true; }

    internal override void Dom(int dir, out double t0, out double t1) { t0 = m_dom[2 * dir]; t1 = m_dom[2 * dir + 1]; }
    double K(int dir) { return (m_ext[2 * dir + 1] - m_ext[2 * dir]) / (m_dom[2 * dir + 1] - m_dom[2 * dir]); }
    double X(int dir, double t) { return m_ext[2 * dir] + (t - m_dom[2 * dir]) * K(dir); }
    internal override GV[] Ev(double u, double v, int nd)
    {
      GV[] r = new GV[6];
      r[0] = m_o + m_x * X(0, u) + m_y * X(1, v);
      r[1] = m_x * K(0); r[2] = m_y * K(1);
      return r;
    }
    internal override IEnumerable<GV> Hull()
    {
      yield return Ev(Lo(0), Lo(1), 0)[0]; yield return Ev(Hi(0), Lo(1), 0)[0];
      yield return Ev(Lo(0), Hi(1), 0)[0]; yield return Ev(Hi(0), Hi(1), 0)[0];
    }
    public override bool IsValid() { return base.IsValid() && GV.Cross(m_x, m_y).Length > 0 && m_ext[1] != m_ext[0] && m_ext[3] != m_ext[2]; }
    public override OnSurface DuplicateSurface()
    {
      OnPlaneSurface s = (OnPlaneSurface)MemberwiseClone();
      s.m_ext = (double[])m_ext.Clone(); s.m_dom = (double[])m_dom.Clone();
      return s;
    }
    internal override OnNurbsSurface ToNurbs()
    {
      OnNurbsSurface n = new OnNurbsSurface();
      n.Create(2, 2, 2, 2);
      n.SetCVPoint(0, 0, Ev(Lo(0), Lo(1), 0)[0], 1); n.SetCVPoint(0, 1, Ev(Lo(0), Hi(1), 0)[0], 1);
      n.SetCVPoint(1, 0, Ev(Hi(0), Lo(1), 0)[0], 1); n.SetCVPoint(1, 1, Ev(Hi(0), Hi(1), 0)[0], 1);
      n.m_knot[0] = new[] { Lo(0), Hi(0) }; n.m_knot[1] = new[] { Lo(1), Hi(1) };
      return n;
    }
    public override OnCurve IsoCurve(int dir, double c)
    {
      OnLineCurve l = dir == 0 ? new OnLineCurve(PointAt(Lo(0), c), PointAt(Hi(0), c)) : new OnLineCurve(PointAt(c, Lo(1)), PointAt(c, Hi(1)));
      l.SetDomain(Lo(dir), Hi(dir));
      return l;
    }
    public override bool Transform(IOnXform xform)
    {
      m_o = m_o.XformPoint(xform); m_x = m_x.XformVector(xform); m_y = m_y.XformVector(xform);
      return true;
    }
  }

  // ---------------------------------------------------------------- NURBS surface
  public partial class OnNurbsSurface : OnSurface
  {
    internal int[] m_order = new int[2], m_cv_count = new int[2];
    internal double[][] m_knot = { new double[0], new double[0] };
    /// <summary>Homogeneous CVs, index (i * cv_count[1] + j) * 4.</summary>
    internal double[] m_cv = new double[0];
    internal bool m_is_rat;

    public OnNurbsSurface() { }

    internal void Create(int order0, int order1, int count0, int count1)
    {
      m_order = new[] { order0, order1 }; m_cv_count = new[] { count0, count1 };
      m_knot = new[] { new double[order0 + count0 - 2], new double[order1 + count1 - 2] };
      m_cv = new double[count0 * count1 * 4];
      for (int i = 0; i < count0 * count1; i++) m_cv[i * 4 + 3] = 1;
    }
    internal void CopyFrom(OnNurbsSurface s)
    {
      m_order = (int[])s.m_order.Clone(); m_cv_count = (int[])s.m_cv_count.Clone();
      m_knot = new[] { (double[])s.m_knot[0].Clone(), (double[])s.m_knot[1].Clone() };
      m_cv = (double[])s.m_cv.Clone(); m_is_rat = s.m_is_rat;
    }
    internal void SetCVPoint(int i, int j, GV p, double w)
    {
      int k = (i * m_cv_count[1] + j) * 4;
      m_cv[k] = p.X * w; m_cv[k + 1] = p.Y * w; m_cv[k + 2] = p.Z * w; m_cv[k + 3] = w;
      if (w != 1) m_is_rat = true;
    }

    static double[] Transpose(double[] cv, int n0, int n1)
    {
      double[] t = new double[cv.Length];
      for (int i = 0; i < n0; i++) for (int j = 0; j < n1; j++) Array.Copy(cv, (i * n1 + j) * 4, t, (j * n0 + i) * 4, 4);
      return t;
    }

    internal override void Dom(int dir, out double t0, out double t1)
    {
      int p = m_order[dir] - 1, n = m_cv_count[dir];
      if (p < 1 || n <= p || m_knot[dir].Length < n + p - 1) { t0 = t1 = 0; return; }
      t0 = m_knot[dir][p - 1]; t1 = m_knot[dir][n - 1];
    }

    internal override GV[] Ev(double u, double v, int nd)
    {
      int n0 = m_cv_count[0], n1 = m_cv_count[1], p0 = m_order[0] - 1, p1 = m_order[1] - 1;
      double[][] a = Nurbs.EvalH(m_cv, n1 * 4, n0, p0, m_knot[0], u, 2);
      double[][,] h = new double[3][,];
      for (int k = 0; k <= 2; k++)
      {
        double[][] b = Nurbs.EvalH(a[k], 4, n1, p1, m_knot[1], v, 2);
        h[k] = new double[3, 4];
        for (int l = 0; l <= 2; l++) for (int c = 0; c < 4; c++) h[k][l, c] = b[l][c];
      }
      Func<int, int, GV> A = (k, l) => new GV(h[k][l, 0], h[k][l, 1], h[k][l, 2]);
      Func<int, int, double> W = (k, l) => h[k][l, 3];
      double w = W(0, 0) == 0 ? 1 : W(0, 0);
      GV[] r = new GV[6];
      r[0] = A(0, 0) * (1 / w);
      r[1] = (A(1, 0) - r[0] * W(1, 0)) * (1 / w);
      r[2] = (A(0, 1) - r[0] * W(0, 1)) * (1 / w);
      r[3] = (A(2, 0) - r[1] * (2 * W(1, 0)) - r[0] * W(2, 0)) * (1 / w);
      r[4] = (A(1, 1) - r[0] * W(1, 1) - r[1] * W(0, 1) - r[2] * W(1, 0)) * (1 / w);
      r[5] = (A(0, 2) - r[2] * (2 * W(0, 1)) - r[0] * W(0, 2)) * (1 / w);
      return r;
    }

    internal override List<double> Breaks(int dir)
    {
      List<double> l = new List<double>();
      double a, b; Dom(dir, out a, out b);
      foreach (double k in m_knot[dir]) if (k > a && k < b && (l.Count == 0 || l[l.Count - 1] != k)) l.Add(k);
      return l;
    }
    internal override IEnumerable<GV> Hull()
    {
      for (int i = 0; i < m_cv.Length / 4; i++) { double w = m_cv[i * 4 + 3] == 0 ? 1 : m_cv[i * 4 + 3]; yield return new GV(m_cv[i * 4] / w, m_cv[i * 4 + 1] / w, m_cv[i * 4 + 2] / w); }
    }
    public override bool IsValid()
    {
      for (int d = 0; d < 2; d++)
      {
        if (m_order[d] < 2 || m_cv_count[d] < m_order[d] || m_knot[d].Length != m_order[d] + m_cv_count[d] - 2) return false;
        for (int i = 1; i < m_knot[d].Length; i++) if (m_knot[d][i] < m_knot[d][i - 1]) return false;
      }
      return m_cv.Length == m_cv_count[0] * m_cv_count[1] * 4 && base.IsValid();
    }
    public override OnSurface DuplicateSurface() { OnNurbsSurface s = new OnNurbsSurface(); s.CopyFrom(this); return s; }
    internal override OnNurbsSurface ToNurbs() { return (OnNurbsSurface)DuplicateSurface(); }

    internal OnCurve Iso(int dir, double c)
    {
      int n0 = m_cv_count[0], n1 = m_cv_count[1];
      OnNurbsCurve crv = new OnNurbsCurve();
      if (dir == 1)
      {
        double[] cv = Nurbs.EvalH(m_cv, n1 * 4, n0, m_order[0] - 1, m_knot[0], c, 0)[0];
        crv.Set(m_order[1], cv, (double[])m_knot[1].Clone(), m_is_rat);
      }
      else
      {
        double[] cv = Nurbs.EvalH(Transpose(m_cv, n0, n1), n0 * 4, n1, m_order[1] - 1, m_knot[1], c, 0)[0];
        crv.Set(m_order[0], cv, (double[])m_knot[0].Clone(), m_is_rat);
      }
      return crv;
    }

    internal bool Sub(int dir, double a, double b)
    {
      if (!(b > a)) return false;
      int n0 = m_cv_count[0], n1 = m_cv_count[1];
      double[] cv = dir == 0 ? m_cv : Transpose(m_cv, n0, n1);
      int other = dir == 0 ? n1 : n0;
      double[] k = m_knot[dir];
      Nurbs.Sub(ref cv, other * 4, ref k, m_order[dir] - 1, a, b);
      m_knot[dir] = k;
      m_cv_count[dir] = cv.Length / (other * 4);
      m_cv = dir == 0 ? cv : Transpose(cv, m_cv_count[1], m_cv_count[0]);
      return true;
    }

    internal override bool SetDomain(int dir, double t0, double t1)
    {
      double a, b; Dom(dir, out a, out b);
      if (!(t1 > t0) || !(b > a)) return false;
      for (int i = 0; i < m_knot[dir].Length; i++) m_knot[dir][i] = t0 + (m_knot[dir][i] - a) * (t1 - t0) / (b - a);
      return true;
    }

    public override bool Transform(IOnXform xform)
    {
      for (int i = 0; i < m_cv.Length / 4; i++)
      {
        double w = m_cv[i * 4 + 3] == 0 ? 1 : m_cv[i * 4 + 3];
        GV p = new GV(m_cv[i * 4] / w, m_cv[i * 4 + 1] / w, m_cv[i * 4 + 2] / w).XformPoint(xform);
        m_cv[i * 4] = p.X * w; m_cv[i * 4 + 1] = p.Y * w; m_cv[i * 4 + 2] = p.Z * w;
      }
      return true;
    }

    /// <summary>Ruled surface: u along the curves, v from curve A to curve B. Both must have the same NURBS structure
    /// after their domains are made equal (lines always do). Returns 1 on success, 0 otherwise.</summary>
    public int CreateRuledSurface(IOnCurve curveA, IOnCurve curveB)
    {
      if (curveA == null || curveB == null) return 0;
      OnNurbsCurve a = curveA.NurbsCurve(), b = curveB.NurbsCurve();
      if (a == null || b == null) return 0;
      int p = Math.Max(a.Degree, b.Degree);
      a.RaiseDegree(p); b.RaiseDegree(p);
      a.SetDomain(0, 1); b.SetDomain(0, 1);
      if (a.m_cv_count != b.m_cv_count) return 0;
      for (int i = 0; i < a.m_knot.Length; i++) if (Math.Abs(a.m_knot[i] - b.m_knot[i]) > 1e-12) return 0;
      double[] ka = a.m_knot;
      a.SetDomain(curveA.T0, curveA.T1);
      Create(a.m_order, 2, a.m_cv_count, 2);
      for (int i = 0; i < a.m_cv_count; i++)
      {
        Array.Copy(a.m_cv, i * 4, m_cv, (i * 2) * 4, 4);
        Array.Copy(b.m_cv, i * 4, m_cv, (i * 2 + 1) * 4, 4);
      }
      m_is_rat = a.m_is_rat || b.m_is_rat;
      m_knot[0] = (double[])a.m_knot.Clone();
      m_knot[1] = new double[] { 0, 1 };
      return 1;
    }
  }

  // ---------------------------------------------------------------- sum surface
  public partial class OnSumSurface : OnSurface
  {
    internal OnCurve m_a, m_b;
    internal GV m_base;

    public OnSumSurface() { }
    /// <summary>S(u,v) = A(u) + B(v) - B(start): curve A kept, curve B moved to start on A's start.</summary>
    public bool Create(IOnCurve curveA, IOnCurve curveB)
    {
      if (curveA == null || curveB == null || !curveA.IsValid() || !curveB.IsValid()) return false;
      m_a = curveA.DuplicateCurve(); m_b = curveB.DuplicateCurve();
      m_base = -m_b.Ev(m_b.T0, 0)[0];
      return true;
    }
    OnCurve C(int dir) { return dir == 0 ? m_a : m_b; }
    internal override void Dom(int dir, out double t0, out double t1) { if (m_a == null) { t0 = t1 = 0; return; } C(dir).Dom(out t0, out t1); }
    internal override GV[] Ev(double u, double v, int nd)
    {
      GV[] a = m_a.Ev(u, 2), b = m_b.Ev(v, 2);
      return new[] { a[0] + b[0] + m_base, a[1], b[1], a[2], new GV(), b[2] };
    }
    internal override List<double> Breaks(int dir) { return C(dir).Breaks(true); }
    public override bool IsValid() { return m_a != null && m_b != null && m_a.IsValid() && m_b.IsValid(); }
    public override OnSurface DuplicateSurface()
    {
      OnSumSurface s = new OnSumSurface();
      if (m_a != null) { s.m_a = m_a.DuplicateCurve(); s.m_b = m_b.DuplicateCurve(); s.m_base = m_base; }
      return s;
    }
    internal override OnNurbsSurface ToNurbs()
    {
      if (m_a == null) return null;
      OnNurbsCurve a = m_a.ToNurbs(), b = m_b.ToNurbs();
      if (a == null || b == null) return null;
      OnNurbsSurface s = new OnNurbsSurface();
      s.Create(a.m_order, b.m_order, a.m_cv_count, b.m_cv_count);
      // (sum wi Ni Pi / sum wi Ni) + (sum wj Nj Qj / sum wj Nj): weights wi wj on the points Pi + Qj.
      for (int i = 0; i < a.m_cv_count; i++) for (int j = 0; j < b.m_cv_count; j++) s.SetCVPoint(i, j, a.CVPoint(i) + b.CVPoint(j) + m_base, a.m_cv[i * 4 + 3] * b.m_cv[j * 4 + 3]);
      s.m_knot[0] = (double[])a.m_knot.Clone(); s.m_knot[1] = (double[])b.m_knot.Clone();
      return s;
    }
    public override OnCurve IsoCurve(int dir, double c)
    {
      OnCurve r = C(dir).DuplicateCurve();
      GV d = (dir == 0 ? m_b.Ev(c, 0)[0] : m_a.Ev(c, 0)[0]) + m_base;
      OnXform x = new OnXform(); x.Translation(d.X, d.Y, d.Z);
      r.Transform(x);
      return r;
    }
    internal override bool SetDomain(int dir, double t0, double t1) { return C(dir) != null && C(dir).SetDomain(t0, t1); }
    internal override OnSurface Part(int dir, double t0, double t1)
    {
      OnSumSurface s = (OnSumSurface)DuplicateSurface();
      return s.C(dir).Trim(new OnInterval(t0, t1)) ? s : null;
    }
    public override bool Transform(IOnXform xform)
    {
      // The sum form survives affine maps: A is mapped as points, B and the offset as vectors.
      m_a.Transform(xform);
      OnXform lin = new OnXform(xform);
      lin.m[0, 3] = lin.m[1, 3] = lin.m[2, 3] = 0;
      m_b.Transform(lin);
      m_base = m_base.XformVector(xform);
      return true;
    }
  }

  // ---------------------------------------------------------------- revolved forms (RevSurface, and RevSurfaceForm of the solids in Solids.cs)
  /// <summary>A profile curve revolved about an axis: u the angle around it (a0..a1 over u's domain), v the profile's own
  /// parameter. The profile lies in local coordinates, the axis their z axis; o, x, y, z map them into the world
  /// (any affine map, so transforms stay exact).</summary>
  internal class RevSurface : OnSurface
  {
    internal OnCurve m_curve;
    internal double m_a0, m_a1 = 2 * Math.PI, m_t0, m_t1 = 2 * Math.PI;
    internal GV m_o, m_x, m_y, m_z;

    internal RevSurface(OnCurve profile, GPlane p) { m_curve = profile; m_o = p.O; m_x = p.X; m_y = p.Y; m_z = p.Z; }

    double K() { return (m_a1 - m_a0) / (m_t1 - m_t0); }
    double Angle(double u) { return m_a0 + (u - m_t0) * K(); }
    /// <summary>The world map with its x and y turned by the angle a about the axis.</summary>
    OnXform Map(double a)
    {
      double c = Math.Cos(a), s = Math.Sin(a);
      GV x = m_x * c + m_y * s, y = m_y * c - m_x * s;
      return new OnXform(new[] { x.X, y.X, m_z.X, m_o.X, x.Y, y.Y, m_z.Y, m_o.Y, x.Z, y.Z, m_z.Z, m_o.Z, 0, 0, 0, 1 });
    }
    GV W(GV l) { return m_x * l.X + m_y * l.Y + m_z * l.Z; }
    internal override void Dom(int dir, out double t0, out double t1) { if (dir == 0) { t0 = m_t0; t1 = m_t1; } else m_curve.Dom(out t0, out t1); }
    internal override GV[] Ev(double u, double v, int nd)
    {
      double a = Angle(u), k = K(), c = Math.Cos(a), s = Math.Sin(a);
      GV[] e = m_curve.Ev(v, 2);
      Func<GV, GV> R = p => new GV(p.X * c - p.Y * s, p.X * s + p.Y * c, p.Z), D = p => new GV(-p.X * s - p.Y * c, p.X * c - p.Y * s, 0);
      GV q = R(e[0]);
      return new[] { m_o + W(q), W(D(e[0])) * k, W(R(e[1])), W(new GV(-q.X, -q.Y, 0)) * (k * k), W(D(e[1])) * k, W(R(e[2])) };
    }
    /// <summary>Spans of at most a quarter turn, as the rational form has.</summary>
    static List<double> Quarters(double a0, double a1, double t0, double t1)
    {
      int n = Math.Max(1, (int)Math.Ceiling((a1 - a0) / (Math.PI / 2) - 1e-9));
      List<double> l = new List<double>();
      for (int i = 1; i < n; i++) l.Add(t0 + (t1 - t0) * i / n);
      return l;
    }
    internal override List<double> Breaks(int dir)
    {
      OnArcCurve arc = m_curve as OnArcCurve;
      if (dir == 0) return Quarters(m_a0, m_a1, m_t0, m_t1);
      return arc != null ? Quarters(arc.m_a0, arc.m_a1, arc.m_t0, arc.m_t1) : m_curve.Breaks(true);
    }
    internal override IEnumerable<GV> Hull() { OnNurbsSurface n = ToNurbs(); return n == null ? base.Hull() : n.Hull(); }
    public override bool IsValid() { return m_curve != null && m_curve.IsValid() && m_t1 > m_t0 && m_a1 > m_a0 && GV.Dot(GV.Cross(m_x, m_y), m_z) != 0; }
    public override OnSurface DuplicateSurface() { RevSurface r = (RevSurface)MemberwiseClone(); r.m_curve = m_curve.DuplicateCurve(); return r; }
    internal override OnNurbsSurface ToNurbs()
    {
      OnNurbsCurve prof = m_curve.ToNurbs();
      if (prof == null) return null;
      OnNurbsSurface n = Rev.Revolve(prof, m_a0, m_a1);
      n.SetDomain(0, m_t0, m_t1);
      n.Transform(Map(0));
      return n;
    }
    public override OnCurve IsoCurve(int dir, double c)
    {
      if (!IsValid()) return null;
      OnCurve r;
      double a = 0;
      if (dir == 1) { r = m_curve.DuplicateCurve(); a = Angle(c); }
      else
      {
        // The circle of the profile point at v = c; at a pole it is the point, in the rational form.
        GV p = m_curve.Ev(c, 0)[0];
        double rho = Math.Sqrt(p.X * p.X + p.Y * p.Y), f = Math.Atan2(p.Y, p.X);
        if (rho <= 1e-12 * Math.Max(1.0, m_curve.Scale())) return base.IsoCurve(dir, c);
        r = new OnArcCurve(new GPlane(new GV(0, 0, p.Z), new GV(1, 0, 0), new GV(0, 1, 0), new GV(0, 0, 1)), rho, m_a0 + f, m_a1 + f);
        r.SetDomain(m_t0, m_t1);
      }
      if (!r.Transform(Map(a))) { r = r.ToNurbs(); r.Transform(Map(a)); }
      return r;
    }
    internal override OnSurface Part(int dir, double t0, double t1)
    {
      RevSurface r = (RevSurface)DuplicateSurface();
      if (dir == 1) return r.m_curve.Trim(new OnInterval(t0, t1)) ? r : null;
      r.m_a0 = Angle(t0); r.m_a1 = Angle(t1); r.m_t0 = t0; r.m_t1 = t1;
      return r;
    }
    internal override bool SetDomain(int dir, double t0, double t1)
    {
      if (dir == 1) return m_curve.SetDomain(t0, t1);
      if (!(t1 > t0)) return false;
      m_t0 = t0; m_t1 = t1;
      return true;
    }
    public override bool Transform(IOnXform xform)
    {
      m_o = m_o.XformPoint(xform); m_x = m_x.XformVector(xform); m_y = m_y.XformVector(xform); m_z = m_z.XformVector(xform);
      return true;
    }
  }

  internal static class Rev
  {
    /// <summary>The profile's rational form revolved about the z axis from angle a0 to a1 (u on a0..a1).</summary>
    public static OnNurbsSurface Revolve(OnNurbsCurve profile, double a0, double a1)
    {
      OnNurbsCurve circ = Conics.Arc(new GPlane(new GV(), new GV(1, 0, 0), new GV(0, 1, 0), new GV(0, 0, 1)), 1, a0, a1);
      OnNurbsSurface s = new OnNurbsSurface();
      s.Create(3, profile.m_order, circ.m_cv_count, profile.m_cv_count);
      for (int j = 0; j < profile.m_cv_count; j++)
      {
        GV p = profile.CVPoint(j);
        double pw = profile.m_cv[j * 4 + 3];
        for (int i = 0; i < circ.m_cv_count; i++)
        {
          GV q = circ.CVPoint(i);
          s.SetCVPoint(i, j, new GV(p.X * q.X - p.Y * q.Y, p.X * q.Y + p.Y * q.X, p.Z), pw * circ.m_cv[i * 4 + 3]);
        }
      }
      s.m_knot[0] = (double[])circ.m_knot.Clone();
      s.m_knot[1] = (double[])profile.m_knot.Clone();
      return s;
    }
    /// <summary>An arc of radius r about c in the local xz plane, angles a0..a1 from the x axis towards z.</summary>
    public static OnArcCurve Arc(double c, double r, double a0, double a1)
    {
      return new OnArcCurve(new GPlane(new GV(c, 0, 0), new GV(1, 0, 0), new GV(0, 0, 1), new GV(0, -1, 0)), r, a0, a1);
    }
  }

  public partial class IOnSphere
  {
    public OnSurface RevSurfaceForm() { return new RevSurface(Rev.Arc(0, radius, -0.5 * Math.PI, 0.5 * Math.PI), GPlane.Of(plane)); }
  }

  public partial class IOnCone
  {
    public OnSurface RevSurfaceForm() { return new RevSurface(new OnLineCurve(new On3dPoint(radius, 0, height), new On3dPoint(0, 0, 0)), GPlane.Of(plane)); }
  }

  public partial class OnCylinder
  {
    public OnSurface RevSurfaceForm()
    {
      return new RevSurface(new OnLineCurve(new On3dPoint(circle.radius, 0, height[0]), new On3dPoint(circle.radius, 0, height[1])), GPlane.Of(circle.plane));
    }
  }

  public partial class IOnTorus
  {
    public OnSurface RevSurfaceForm() { return new RevSurface(Rev.Arc(major_radius, minor_radius, 0, 2 * Math.PI), GPlane.Of(plane)); }
  }

  public abstract partial class IOnBezierSurface : IOnGeometry
  {
    public abstract bool GetNurbForm(OnNurbsSurface nurbs_surface);
  }
}
