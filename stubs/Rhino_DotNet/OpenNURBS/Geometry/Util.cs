// Stand-in for the CAD host SDK's geometry library (RMA.OpenNURBS): shared helpers, OnUtil, intersection
// events, space morphs, mass properties and small data holders. Written from the plug-in's call sites.
using System;
using System.Collections;
using System.Collections.Generic;

namespace RMA.OpenNURBS
{
  /// <summary>Internal 3d math value used by the curve, surface, mesh and brep code.</summary>
  internal struct GV
  {
    public double X, Y, Z;
    public GV(double x, double y, double z) { X = x; Y = y; Z = z; }
    public static GV Of(IOn3dPoint p) { return new GV(p.x, p.y, p.z); }
    public static GV Of(IOn3dVector p) { return new GV(p.x, p.y, p.z); }
    public On3dPoint Pt() { return new On3dPoint(X, Y, Z); }
    public On3dVector Vec() { return new On3dVector(X, Y, Z); }
    public static GV operator +(GV a, GV b) { return new GV(a.X + b.X, a.Y + b.Y, a.Z + b.Z); }
    public static GV operator -(GV a, GV b) { return new GV(a.X - b.X, a.Y - b.Y, a.Z - b.Z); }
    public static GV operator -(GV a) { return new GV(-a.X, -a.Y, -a.Z); }
    public static GV operator *(GV a, double s) { return new GV(a.X * s, a.Y * s, a.Z * s); }
    public static GV operator *(double s, GV a) { return new GV(a.X * s, a.Y * s, a.Z * s); }
    public static double Dot(GV a, GV b) { return a.X * b.X + a.Y * b.Y + a.Z * b.Z; }
    public static GV Cross(GV a, GV b) { return new GV(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X); }
    public double Length { get { return Math.Sqrt(X * X + Y * Y + Z * Z); } }
    public GV Unit() { double l = Length; return l > 0 ? this * (1.0 / l) : new GV(0, 0, 0); }
    public static double Dist(GV a, GV b) { return (a - b).Length; }

    public GV XformPoint(IOnXform xf)
    {
      double[,] m = xf.m;
      double w = m[3, 0] * X + m[3, 1] * Y + m[3, 2] * Z + m[3, 3];
      if (w == 0.0) w = 1.0;
      return new GV((m[0, 0] * X + m[0, 1] * Y + m[0, 2] * Z + m[0, 3]) / w,
                    (m[1, 0] * X + m[1, 1] * Y + m[1, 2] * Z + m[1, 3]) / w,
                    (m[2, 0] * X + m[2, 1] * Y + m[2, 2] * Z + m[2, 3]) / w);
    }
    public GV XformVector(IOnXform xf)
    {
      double[,] m = xf.m;
      return new GV(m[0, 0] * X + m[0, 1] * Y + m[0, 2] * Z, m[1, 0] * X + m[1, 1] * Y + m[1, 2] * Z, m[2, 0] * X + m[2, 1] * Y + m[2, 2] * Z);
    }
    public void CopyTo(IOn3dPoint p) { if (p != null) { p.x = X; p.y = Y; p.z = Z; } }
    public void CopyTo(IOn3dVector p) { if (p != null) { p.x = X; p.y = Y; p.z = Z; } }
  }

  /// <summary>A plane as origin and unit axes (internal).</summary>
  internal struct GPlane
  {
    public GV O, X, Y, Z;
    public GPlane(GV o, GV x, GV y, GV z) { O = o; X = x; Y = y; Z = z; }
    public static GPlane Of(IOnPlane p) { return new GPlane(GV.Of(p.origin), GV.Of(p.xaxis), GV.Of(p.yaxis), GV.Of(p.zaxis)); }
    public GV At(double u, double v) { return O + X * u + Y * v; }
    public OnPlane ToPlane() { OnPlane p = new OnPlane(); CopyTo(p); return p; }
    public void CopyTo(OnPlane p)
    {
      if (p == null) return;
      p.origin = O.Pt(); p.xaxis = X.Vec(); p.yaxis = Y.Vec(); p.zaxis = Z.Vec();
      p.UpdateEquation();
    }
    /// <summary>Frame from an origin and a (not necessarily unit) x direction and a second in-plane direction.</summary>
    public static bool Frame(GV o, GV dx, GV dy, out GPlane pl)
    {
      GV z = GV.Cross(dx, dy);
      pl = new GPlane();
      if (dx.Length == 0 || z.Length < 1e-14 * dx.Length * Math.Max(dy.Length, 1e-300)) return false;
      GV x = dx.Unit(); z = z.Unit();
      pl = new GPlane(o, x, GV.Cross(z, x), z);
      return true;
    }
  }

  internal static class G
  {
    public static double Min(IOnInterval i) { return i.Min(); }
    public static double Max(IOnInterval i) { return i.Max(); }
    /// <summary>t carried into [lo, hi) by whole periods hi - lo (a parameter past a closed curve's or surface's seam).</summary>
    public static double Wrap(double t, double lo, double hi) { double p = hi - lo; return lo + ((t - lo) % p + p) % p; }

    public static OnBoundingBox Box(IEnumerable<GV> pts)
    {
      bool any = false;
      GV lo = new GV(), hi = new GV();
      foreach (GV p in pts)
      {
        if (!any) { lo = hi = p; any = true; continue; }
        lo = new GV(Math.Min(lo.X, p.X), Math.Min(lo.Y, p.Y), Math.Min(lo.Z, p.Z));
        hi = new GV(Math.Max(hi.X, p.X), Math.Max(hi.Y, p.Y), Math.Max(hi.Z, p.Z));
      }
      if (!any) return new OnBoundingBox();
      return new OnBoundingBox(lo.Pt(), hi.Pt());
    }

    public static void CopyBox(OnBoundingBox src, OnBoundingBox dst)
    {
      if (dst == null) return;
      dst.m_min = new On3dPoint(src.m_min);
      dst.m_max = new On3dPoint(src.m_max);
    }

    /// <summary>Gauss-Legendre nodes/weights on [-1,1] (8 points).</summary>
    public static readonly double[] GX = { -0.9602898564975363, -0.7966664774136267, -0.5255324099163290, -0.1834346424956498, 0.1834346424956498, 0.5255324099163290, 0.7966664774136267, 0.9602898564975363 };
    public static readonly double[] GW = { 0.1012285362903763, 0.2223810344533745, 0.3137066458778873, 0.3626837833783620, 0.3626837833783620, 0.3137066458778873, 0.2223810344533745, 0.1012285362903763 };

    /// <summary>Integral of f over [a,b] with 8-point Gauss.</summary>
    public static double Gauss(Func<double, double> f, double a, double b)
    {
      double s = 0, c = 0.5 * (a + b), r = 0.5 * (b - a);
      for (int i = 0; i < 8; i++) s += GW[i] * r * f(c + r * GX[i]);
      return s;
    }

    /// <summary>Integral of f over [a,b] whose Gauss value is w: the halves, each halved again until they agree with it to tol (depth times at most).</summary>
    public static double Integrate(Func<double, double> f, double a, double b, double w, double tol, int depth)
    {
      double m = 0.5 * (a + b), l = Gauss(f, a, m), r = Gauss(f, m, b);
      if (depth <= 0 || Math.Abs(l + r - w) <= tol) return l + r;
      return Integrate(f, a, m, l, tol, depth - 1) + Integrate(f, m, b, r, tol, depth - 1);
    }
  }

  /// <summary>A growable list used for the brep and mesh component tables (m_F, m_E, m_V, m_N ...).</summary>
  public partial class OnTable<T> : IEnumerable<T>
  {
    internal readonly List<T> m_items = new List<T>();
    public int Count() { return m_items.Count; }
    public T this[int index] { get { return m_items[index]; } set { m_items[index] = value; } }
    public void Append(T item) { m_items.Add(item); }
    public IEnumerator<T> GetEnumerator() { return m_items.GetEnumerator(); }
    IEnumerator IEnumerable.GetEnumerator() { return m_items.GetEnumerator(); }
  }

  // ---------------------------------------------------------------- geometry base, points

  public abstract partial class IOnGeometry
  {
    public abstract OnBoundingBox BoundingBox();
    public abstract IOn.object_type ObjectType();
  }

  public abstract partial class IOnPoint : IOnGeometry
  {
    public On3dPoint point = new On3dPoint();
    public override OnBoundingBox BoundingBox() { return new OnBoundingBox(new On3dPoint(point), new On3dPoint(point)); }
    public override IOn.object_type ObjectType() { return IOn.object_type.point_object; }
  }

  public partial class OnPoint : IOnPoint
  {
    public OnPoint() { }
    public OnPoint(IOn3dPoint p) { point = new On3dPoint(p); }
  }

  public abstract partial class IOnPointCloud : IOnGeometry
  {
    internal readonly List<On3dPoint> m_P = new List<On3dPoint>();
    public int PointCount() { return m_P.Count; }
    public override OnBoundingBox BoundingBox() { List<GV> l = new List<GV>(); foreach (On3dPoint p in m_P) l.Add(GV.Of(p)); return G.Box(l); }
    public override IOn.object_type ObjectType() { return IOn.object_type.pointset_object; }
  }

  // ---------------------------------------------------------------- space morph

  public abstract partial class IOnSpaceMorph
  {
    public abstract On3dPoint MorphPoint(IOn3dPoint point);
  }

  public abstract partial class OnSpaceMorph : IOnSpaceMorph
  {
    internal bool m_preserve_structure, m_quick_preview;
    protected OnSpaceMorph() { }
    public void SetPreserveStructure(bool bPreserveStructure) { m_preserve_structure = bPreserveStructure; }
    public void SetQuickPreview(bool bQuickPreview) { m_quick_preview = bQuickPreview; }
  }

  // ---------------------------------------------------------------- intersection events

  public partial class OnX_EVENT
  {
    public double[] m_a = new double[2];
    public double[] m_b = new double[4];
    public On3dPoint[] m_pointA = { new On3dPoint(), new On3dPoint() };
    public On3dPoint[] m_pointB = { new On3dPoint(), new On3dPoint() };
    internal bool m_overlap;
    public bool IsOverlapEvent() { return m_overlap; }
    public double get_m_a(int i) { return m_a[i]; }
    public double get_m_b(int i) { return m_b[i]; }
    public On3dPoint get_m_pointA(int i) { return m_pointA[i]; }
    public On3dPoint get_m_pointB(int i) { return m_pointB[i]; }
  }

  public partial class ArrayOnX_EVENT : OnTable<OnX_EVENT>
  {
    public ArrayOnX_EVENT() { }
    public OnX_EVENT First() { return m_items.Count > 0 ? m_items[0] : null; }
    public void Destroy() { m_items.Clear(); }
  }

  // ---------------------------------------------------------------- data holders

  public partial class OnMassProperties
  {
    internal double m_area, m_volume;
    internal On3dPoint m_centroid = new On3dPoint();
    public OnMassProperties() { }
    public double Area() { return m_area; }
    public double Volume() { return m_volume; }
    public On3dPoint Centroid() { return new On3dPoint(m_centroid); }
  }

  public partial class OnInstanceDefinition
  {
    internal string m_name = "";
    public OnInstanceDefinition() { }
    public void SetName(string name) { m_name = name ?? ""; }
  }

  public abstract partial class IOn3dmObjectAttributes
  {
    public Guid m_uuid;
  }

  public partial class On3dmObjectAttributes : IOn3dmObjectAttributes
  {
    public On3dmObjectAttributes() { }
  }

  public partial class OnObjRef
  {
    public Guid m_uuid;
  }

  // ---------------------------------------------------------------- OnUtil

  public partial class OnUtil
  {
    public static readonly double On_DEGREES_TO_RADIANS = Math.PI / 180.0;
    public static readonly double On_SQRT_EPSILON = 1.490116119385000000e-8;
    public static readonly double On_ZERO_TOLERANCE = IOn.ZeroTolerance;
    public static readonly On3dVector On_UNSET_VECTOR = new On3dVector(-1.23432101234321e+308, -1.23432101234321e+308, -1.23432101234321e+308);

    public static On3dVector ON_CrossProduct(IOn3dVector a, IOn3dVector b) { return GV.Cross(GV.Of(a), GV.Of(b)).Vec(); }

    /// <summary>Line / plane: parameter of the line where it meets the plane.</summary>
    public static bool ON_Intersect(IOnLine line, IOnPlane plane, ref double line_t)
    {
      GPlane p = GPlane.Of(plane);
      GV a = GV.Of(line.from), d = GV.Of(line.to) - a;
      double den = GV.Dot(d, p.Z);
      if (Math.Abs(den) < 1e-14 * Math.Max(d.Length, 1e-300)) return false;
      line_t = GV.Dot(p.O - a, p.Z) / den;
      return true;
    }

    /// <summary>Plane / plane: the line where they meet.</summary>
    public static bool ON_Intersect(IOnPlane a, IOnPlane b, OnLine line)
    {
      GPlane A = GPlane.Of(a), B = GPlane.Of(b);
      GV d = GV.Cross(A.Z, B.Z);
      if (d.Length < 1e-12) return false;
      double da = GV.Dot(A.Z, A.O), db = GV.Dot(B.Z, B.O);
      // point on both planes: p = (da (nb x d) + db (d x na)) / |d|^2
      GV p = (GV.Cross(B.Z, d) * da + GV.Cross(d, A.Z) * db) * (1.0 / GV.Dot(d, d));
      GV u = d.Unit();
      if (line != null) { line.from = p.Pt(); line.to = (p + u).Pt(); }
      return true;
    }

    /// <summary>Three planes: their common point.</summary>
    public static bool ON_Intersect(IOnPlane a, IOnPlane b, IOnPlane c, On3dPoint point)
    {
      GPlane A = GPlane.Of(a), B = GPlane.Of(b), C = GPlane.Of(c);
      GV bc = GV.Cross(B.Z, C.Z);
      double det = GV.Dot(A.Z, bc);
      if (Math.Abs(det) < 1e-12) return false;
      GV p = (bc * GV.Dot(A.Z, A.O) + GV.Cross(C.Z, A.Z) * GV.Dot(B.Z, B.O) + GV.Cross(A.Z, B.Z) * GV.Dot(C.Z, C.O)) * (1.0 / det);
      p.CopyTo(point);
      return true;
    }

    /// <summary>Principal curvatures from the first and second derivatives and the unit normal.</summary>
    public static bool ON_EvPrincipalCurvatures(IOn3dVector Ds, IOn3dVector Dt, IOn3dVector Dss, IOn3dVector Dst, IOn3dVector Dtt, IOn3dVector N,
      ref double gauss, ref double mean, ref double kappa1, ref double kappa2, On3dVector K1, On3dVector K2)
    {
      GV su = GV.Of(Ds), sv = GV.Of(Dt), n = GV.Of(N).Unit();
      double E = GV.Dot(su, su), F = GV.Dot(su, sv), Gg = GV.Dot(sv, sv);
      double L = GV.Dot(GV.Of(Dss), n), M = GV.Dot(GV.Of(Dst), n), Nn = GV.Dot(GV.Of(Dtt), n);
      double det = E * Gg - F * F;
      // At a singular point (one derivative only rounding, a pole) the forms can't be divided.
      if (!(det > 0) || Math.Min(E, Gg) < 1e-16 * Math.Max(E, Gg)) return false;
      gauss = (L * Nn - M * M) / det;
      mean = (E * Nn - 2 * F * M + Gg * L) / (2 * det);
      double disc = Math.Sqrt(Math.Max(0.0, mean * mean - gauss));
      kappa1 = mean + disc; kappa2 = mean - disc;
      // principal directions: (L - k E) a + (M - k F) b = 0
      GV[] dirs = new GV[2];
      double[] ks = { kappa1, kappa2 };
      for (int i = 0; i < 2; i++)
      {
        double k = ks[i], a1 = L - k * E, b1 = M - k * F, a2 = M - k * F, b2 = Nn - k * Gg;
        GV d = Math.Abs(a1) + Math.Abs(b1) >= Math.Abs(a2) + Math.Abs(b2) ? su * (-b1) + sv * a1 : su * (-b2) + sv * a2;
        if (d.Length < 1e-300) d = i == 0 ? su : GV.Cross(n, dirs[0]);
        dirs[i] = d.Unit();
      }
      if (Math.Abs(disc) < 1e-14) { dirs[0] = su.Unit(); dirs[1] = GV.Cross(n, dirs[0]).Unit(); }
      dirs[0].CopyTo(K1); dirs[1].CopyTo(K2);
      return true;
    }

    /// <summary>A box brep from its 8 corners (bottom counter-clockwise, then top).</summary>
    public static OnBrep ON_BrepBox(On3dPoint[] corners)
    {
      if (corners == null || corners.Length < 8) return null;
      return OnBrep.FromBox(corners);
    }

    /// <summary>Chains curves whose ends meet within tolerance (reversing pieces as needed) into poly curves.</summary>
    public static void ON_JoinCurves(OnCurve[] curves, out OnCurve[] joined, double tolerance)
    {
      List<OnCurve> rest = new List<OnCurve>(), outl = new List<OnCurve>();
      if (curves != null) foreach (OnCurve c in curves) if (c != null && c.IsValid()) rest.Add(c.DuplicateCurve());
      double tol = Math.Max(tolerance, 1e-12);
      Func<OnCurve, GV> S = c => c.Ev(c.T0, 0)[0], E = c => c.Ev(c.T1, 0)[0];
      while (rest.Count > 0)
      {
        LinkedList<OnCurve> chain = new LinkedList<OnCurve>();
        chain.AddLast(rest[0]); rest.RemoveAt(0);
        bool grew = true;
        while (grew && !(chain.Count > 1 && GV.Dist(E(chain.Last.Value), S(chain.First.Value)) <= tol))
        {
          grew = false;
          for (int i = 0; i < rest.Count && !grew; i++)
          {
            OnCurve c = rest[i];
            GV end = E(chain.Last.Value), start = S(chain.First.Value);
            if (GV.Dist(S(c), end) <= tol) { chain.AddLast(c); grew = true; }
            else if (GV.Dist(E(c), end) <= tol) { c.Reverse(); chain.AddLast(c); grew = true; }
            else if (GV.Dist(E(c), start) <= tol) { chain.AddFirst(c); grew = true; }
            else if (GV.Dist(S(c), start) <= tol) { c.Reverse(); chain.AddFirst(c); grew = true; }
            if (grew) rest.RemoveAt(i);
          }
        }
        if (chain.Count == 1) { outl.Add(chain.First.Value); continue; }
        OnPolyCurve p = new OnPolyCurve();
        foreach (OnCurve c in chain) p.AppendAndMatch(c);
        outl.Add(p);
      }
      joined = outl.ToArray();
    }
  }
}
