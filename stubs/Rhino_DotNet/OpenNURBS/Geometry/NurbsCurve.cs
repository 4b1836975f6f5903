// Stand-in for the CAD host SDK's geometry library (RMA.OpenNURBS): NURBS curves and the NURBS core
// (basis functions, de Boor evaluation with derivatives, knot insertion, sub-curves, degree elevation).
// Written from the plug-in's call sites; all of it is computed for real.
using System;
using System.Collections.Generic;

namespace RMA.OpenNURBS
{
  /// <summary>NURBS core on homogeneous control points (x*w, y*w, z*w, w) and the reduced knot vector
  /// (knot count = order + cv count - 2).</summary>
  internal static class Nurbs
  {
    public static double[] Full(double[] K)
    {
      double[] U = new double[K.Length + 2];
      U[0] = K[0]; U[U.Length - 1] = K[K.Length - 1];
      Array.Copy(K, 0, U, 1, K.Length);
      return U;
    }

    /// <summary>Span index k (p &lt;= k &lt;= n-1) with U[k] &lt;= t &lt; U[k+1], n = cv count.</summary>
    public static int Span(double[] U, int n, int p, double t)
    {
      if (t >= U[n]) { int k = n - 1; while (k > p && U[k] == U[n]) k--; return k; }
      if (t <= U[p]) { int k = p; while (k < n - 1 && U[k + 1] == U[p]) k++; return k; }
      int lo = p, hi = n;
      while (hi - lo > 1) { int mid = (lo + hi) / 2; if (t < U[mid]) hi = mid; else lo = mid; }
      return lo;
    }

    /// <summary>Basis functions and derivatives up to nd at t (span k).</summary>
    public static double[,] Ders(double[] U, int k, double t, int p, int nd)
    {
      double[,] ndu = new double[p + 1, p + 1];
      double[] left = new double[p + 1], right = new double[p + 1];
      ndu[0, 0] = 1;
      for (int j = 1; j <= p; j++)
      {
        left[j] = t - U[k + 1 - j]; right[j] = U[k + j] - t;
        double saved = 0;
        for (int r = 0; r < j; r++)
        {
          ndu[j, r] = right[r + 1] + left[j - r];
          double tmp = ndu[j, r] == 0 ? 0 : ndu[r, j - 1] / ndu[j, r];
          ndu[r, j] = saved + right[r + 1] * tmp;
          saved = left[j - r] * tmp;
        }
        ndu[j, j] = saved;
      }
      double[,] ders = new double[nd + 1, p + 1];
      for (int j = 0; j <= p; j++) ders[0, j] = ndu[j, p];
      double[,] a = new double[2, p + 1];
      for (int r = 0; r <= p; r++)
      {
        int s1 = 0, s2 = 1; a[0, 0] = 1;
        for (int kk = 1; kk <= nd; kk++)
        {
          double d = 0; int rk = r - kk, pk = p - kk;
          if (r >= kk) { a[s2, 0] = ndu[pk + 1, rk] == 0 ? 0 : a[s1, 0] / ndu[pk + 1, rk]; d = a[s2, 0] * ndu[rk, pk]; }
          int j1 = rk >= -1 ? 1 : -rk, j2 = (r - 1 <= pk) ? kk - 1 : p - r;
          for (int j = j1; j <= j2; j++) { a[s2, j] = ndu[pk + 1, rk + j] == 0 ? 0 : (a[s1, j] - a[s1, j - 1]) / ndu[pk + 1, rk + j]; d += a[s2, j] * ndu[rk + j, pk]; }
          if (r <= pk) { a[s2, kk] = ndu[pk + 1, r] == 0 ? 0 : -a[s1, kk - 1] / ndu[pk + 1, r]; d += a[s2, kk] * ndu[r, pk]; }
          ders[kk, r] = d; int tmp = s1; s1 = s2; s2 = tmp;
        }
      }
      int f = p;
      for (int kk = 1; kk <= nd; kk++) { for (int j = 0; j <= p; j++) ders[kk, j] *= f; f *= (p - kk); }
      return ders;
    }

    /// <summary>Homogeneous derivatives (dim values each) up to nd; with an origin o (dim 4), of the control points less o.</summary>
    public static double[][] EvalH(double[] cv, int dim, int n, int p, double[] K, double t, int nd, double[] o = null)
    {
      double[] U = Full(K);
      int k = Span(U, n, p, t);
      int ndd = Math.Min(nd, p);
      double[,] B = Ders(U, k, t, p, ndd);
      double[][] r = new double[nd + 1][];
      for (int d = 0; d <= nd; d++)
      {
        r[d] = new double[dim];
        if (d > ndd) continue;
        for (int j = 0; j <= p; j++)
        {
          int ci = (k - p + j) * dim;
          for (int c = 0; c < dim; c++) r[d][c] += B[d, j] * (o == null || c == 3 ? cv[ci + c] : cv[ci + c] - o[c] * cv[ci + 3]);
        }
      }
      return r;
    }

    /// <summary>Euclidean point and derivatives (up to 2) from homogeneous derivatives.</summary>
    public static GV[] Rational(double[][] h, int nd)
    {
      GV[] A = new GV[nd + 1]; double[] w = new double[nd + 1];
      for (int d = 0; d <= nd; d++) { A[d] = new GV(h[d][0], h[d][1], h[d][2]); w[d] = h[d][3]; }
      GV[] C = new GV[nd + 1];
      double w0 = w[0] == 0 ? 1 : w[0];
      C[0] = A[0] * (1 / w0);
      if (nd >= 1) C[1] = (A[1] - C[0] * w[1]) * (1 / w0);
      if (nd >= 2) C[2] = (A[2] - C[1] * (2 * w[1]) - C[0] * w[2]) * (1 / w0);
      return C;
    }

    public static int Multiplicity(double[] K, double u)
    {
      int m = 0; foreach (double k in K) if (k == u) m++; return m;
    }

    /// <summary>Inserts u once (Boehm); cv has dim values per point.</summary>
    public static void Insert(ref double[] cv, int dim, ref double[] K, int p, double u)
    {
      double[] U = Full(K);
      int n = cv.Length / dim;
      int k = Span(U, n, p, u);
      while (k + 1 < n && U[k + 1] <= u) k++;
      double[] Q = new double[(n + 1) * dim];
      for (int i = 0; i <= n; i++)
      {
        for (int c = 0; c < dim; c++)
        {
          if (i <= k - p) Q[i * dim + c] = cv[i * dim + c];
          else if (i >= k + 1) Q[i * dim + c] = cv[(i - 1) * dim + c];
          else
          {
            double den = U[i + p] - U[i];
            double a = den == 0 ? 0 : (u - U[i]) / den;
            Q[i * dim + c] = a * cv[i * dim + c] + (1 - a) * cv[(i - 1) * dim + c];
          }
        }
      }
      List<double> nk = new List<double>(K);
      int pos = 0; while (pos < nk.Count && nk[pos] <= u) pos++;
      nk.Insert(pos, u);
      cv = Q; K = nk.ToArray();
    }

    /// <summary>Part of a curve over [a,b] (inside the domain).</summary>
    public static void Sub(ref double[] cv, int dim, ref double[] K, int p, double a, double b)
    {
      while (Multiplicity(K, a) < p) Insert(ref cv, dim, ref K, p, a);
      while (Multiplicity(K, b) < p) Insert(ref cv, dim, ref K, p, b);
      int ja = Array.IndexOf(K, a), jb = Array.IndexOf(K, b);
      double[] ncv = new double[(jb - ja + 1) * dim];
      Array.Copy(cv, ja * dim, ncv, 0, ncv.Length);
      double[] nk = new double[jb - ja + p];
      Array.Copy(K, ja, nk, 0, nk.Length);
      cv = ncv; K = nk;
    }

    /// <summary>Raises the degree by one (via Bezier pieces); K must be clamped to its domain.</summary>
    public static void Elevate(ref double[] cv, int dim, ref double[] K, ref int p)
    {
      int n = cv.Length / dim;
      double t0 = K[p - 1], t1 = K[n - 1];
      Sub(ref cv, dim, ref K, p, t0, t1);
      List<double> brk = new List<double>();
      foreach (double k in K) if (brk.Count == 0 || brk[brk.Count - 1] != k) brk.Add(k);
      foreach (double k in brk) while (Multiplicity(K, k) < p) Insert(ref cv, dim, ref K, p, k);
      int segs = brk.Count - 1, q = p + 1;
      double[] ncv = new double[(segs * q + 1) * dim];
      for (int s = 0; s < segs; s++)
      {
        int b0 = s * p;
        for (int i = 0; i <= q; i++)
        {
          double al = (double)i / q;
          for (int c = 0; c < dim; c++)
          {
            double prev = i > 0 ? cv[(b0 + i - 1) * dim + c] : 0, cur = i <= p ? cv[(b0 + i) * dim + c] : 0;
            ncv[(s * q + i) * dim + c] = al * prev + (1 - al) * cur;
          }
        }
      }
      List<double> nk = new List<double>();
      for (int s = 0; s <= segs; s++) for (int m = 0; m < q; m++) nk.Add(brk[s]);
      cv = ncv; K = nk.ToArray(); p = q;
    }
  }

  public partial class OnNurbsCurve : OnCurve
  {
    /// <summary>
    /// This holds a Type object, whereas in openNURBS the class id is an ON_ClassId object.
    /// </summary>
    public static readonly object m_ON_NurbsCurve_class_id = typeof(OnNurbsCurve);
    internal int m_dim = 3;
    internal bool m_is_rat;
    internal int m_order;
    internal int m_cv_count;
    internal double[] m_knot = new double[0];
    internal double[] m_cv = new double[0];

    public OnNurbsCurve() { }
    public OnNurbsCurve(int dimension, bool bIsRational, int order, int cv_count) { Create(dimension, bIsRational, order, cv_count); }
    public OnNurbsCurve(IOnCurve src)
    {
      OnNurbsCurve n = src as OnNurbsCurve ?? (src == null ? null : src.NurbsCurve());
      if (n != null) CopyFrom(n);
    }

    internal void Create(int dimension, bool bIsRational, int order, int cv_count)
    {
      m_dim = dimension; m_is_rat = bIsRational; m_order = order; m_cv_count = cv_count;
      m_knot = new double[Math.Max(0, order + cv_count - 2)];
      // Each CV takes four doubles with weight 1, whatever the dimension and rational flag, unlike
      // openNURBS, whose CV stride is the dimension plus one only for rational curves.
      m_cv = new double[Math.Max(0, cv_count) * 4];
      for (int i = 0; i < cv_count; i++) m_cv[i * 4 + 3] = 1;
    }

    internal void CopyFrom(OnNurbsCurve n)
    {
      m_dim = n.m_dim; m_is_rat = n.m_is_rat; m_order = n.m_order; m_cv_count = n.m_cv_count;
      m_knot = (double[])n.m_knot.Clone(); m_cv = (double[])n.m_cv.Clone();
    }

    internal void Set(int order, double[] cv, double[] knots, bool rat)
    {
      m_order = order; m_cv = cv; m_knot = knots; m_cv_count = cv.Length / 4; m_is_rat = rat;
    }

    internal int Degree { get { return m_order - 1; } }
    internal GV CVPoint(int i) { double w = m_cv[i * 4 + 3]; if (w == 0) w = 1; return new GV(m_cv[i * 4] / w, m_cv[i * 4 + 1] / w, m_cv[i * 4 + 2] / w); }
    internal void SetCVPoint(int i, GV p, double w) { m_cv[i * 4] = p.X * w; m_cv[i * 4 + 1] = p.Y * w; m_cv[i * 4 + 2] = p.Z * w; m_cv[i * 4 + 3] = w; }

    public int CVCount() { return m_cv_count; }
    public void SetKnot(int knot_index, double knot_value) { m_knot[knot_index] = knot_value; }
    public void SetCV(int cv_index, IOn3dPoint point) { SetCVPoint(cv_index, GV.Of(point), 1.0); }
    public void SetCV(int cv_index, IOn4dPoint point)
    {
      m_cv[cv_index * 4] = point.x; m_cv[cv_index * 4 + 1] = point.y; m_cv[cv_index * 4 + 2] = point.z; m_cv[cv_index * 4 + 3] = point.w;
      if (point.w != 1.0) m_is_rat = true;
    }
    public bool GetCV(int cv_index, ref On3dPoint point)
    {
      if (cv_index < 0 || cv_index >= m_cv_count) return false;
      if (point == null) point = new On3dPoint();
      CVPoint(cv_index).CopyTo(point);
      return true;
    }
    public bool CreateClampedUniformNurbs(int dimension, int order, On3dPoint[] points)
    {
      if (points == null || order < 2 || points.Length < order) return false;
      int n = points.Length;
      Create(dimension, false, order, n);
      for (int i = 0; i < n; i++) SetCVPoint(i, GV.Of(points[i]), 1);
      for (int i = 0; i < m_knot.Length; i++) m_knot[i] = Math.Min(Math.Max(i - (order - 2), 0), n - order + 1);
      return true;
    }

    public bool CreatePeriodicUniformNurbs(int dimension, int order, On3dPoint[] points)
    {
      if (points == null || order < 2 || points.Length < order) return false;
      int n = points.Length, p = order - 1;
      Create(dimension, false, order, n + p);
      for (int i = 0; i < n + p; i++) SetCVPoint(i, GV.Of(points[i % n]), 1);
      for (int i = 0; i < m_knot.Length; i++) m_knot[i] = i - (p - 1);
      return true;
    }

    // ---------------------------------------------------------------- OnCurve kind
    internal override void Dom(out double t0, out double t1)
    {
      if (m_order < 2 || m_cv_count < m_order) { t0 = 0; t1 = 0; return; }
      t0 = m_knot[m_order - 2]; t1 = m_knot[m_cv_count - 1];
    }

    internal override GV[] Ev(double t, int nd)
    {
      // Summed about the first control point, so that far from the origin the derivatives keep the curve's own precision.
      double w = m_cv[3] == 0 ? 1 : m_cv[3];
      double[] o = { m_cv[0] / w, m_cv[1] / w, m_cv[2] / w };
      GV[] r = Nurbs.Rational(Nurbs.EvalH(m_cv, 4, m_cv_count, Degree, m_knot, t, nd, o), nd);
      r[0] = r[0] + new GV(o[0], o[1], o[2]);
      return r;
    }

    internal override List<double> Breaks(bool all)
    {
      List<double> l = new List<double>();
      double t0, t1; Dom(out t0, out t1);
      for (int i = 0; i < m_knot.Length; i++)
      {
        double k = m_knot[i];
        if (k <= t0 || k >= t1 || (l.Count > 0 && l[l.Count - 1] == k)) continue;
        if (all || Nurbs.Multiplicity(m_knot, k) >= Degree) l.Add(k);
      }
      return l;
    }

    public override bool IsValid()
    {
      if (m_order < 2 || m_cv_count < m_order || m_knot.Length != m_order + m_cv_count - 2) return false;
      for (int i = 1; i < m_knot.Length; i++) if (m_knot[i] < m_knot[i - 1]) return false;
      double t0, t1; Dom(out t0, out t1);
      if (!(t1 > t0)) return false;
      for (int i = 0; i < m_cv.Length; i++) if (double.IsNaN(m_cv[i]) || double.IsInfinity(m_cv[i])) return false;
      return true;
    }

    public override OnCurve DuplicateCurve() { OnNurbsCurve n = new OnNurbsCurve(); n.CopyFrom(this); return n; }
    internal override OnNurbsCurve ToNurbs() { return (OnNurbsCurve)DuplicateCurve(); }

    public override bool Transform(IOnXform xform)
    {
      for (int i = 0; i < m_cv_count; i++) SetCVPoint(i, CVPoint(i).XformPoint(xform), m_cv[i * 4 + 3] == 0 ? 1 : m_cv[i * 4 + 3]);
      return true;
    }

    public override void Reverse()
    {
      double[] cv = new double[m_cv.Length];
      for (int i = 0; i < m_cv_count; i++) Array.Copy(m_cv, i * 4, cv, (m_cv_count - 1 - i) * 4, 4);
      double[] k = new double[m_knot.Length];
      for (int i = 0; i < k.Length; i++) k[i] = -m_knot[k.Length - 1 - i];
      m_cv = cv; m_knot = k;
    }

    public override bool SetDomain(double t0, double t1)
    {
      double a, b; Dom(out a, out b);
      if (!(t1 > t0) || !(b > a)) return false;
      for (int i = 0; i < m_knot.Length; i++) m_knot[i] = t0 + (m_knot[i] - a) * (t1 - t0) / (b - a);
      return true;
    }

    public override bool Trim(IOnInterval domain)
    {
      double a = domain.Min(), b = domain.Max();
      double t0, t1; Dom(out t0, out t1);
      a = Math.Max(a, t0); b = Math.Min(b, t1);
      if (!(b > a)) return false;
      Nurbs.Sub(ref m_cv, 4, ref m_knot, Degree, a, b);
      m_cv_count = m_cv.Length / 4;
      return true;
    }

    internal override bool SetStartPoint(GV p) { SetCVPoint(0, p, m_cv[3] == 0 ? 1 : m_cv[3]); return true; }
    internal override bool SetEndPoint(GV p) { int i = m_cv_count - 1; SetCVPoint(i, p, m_cv[i * 4 + 3] == 0 ? 1 : m_cv[i * 4 + 3]); return true; }

    public override bool IsPeriodic()
    {
      int p = Degree, n = m_cv_count;
      if (!IsValid() || n < 2 * p) return false;
      for (int i = 0; i < p; i++)
        if (GV.Dist(CVPoint(i), CVPoint(n - p + i)) > 1e-12 * Math.Max(1.0, Scale()) || m_cv[i * 4 + 3] != m_cv[(n - p + i) * 4 + 3]) return false;
      for (int i = 0; i < 2 * p - 2; i++)
        if (Math.Abs((m_knot[i + 1] - m_knot[i]) - (m_knot[n - p + i] - m_knot[n - p + i - 1])) > 1e-12 * (1 + Math.Abs(m_knot[i]))) return false;
      return true;
    }

    /// <summary>A closed curve restarted at t: the piece t..end followed by start..t.</summary>
    public override bool ChangeClosedCurveSeam(double t)
    {
      if (!IsClosed()) return false;
      if (t <= T0 || t >= T1) return true;
      double len = T1 - T0;
      OnNurbsCurve a = new OnNurbsCurve(this), b = new OnNurbsCurve(this);
      if (!a.Trim(new OnInterval(t, T1)) || !b.Trim(new OnInterval(T0, t))) return false;
      b.SetDomain(T1, t + len);
      OnPolyCurve pc = new OnPolyCurve();
      pc.Append(a); pc.Append(b);
      OnNurbsCurve r = pc.ToNurbs();
      if (r == null) return false;
      r.SetDomain(t, t + len);
      CopyFrom(r);
      return true;
    }

    public override bool IsDeformable() { return true; }
    public override bool IsMorphable() { return true; }
    public override bool Morph(IOnSpaceMorph morph)
    {
      if (morph == null) return false;
      for (int i = 0; i < m_cv_count; i++)
      {
        On3dPoint q = morph.MorphPoint(CVPoint(i).Pt());
        if (q != null) SetCVPoint(i, GV.Of(q), m_cv[i * 4 + 3] == 0 ? 1 : m_cv[i * 4 + 3]);
      }
      return true;
    }

    internal override IEnumerable<GV> Hull() { for (int i = 0; i < m_cv_count; i++) yield return CVPoint(i); }

    /// <summary>Degree raised to at least p.</summary>
    internal void RaiseDegree(int p)
    {
      int d = Degree;
      while (d < p) Nurbs.Elevate(ref m_cv, 4, ref m_knot, ref d);
      m_order = d + 1; m_cv_count = m_cv.Length / 4;
    }
  }

  // ---------------------------------------------------------------- NURBS forms of the conics (the types of Circles.cs)

  internal static class Conics
  {
    /// <summary>Rational quadratic NURBS of a circular arc in plane pl, angles a0..a1, parameterised on a0..a1.</summary>
    public static OnNurbsCurve Arc(GPlane pl, double r, double a0, double a1)
    {
      double sweep = a1 - a0;
      int segs = Math.Max(1, (int)Math.Ceiling(Math.Abs(sweep) / (Math.PI / 2) - 1e-9));
      double da = sweep / segs, wm = Math.Cos(da / 2);
      double[] cv = new double[(2 * segs + 1) * 4];
      double[] K = new double[2 * segs + 2];
      OnNurbsCurve n = new OnNurbsCurve();
      n.Set(3, cv, K, true);
      for (int s = 0; s <= segs; s++)
      {
        double a = a0 + s * da;
        n.SetCVPoint(2 * s, pl.O + pl.X * (r * Math.Cos(a)) + pl.Y * (r * Math.Sin(a)), 1);
        if (s < segs)
        {
          double am = a + da / 2, rm = r / wm;
          n.SetCVPoint(2 * s + 1, pl.O + pl.X * (rm * Math.Cos(am)) + pl.Y * (rm * Math.Sin(am)), wm);
        }
        K[2 * s] = K[2 * s + 1] = a;
      }
      return n;
    }
  }

  public partial class OnArc
  {
    public int GetNurbForm(OnNurbsCurve nurbs_curve)
    {
      if (nurbs_curve == null) return 0;
      nurbs_curve.CopyFrom(new OnArcCurve(this).ToNurbs());
      return 2;
    }
  }

  public partial class OnCircle
  {
    public int GetNurbForm(OnNurbsCurve nurbs_curve)
    {
      if (nurbs_curve == null) return 0;
      nurbs_curve.CopyFrom(new OnArcCurve(this).ToNurbs());
      return 2;
    }
  }

  public partial class IOnEllipse
  {
    /// <summary>Rational form of the ellipse: the unit circle's form scaled along the axes.</summary>
    public int GetNurbForm(OnNurbsCurve nurbs_curve)
    {
      if (nurbs_curve == null) return 0;
      GPlane pl = GPlane.Of(plane);
      OnNurbsCurve n = Conics.Arc(new GPlane(new GV(0, 0, 0), new GV(1, 0, 0), new GV(0, 1, 0), new GV(0, 0, 1)), 1, 0, 2 * Math.PI);
      for (int i = 0; i < n.m_cv_count; i++)
      {
        GV p = n.CVPoint(i);
        n.SetCVPoint(i, pl.O + pl.X * (p.X * radius[0]) + pl.Y * (p.Y * radius[1]), n.m_cv[i * 4 + 3]);
      }
      nurbs_curve.CopyFrom(n);
      return 2;
    }
  }
}
