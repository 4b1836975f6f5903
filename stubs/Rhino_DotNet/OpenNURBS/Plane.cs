// Stand-in for the CAD host SDK's geometry library (RMA.OpenNURBS): planes and construction planes.
// A small working replacement written from the plug-in's call sites; the math is computed for real.
using System;

#pragma warning disable 660, 661

namespace RMA.OpenNURBS
{
  /// <summary>Implicit plane equation x*X + y*Y + z*Z + d = 0.</summary>
  public partial class IOnPlaneEquation
  {
    public double x { get; set; }
    public double y { get; set; }
    public double z { get; set; }
    public double d { get; set; }
  }

  public abstract partial class IOnPlane
  {
    private On3dPoint m_origin = new On3dPoint(0, 0, 0);
    private On3dVector m_xaxis = new On3dVector(1, 0, 0);
    private On3dVector m_yaxis = new On3dVector(0, 1, 0);
    private On3dVector m_zaxis = new On3dVector(0, 0, 1);

    public On3dPoint origin { get { return m_origin; } set { m_origin = new On3dPoint(value); } }
    public On3dVector xaxis { get { return m_xaxis; } set { m_xaxis = new On3dVector(value); } }
    public On3dVector yaxis { get { return m_yaxis; } set { m_yaxis = new On3dVector(value); } }
    public On3dVector zaxis { get { return m_zaxis; } set { m_zaxis = new On3dVector(value); } }

    /// <summary>The equation of the plane through origin with normal zaxis (derived on every read).</summary>
    public IOnPlaneEquation plane_equation
    {
      get
      {
        IOnPlaneEquation e = new IOnPlaneEquation();
        e.x = m_zaxis.x; e.y = m_zaxis.y; e.z = m_zaxis.z;
        e.d = -(m_zaxis.x * m_origin.x + m_zaxis.y * m_origin.y + m_zaxis.z * m_origin.z);
        return e;
      }
    }

    /// <summary>Unit, mutually perpendicular, right-handed axes and a finite origin.</summary>
    public bool IsValid()
    {
      const double tol = 1e-8;
      if (double.IsNaN(m_origin.x + m_origin.y + m_origin.z) || double.IsInfinity(m_origin.x + m_origin.y + m_origin.z)) return false;
      if (Math.Abs(m_xaxis.Length() - 1.0) > tol || Math.Abs(m_yaxis.Length() - 1.0) > tol || Math.Abs(m_zaxis.Length() - 1.0) > tol) return false;
      if (Math.Abs(m_xaxis * m_yaxis) > tol || Math.Abs(m_yaxis * m_zaxis) > tol || Math.Abs(m_zaxis * m_xaxis) > tol) return false;
      return On3dVector.Cross(m_xaxis, m_yaxis) * m_zaxis > 0.0;
    }

    public On3dPoint PointAt(double s, double t)
    {
      return new On3dPoint(m_origin.x + s * m_xaxis.x + t * m_yaxis.x,
                           m_origin.y + s * m_xaxis.y + t * m_yaxis.y,
                           m_origin.z + s * m_xaxis.z + t * m_yaxis.z);
    }

    public On3dPoint PointAt(double s, double t, double c)
    {
      return new On3dPoint(m_origin.x + s * m_xaxis.x + t * m_yaxis.x + c * m_zaxis.x,
                           m_origin.y + s * m_xaxis.y + t * m_yaxis.y + c * m_zaxis.y,
                           m_origin.z + s * m_xaxis.z + t * m_yaxis.z + c * m_zaxis.z);
    }

    /// <summary>Plane coordinates (s,t) of the point's projection onto the plane.</summary>
    public bool ClosestPointTo(IOn3dPoint point, ref double s, ref double t)
    {
      if (point == null) return false;
      On3dVector v = point - m_origin;
      double lx = m_xaxis.LengthSquared(), ly = m_yaxis.LengthSquared();
      if (lx <= 0.0 || ly <= 0.0) return false;
      s = (v * m_xaxis) / lx;
      t = (v * m_yaxis) / ly;
      return true;
    }

    public On3dPoint ClosestPointTo(IOn3dPoint point)
    {
      double s = 0.0, t = 0.0;
      ClosestPointTo(point, ref s, ref t);
      return PointAt(s, t);
    }

    /// <summary>Signed distance along the normal.</summary>
    public double DistanceTo(IOn3dPoint point)
    {
      return (point - m_origin) * m_zaxis;
    }

    public static bool operator ==(IOnPlane a, IOnPlane b)
    {
      if (ReferenceEquals(a, b)) return true;
      if (ReferenceEquals(a, null) || ReferenceEquals(b, null)) return false;
      return a.m_origin == b.m_origin && a.m_xaxis == b.m_xaxis && a.m_yaxis == b.m_yaxis && a.m_zaxis == b.m_zaxis;
    }
    public static bool operator !=(IOnPlane a, IOnPlane b) { return !(a == b); }

    /// <summary>Sets origin and a right-handed orthonormal frame from an x direction and a direction in the plane
    /// (a zero or parallel direction leaves the plane invalid).</summary>
    internal bool SetFrame(IOn3dPoint o, IOn3dVector xdir, IOn3dVector ydir)
    {
      On3dVector x = On3dVector.Unit(xdir);
      On3dVector y = ydir - x * (ydir * x);
      bool ok = !x.IsZero() & y.Unitize();
      m_origin = new On3dPoint(o);
      m_xaxis = x;
      m_yaxis = y;
      m_zaxis = On3dVector.Cross(x, y);
      m_zaxis.Unitize();
      return ok;
    }

    /// <summary>Sets origin and a frame with the given normal (a zero normal leaves the plane invalid).</summary>
    internal bool SetNormal(IOn3dPoint o, IOn3dVector normal)
    {
      m_origin = new On3dPoint(o);
      On3dVector z = On3dVector.Unit(normal);
      m_zaxis = z;
      if (z.IsZero()) return false;
      // start from the world axis least aligned with the normal and make it perpendicular
      double ax = Math.Abs(z.x), ay = Math.Abs(z.y), az = Math.Abs(z.z);
      On3dVector a = (ax <= ay && ax <= az) ? new On3dVector(1, 0, 0) : (ay <= az ? new On3dVector(0, 1, 0) : new On3dVector(0, 0, 1));
      On3dVector x = a - z * (a * z);
      x.Unitize();
      m_zaxis = z;
      m_xaxis = x;
      m_yaxis = On3dVector.Cross(z, x);
      m_yaxis.Unitize();
      return true;
    }
  }

  public partial class OnPlane : IOnPlane
  {
    /// <summary>The world XY plane.</summary>
    public OnPlane() { }

    public OnPlane(IOnPlane plane)
    {
      origin = plane.origin; xaxis = plane.xaxis; yaxis = plane.yaxis; zaxis = plane.zaxis;
    }

    /// <summary>Origin and normal.</summary>
    public OnPlane(IOn3dPoint origin, IOn3dVector normal) { SetNormal(origin, normal); }

    /// <summary>Origin, x direction and a second direction in the plane.</summary>
    public OnPlane(IOn3dPoint origin, IOn3dVector x_dir, IOn3dVector y_dir) { SetFrame(origin, x_dir, y_dir); }

    /// <summary>Origin, a point on the x axis and a point in the plane.</summary>
    public OnPlane(IOn3dPoint origin, IOn3dPoint x_point, IOn3dPoint plane_point)
    {
      SetFrame(origin, x_point - origin, plane_point - origin);
    }

    public static OnPlane World_xy { get { return new OnPlane(); } }

    /// <summary>The equation is derived from origin and zaxis on every read, so there is nothing to cache.</summary>
    public void UpdateEquation() { }

    /// <summary>Swaps the x and y axes and reverses the normal.</summary>
    public void Flip()
    {
      On3dVector t = xaxis;
      xaxis = yaxis;
      yaxis = t;
      zaxis = -zaxis;
    }

    public void Rotate(double angle_radians, IOn3dVector axis, IOn3dPoint center)
    {
      OnXform r = new OnXform();
      r.Rotation(angle_radians, axis, center);
      Transform(r);
    }

    public void Translate(IOn3dVector delta)
    {
      origin = origin + delta;
    }

    /// <summary>Moves the origin as a point and the axes as vectors, then rebuilds an orthonormal frame.</summary>
    public bool Transform(IOnXform xform)
    {
      On3dPoint o = new On3dPoint(origin);
      o.Transform(xform);
      On3dVector x = new On3dVector(xaxis);
      On3dVector y = new On3dVector(yaxis);
      x.Transform(xform);
      y.Transform(xform);
      return SetFrame(o, x, y);
    }
  }

  public partial class On3dmConstructionPlane
  {
    public OnPlane m_plane = new OnPlane();
    public double m_grid_spacing = 1.0;
    public int m_grid_line_count = 70;
    public int m_grid_thick_frequency = 5;

    public On3dmConstructionPlane() { }
  }
}
