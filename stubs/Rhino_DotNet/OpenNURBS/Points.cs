// Stand-in for the CAD host SDK's geometry library (RMA.OpenNURBS): points and vectors.
// A small working replacement written from the plug-in's call sites; the math is computed for real.
using System;

#pragma warning disable 660, 661

namespace RMA.OpenNURBS
{
  /// <summary>Holder of the library's shared enums.</summary>
  public abstract partial class IOn
  {
    /// <summary>
    /// This stub declares only the first few continuity values; the library's enum goes on past
    /// G2_continuous with further kinds, such as locus continuity, that code here cannot name.
    /// </summary>
    public enum continuity
    {
      unknown_continuity = 0,
      C0_continuous = 1,
      C1_continuous = 2,
      C2_continuous = 3,
      G1_continuous = 4,
      G2_continuous = 5
    }

    public enum coordinate_system
    {
      world_cs = 0,
      camera_cs = 1,
      clip_cs = 2,
      screen_cs = 3
    }

    /// <summary>
    /// This stub keeps only a subset of the library's object type flags; the library also defines
    /// flags such as layer, material, light and annotation objects, which any_object still covers
    /// bitwise here.
    /// </summary>
    [Flags]
    public enum object_type
    {
      unknown_object_type = 0,
      point_object = 1,
      pointset_object = 2,
      curve_object = 4,
      surface_object = 8,
      brep_object = 0x10,
      mesh_object = 0x20,
      polysrf_filter = 0x60000000,
      any_object = unchecked((int)0xFFFFFFFF)
    }

    public enum unit_system
    {
      no_unit_system = 0,
      microns = 1,
      millimeters = 2,
      centimeters = 3,
      meters = 4,
      kilometers = 5,
      microinches = 6,
      mils = 7,
      inches = 8,
      feet = 9,
      miles = 10,
      custom_unit_system = 11,
      angstroms = 12,
      nanometers = 13,
      decimeters = 14,
      dekameters = 15,
      hectometers = 16,
      megameters = 17,
      gigameters = 18,
      yards = 19,
      printer_point = 20,
      printer_pica = 21,
      nautical_mile = 22,
      astronomical = 23,
      lightyears = 24,
      parsecs = 25
    }

    internal const double ZeroTolerance = 2.3283064365386962890625e-10;
    internal const double DefaultAngleTolerance = Math.PI / 180.0;
  }

  // ---------------------------------------------------------------- 2d / 2f
  public abstract partial class IOn2dPoint
  {
    public double x { get; set; }
    public double y { get; set; }
  }

  public partial class On2dPoint : IOn2dPoint
  {
    public On2dPoint() { }
    public On2dPoint(double x, double y) { this.x = x; this.y = y; }
  }

  public abstract partial class IOn2dVector
  {
    public double x { get; set; }
    public double y { get; set; }
  }

  public abstract partial class IOn2fPoint
  {
    public float x { get; set; }
    public float y { get; set; }
  }

  public abstract partial class IOn2fVector
  {
    public float x { get; set; }
    public float y { get; set; }
  }

  public partial class On2fVector : IOn2fVector
  {
    public On2fVector() { }
    public On2fVector(float x, float y) { this.x = x; this.y = y; }

    public static On2fVector operator *(On2fVector v, float s) { return new On2fVector(v.x * s, v.y * s); }
    public static On2fVector operator *(float s, On2fVector v) { return new On2fVector(v.x * s, v.y * s); }
  }

  // ---------------------------------------------------------------- 3d point
  public abstract partial class IOn3dPoint
  {
    public double x { get; set; }
    public double y { get; set; }
    public double z { get; set; }

    public double DistanceTo(IOn3dPoint p)
    {
      double dx = p.x - x, dy = p.y - y, dz = p.z - z;
      return Math.Sqrt(dx * dx + dy * dy + dz * dz);
    }

    public override string ToString() { return string.Format("{0},{1},{2}", x, y, z); }

    public static On3dPoint operator +(IOn3dPoint a, IOn3dVector b) { return new On3dPoint(a.x + b.x, a.y + b.y, a.z + b.z); }
    public static On3dPoint operator +(IOn3dPoint a, IOn3dPoint b) { return new On3dPoint(a.x + b.x, a.y + b.y, a.z + b.z); }
    public static On3dPoint operator +(IOn3dPoint a, double d) { return new On3dPoint(a.x + d, a.y + d, a.z + d); }
    public static On3dVector operator -(IOn3dPoint a, IOn3dPoint b) { return new On3dVector(a.x - b.x, a.y - b.y, a.z - b.z); }
    public static On3dPoint operator -(IOn3dPoint a, IOn3dVector b) { return new On3dPoint(a.x - b.x, a.y - b.y, a.z - b.z); }
    public static On3dPoint operator *(IOn3dPoint a, double d) { return new On3dPoint(a.x * d, a.y * d, a.z * d); }
    public static On3dPoint operator *(double d, IOn3dPoint a) { return new On3dPoint(a.x * d, a.y * d, a.z * d); }
    public static double operator *(IOn3dPoint a, IOn3dPoint b) { return a.x * b.x + a.y * b.y + a.z * b.z; }
    public static double operator *(IOn3dPoint a, IOn3dVector b) { return a.x * b.x + a.y * b.y + a.z * b.z; }
    public static On3dPoint operator /(IOn3dPoint a, double d) { return new On3dPoint(a.x / d, a.y / d, a.z / d); }

    internal static int Compare(double ax, double ay, double az, double bx, double by, double bz)
    {
      if (ax != bx) return ax < bx ? -1 : 1;
      if (ay != by) return ay < by ? -1 : 1;
      if (az != bz) return az < bz ? -1 : 1;
      return 0;
    }

    public static bool operator ==(IOn3dPoint a, IOn3dPoint b)
    {
      if (ReferenceEquals(a, b)) return true;
      if (ReferenceEquals(a, null) || ReferenceEquals(b, null)) return false;
      return a.x == b.x && a.y == b.y && a.z == b.z;
    }
    public static bool operator !=(IOn3dPoint a, IOn3dPoint b) { return !(a == b); }
    public static bool operator <(IOn3dPoint a, IOn3dPoint b) { return Compare(a.x, a.y, a.z, b.x, b.y, b.z) < 0; }
    public static bool operator >(IOn3dPoint a, IOn3dPoint b) { return Compare(a.x, a.y, a.z, b.x, b.y, b.z) > 0; }
    public static bool operator <=(IOn3dPoint a, IOn3dPoint b) { return Compare(a.x, a.y, a.z, b.x, b.y, b.z) <= 0; }
    public static bool operator >=(IOn3dPoint a, IOn3dPoint b) { return Compare(a.x, a.y, a.z, b.x, b.y, b.z) >= 0; }
  }

  public partial class On3dPoint : IOn3dPoint
  {
    public On3dPoint() { }
    public On3dPoint(double x, double y, double z) { this.x = x; this.y = y; this.z = z; }
    public On3dPoint(IOn3dPoint p) { x = p.x; y = p.y; z = p.z; }
    public On3dPoint(IOn3dVector v) { x = v.x; y = v.y; z = v.z; }

    public void Set(double x, double y, double z) { this.x = x; this.y = y; this.z = z; }

    public void Transform(IOnXform xform)
    {
      double[,] m = xform.m;
      double px = x, py = y, pz = z;
      double w = m[3, 0] * px + m[3, 1] * py + m[3, 2] * pz + m[3, 3];
      if (w == 0.0) w = 1.0;
      double iw = 1.0 / w;
      x = iw * (m[0, 0] * px + m[0, 1] * py + m[0, 2] * pz + m[0, 3]);
      y = iw * (m[1, 0] * px + m[1, 1] * py + m[1, 2] * pz + m[1, 3]);
      z = iw * (m[2, 0] * px + m[2, 1] * py + m[2, 2] * pz + m[2, 3]);
    }

    public static implicit operator On3dPoint(IOn3dVector v) { return v == null ? null : new On3dPoint(v.x, v.y, v.z); }
  }

  // ---------------------------------------------------------------- 3d vector
  public abstract partial class IOn3dVector
  {
    public double x { get; set; }
    public double y { get; set; }
    public double z { get; set; }

    public double Length() { return Math.Sqrt(x * x + y * y + z * z); }
    public double LengthSquared() { return x * x + y * y + z * z; }
    public double MaximumCoordinate() { return Math.Max(Math.Abs(x), Math.Max(Math.Abs(y), Math.Abs(z))); }
    public bool IsZero() { return x == 0.0 && y == 0.0 && z == 0.0; }
    public bool IsTiny() { return IsTiny(IOn.ZeroTolerance); }
    public bool IsTiny(double tiny_tol) { return Math.Abs(x) <= tiny_tol && Math.Abs(y) <= tiny_tol && Math.Abs(z) <= tiny_tol; }

    /// <summary>+1 parallel, -1 anti-parallel, 0 not parallel (or a zero vector).</summary>
    public int IsParallelTo(IOn3dVector v) { return IsParallelTo(v, IOn.DefaultAngleTolerance); }
    public int IsParallelTo(IOn3dVector v, double angle_tolerance)
    {
      double ll = Length() * v.Length();
      if (ll <= 0.0) return 0;
      double cos = (x * v.x + y * v.y + z * v.z) / ll;
      double c = Math.Cos(angle_tolerance);
      if (cos >= c) return 1;
      if (cos <= -c) return -1;
      return 0;
    }

    public override string ToString() { return string.Format("{0},{1},{2}", x, y, z); }

    public static On3dVector operator +(IOn3dVector a, IOn3dVector b) { return new On3dVector(a.x + b.x, a.y + b.y, a.z + b.z); }
    public static On3dVector operator -(IOn3dVector a, IOn3dVector b) { return new On3dVector(a.x - b.x, a.y - b.y, a.z - b.z); }
    public static On3dVector operator -(IOn3dVector a) { return new On3dVector(-a.x, -a.y, -a.z); }
    public static On3dVector operator *(IOn3dVector a, double d) { return new On3dVector(a.x * d, a.y * d, a.z * d); }
    public static On3dVector operator *(double d, IOn3dVector a) { return new On3dVector(a.x * d, a.y * d, a.z * d); }
    public static double operator *(IOn3dVector a, IOn3dVector b) { return a.x * b.x + a.y * b.y + a.z * b.z; }
    public static On3dVector operator /(IOn3dVector a, double d) { return new On3dVector(a.x / d, a.y / d, a.z / d); }
    public static On3dPoint operator +(IOn3dVector a, IOn3dPoint b) { return new On3dPoint(a.x + b.x, a.y + b.y, a.z + b.z); }
    public static On3dVector operator -(IOn3dVector a, IOn3dPoint b) { return new On3dVector(a.x - b.x, a.y - b.y, a.z - b.z); }
    public static double operator *(IOn3dVector a, IOn3dPoint b) { return a.x * b.x + a.y * b.y + a.z * b.z; }

    public static bool operator ==(IOn3dVector a, IOn3dVector b)
    {
      if (ReferenceEquals(a, b)) return true;
      if (ReferenceEquals(a, null) || ReferenceEquals(b, null)) return false;
      return a.x == b.x && a.y == b.y && a.z == b.z;
    }
    public static bool operator !=(IOn3dVector a, IOn3dVector b) { return !(a == b); }
    public static bool operator <(IOn3dVector a, IOn3dVector b) { return IOn3dPoint.Compare(a.x, a.y, a.z, b.x, b.y, b.z) < 0; }
    public static bool operator >(IOn3dVector a, IOn3dVector b) { return IOn3dPoint.Compare(a.x, a.y, a.z, b.x, b.y, b.z) > 0; }
    public static bool operator <=(IOn3dVector a, IOn3dVector b) { return IOn3dPoint.Compare(a.x, a.y, a.z, b.x, b.y, b.z) <= 0; }
    public static bool operator >=(IOn3dVector a, IOn3dVector b) { return IOn3dPoint.Compare(a.x, a.y, a.z, b.x, b.y, b.z) >= 0; }
  }

  public partial class On3dVector : IOn3dVector
  {
    public On3dVector() { }
    public On3dVector(double x, double y, double z) { this.x = x; this.y = y; this.z = z; }
    public On3dVector(IOn3dVector v) { x = v.x; y = v.y; z = v.z; }

    public void Set(double x, double y, double z) { this.x = x; this.y = y; this.z = z; }

    public bool Unitize()
    {
      double l = Length();
      if (l > 0.0 && !double.IsInfinity(l))
      {
        x /= l; y /= l; z /= l;
        return true;
      }
      x = y = z = 0.0;
      return false;
    }

    public void Reverse() { x = -x; y = -y; z = -z; }

    public void Rotate(double angle_radians, IOn3dVector axis)
    {
      OnXform r = new OnXform();
      r.Rotation(angle_radians, axis, new On3dPoint(0, 0, 0));
      Transform(r);
    }

    /// <summary>Vectors take the linear part of the transform only.</summary>
    public void Transform(IOnXform xform)
    {
      double[,] m = xform.m;
      double vx = x, vy = y, vz = z;
      x = m[0, 0] * vx + m[0, 1] * vy + m[0, 2] * vz;
      y = m[1, 0] * vx + m[1, 1] * vy + m[1, 2] * vz;
      z = m[2, 0] * vx + m[2, 1] * vy + m[2, 2] * vz;
    }

    internal static On3dVector Cross(IOn3dVector a, IOn3dVector b)
    {
      return new On3dVector(a.y * b.z - a.z * b.y, a.z * b.x - a.x * b.z, a.x * b.y - a.y * b.x);
    }

    internal static On3dVector Unit(IOn3dVector a)
    {
      On3dVector v = new On3dVector(a);
      v.Unitize();
      return v;
    }
  }

  // ---------------------------------------------------------------- 3f / 4d / 4f
  public abstract partial class IOn3fPoint
  {
    public float x { get; set; }
    public float y { get; set; }
    public float z { get; set; }
  }

  public partial class On3fPoint : IOn3fPoint
  {
    public On3fPoint() { }
    public On3fPoint(float x, float y, float z) { this.x = x; this.y = y; this.z = z; }
  }

  public abstract partial class IOn3fVector
  {
    public float x { get; set; }
    public float y { get; set; }
    public float z { get; set; }
  }

  public partial class On3fVector : IOn3fVector
  {
    public On3fVector() { }
    public On3fVector(float x, float y, float z) { this.x = x; this.y = y; this.z = z; }
  }

  public abstract partial class IOn4dPoint
  {
    public double x { get; set; }
    public double y { get; set; }
    public double z { get; set; }
    public double w { get; set; }
  }

  public partial class On4dPoint : IOn4dPoint
  {
    public On4dPoint() { }
    public On4dPoint(double x, double y, double z, double w) { this.x = x; this.y = y; this.z = z; this.w = w; }
  }

  public abstract partial class IOn4fPoint
  {
    public float x { get; set; }
    public float y { get; set; }
    public float z { get; set; }
    public float w { get; set; }
  }
}
