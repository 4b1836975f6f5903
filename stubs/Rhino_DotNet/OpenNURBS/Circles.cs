// Stand-in for the CAD host SDK's geometry library (RMA.OpenNURBS): circles, arcs and ellipses.
// A small working replacement written from the plug-in's call sites; the math is computed for real.
using System;

namespace RMA.OpenNURBS
{
  /// <summary>Circle: centre at plane.origin, in the plane; angle 0 on plane.xaxis, angle pi/2 on plane.yaxis.</summary>
  public abstract partial class IOnCircle
  {
    private OnPlane m_plane = new OnPlane();

    public OnPlane plane { get { return m_plane; } set { m_plane = new OnPlane(value); } }
    public double radius { get; set; } = 1.0;

    public virtual bool IsValid()
    {
      return radius > 0.0 && !double.IsInfinity(radius) && m_plane.IsValid();
    }

    public double Circumference() { return 2.0 * Math.PI * Math.Abs(radius); }

    /// <summary>Point at an angle in radians.</summary>
    internal On3dPoint PointAtAngle(double t)
    {
      return m_plane.PointAt(radius * Math.Cos(t), radius * Math.Sin(t));
    }

    /// <summary>Unit tangent at an angle in radians (direction of increasing angle).</summary>
    internal On3dVector TangentAtAngle(double t)
    {
      On3dVector v = m_plane.xaxis * (-Math.Sin(t)) + m_plane.yaxis * Math.Cos(t);
      v.Unitize();
      return v;
    }

    /// <summary>Angle in [0, 2pi) of the projection of a point.</summary>
    internal double AngleOf(IOn3dPoint p)
    {
      On3dVector d = p - m_plane.origin;
      double a = Math.Atan2(d * m_plane.yaxis, d * m_plane.xaxis);
      if (a < 0.0) a += 2.0 * Math.PI;
      return a;
    }

    /// <summary>Box of the part of the circle between angles a0 and a1 (a0 &lt; a1), from the ends and the axis extremes.</summary>
    internal OnBoundingBox AngleBox(double a0, double a1)
    {
      OnBoundingBox b = new OnBoundingBox();
      b.Set(PointAtAngle(a0), false);
      b.Set(PointAtAngle(a1), true);
      On3dVector X = m_plane.xaxis, Y = m_plane.yaxis;
      double[] xs = { X.x, X.y, X.z }, ys = { Y.x, Y.y, Y.z };
      for (int i = 0; i < 3; i++)
      {
        // x_i(t) = r (cos t X_i + sin t Y_i) has its extremes at atan2(Y_i, X_i) and that plus pi
        if (xs[i] == 0.0 && ys[i] == 0.0) continue;
        double t0 = Math.Atan2(ys[i], xs[i]);
        for (int k = 0; k < 2; k++)
        {
          double t = t0 + k * Math.PI;
          // bring t to the first value at or above a0
          t = a0 + (((t - a0) % (2.0 * Math.PI)) + 2.0 * Math.PI) % (2.0 * Math.PI);
          if (t <= a1) b.Set(PointAtAngle(t), true);
        }
      }
      return b;
    }

    public virtual bool GetTightBoundingBox(OnBoundingBox tight_bbox, bool grow_box = false)
    {
      return SetBox(tight_bbox, AngleBox(0.0, 2.0 * Math.PI), grow_box);
    }

    internal static bool SetBox(OnBoundingBox target, OnBoundingBox box, bool grow_box)
    {
      if (target == null) return false;
      if (grow_box && target.IsValid()) target.Union(box);
      else { target.m_min = box.m_min; target.m_max = box.m_max; }
      return box.IsValid();
    }

    /// <summary>Frame (centre, axes) of the circle through three points, with angles increasing from p0 through p1 to p2.</summary>
    internal static bool Frame3(IOn3dPoint p0, IOn3dPoint p1, IOn3dPoint p2, out OnPlane plane, out double radius)
    {
      plane = null; radius = 0.0;
      On3dVector a = p0 - p2, b = p1 - p2;
      On3dVector axb = On3dVector.Cross(a, b);
      double l2 = axb.LengthSquared();
      if (l2 <= 1e-24 * (a.LengthSquared() * b.LengthSquared()) || l2 == 0.0) return false;
      On3dVector w = a.LengthSquared() * b - b.LengthSquared() * a;
      On3dPoint c = p2 + On3dVector.Cross(w, axb) / (2.0 * l2);
      On3dVector z = On3dVector.Cross(p1 - p0, p2 - p1);
      On3dVector x = p0 - c;
      radius = x.Length();
      OnPlane pl = new OnPlane();
      if (!pl.SetFrame(c, x, On3dVector.Cross(z, x))) return false;
      plane = pl;
      return true;
    }

    /// <summary>Frame of the circle through start with tangent dir there, passing through end.</summary>
    internal static bool FrameTangent(IOn3dPoint start, IOn3dVector dir, IOn3dPoint end, out OnPlane plane, out double radius)
    {
      plane = null; radius = 0.0;
      On3dVector T = On3dVector.Unit(dir);
      On3dVector chord = end - start;
      if (T.IsZero() || chord.IsTiny()) return false;
      On3dVector n = chord - T * (chord * T);
      if (!n.Unitize()) return false;
      double cn = chord * n;
      if (cn <= 0.0) return false;
      radius = chord.LengthSquared() / (2.0 * cn);
      On3dPoint c = start + n * radius;
      OnPlane pl = new OnPlane();
      // x towards the start point, y along the tangent there
      if (!pl.SetFrame(c, start - c, T)) return false;
      plane = pl;
      return true;
    }
  }

  public partial class OnCircle : IOnCircle
  {
    /// <summary>Unit circle in the world XY plane.</summary>
    public OnCircle() { }

    public OnCircle(IOnPlane plane, double radius) { this.plane = new OnPlane(plane); this.radius = radius; }

    public OnCircle(IOnCircle circle) { plane = circle.plane; radius = circle.radius; }

    /// <summary>Circle through three points.</summary>
    public OnCircle(IOn3dPoint p0, IOn3dPoint p1, IOn3dPoint p2)
    {
      OnPlane pl; double r;
      if (IOnCircle.Frame3(p0, p1, p2, out pl, out r)) { plane = pl; radius = r; }
    }

    /// <summary>Circle through start, tangent to dir there, and through end.</summary>
    public bool Create(IOn3dPoint start, IOn3dVector dir, IOn3dPoint end)
    {
      OnPlane pl; double r;
      if (!IOnCircle.FrameTangent(start, dir, end, out pl, out r)) return false;
      plane = pl; radius = r;
      return true;
    }

    /// <summary>Moves the plane; the radius scales with the transform's scale along the circle's x axis.</summary>
    public virtual bool Transform(IOnXform xform)
    {
      On3dPoint c = new On3dPoint(plane.origin);
      On3dPoint px = plane.PointAt(radius, 0.0);
      On3dPoint py = plane.PointAt(0.0, radius);
      c.Transform(xform); px.Transform(xform); py.Transform(xform);
      OnPlane pl = new OnPlane();
      bool ok = pl.SetFrame(c, px - c, py - c);
      if (!ok) return false;
      radius = c.DistanceTo(px);
      plane = pl;
      return true;
    }

    public bool Translate(IOn3dVector delta)
    {
      plane.Translate(delta);
      return true;
    }
  }

  /// <summary>Arc: a circle and an increasing angle interval (radians).</summary>
  public abstract partial class IOnArc : OnCircle
  {
    internal OnInterval m_angle = new OnInterval(0.0, 2.0 * Math.PI);

    public OnInterval DomainRadians() { return new OnInterval(m_angle); }
    public OnInterval DomainDegrees() { return new OnInterval(m_angle.m_t[0] * 180.0 / Math.PI, m_angle.m_t[1] * 180.0 / Math.PI); }
    public double AngleRadians() { return m_angle.m_t[1] - m_angle.m_t[0]; }
    public double AngleDegrees() { return AngleRadians() * 180.0 / Math.PI; }
    public double Length() { return Math.Abs(AngleRadians() * radius); }
    public On3dPoint Center() { return new On3dPoint(plane.origin); }

    public bool IsCircle() { return Math.Abs(Math.Abs(AngleRadians()) - 2.0 * Math.PI) <= 1e-10; }

    public override bool IsValid()
    {
      double a = AngleRadians();
      return base.IsValid() && a > 0.0 && a <= 2.0 * Math.PI + 1e-10;
    }

    public override bool GetTightBoundingBox(OnBoundingBox tight_bbox, bool grow_box = false)
    {
      return SetBox(tight_bbox, AngleBox(m_angle.Min(), m_angle.Max()), grow_box);
    }
  }

  public partial class OnArc : IOnArc
  {
    /// <summary>Unit circle in world XY as a full turn.</summary>
    public OnArc() { }

    public OnArc(IOnArc arc) { plane = arc.plane; radius = arc.radius; m_angle = arc.DomainRadians(); }

    public OnArc(IOnCircle circle, double angle_radians)
    {
      plane = circle.plane; radius = circle.radius;
      m_angle = new OnInterval(0.0, angle_radians);
    }

    public OnArc(IOnCircle circle, IOnInterval angle_interval_radians)
    {
      plane = circle.plane; radius = circle.radius;
      m_angle = new OnInterval(angle_interval_radians);
    }

    public OnArc(IOnPlane plane, double radius, double angle_radians)
    {
      this.plane = new OnPlane(plane); this.radius = radius;
      m_angle = new OnInterval(0.0, angle_radians);
    }

    /// <summary>Arc from start through mid to end.</summary>
    public OnArc(IOn3dPoint start, IOn3dPoint mid, IOn3dPoint end)
    {
      OnPlane pl; double r;
      if (!IOnCircle.Frame3(start, mid, end, out pl, out r)) return;
      plane = pl; radius = r;
      double a = AngleOf(end);
      m_angle = new OnInterval(0.0, a > 0.0 ? a : 2.0 * Math.PI);
    }

    /// <summary>Arc that starts at start with tangent dir and ends at end.</summary>
    public new bool Create(IOn3dPoint start, IOn3dVector dir, IOn3dPoint end)
    {
      OnPlane pl; double r;
      if (!IOnCircle.FrameTangent(start, dir, end, out pl, out r)) return false;
      plane = pl; radius = r;
      double a = AngleOf(end);
      m_angle = new OnInterval(0.0, a > 0.0 ? a : 2.0 * Math.PI);
      return true;
    }

    public bool SetAngleIntervalRadians(IOnInterval angle_interval)
    {
      m_angle = new OnInterval(angle_interval);
      return IsValid();
    }
  }

  public abstract partial class IOnEllipse
  {
    private OnPlane m_plane = new OnPlane();

    public OnPlane plane { get { return m_plane; } set { m_plane = new OnPlane(value); } }
    /// <summary>radius[0] along plane.xaxis, radius[1] along plane.yaxis.</summary>
    public double[] radius = { 1.0, 1.0 };

    internal On3dPoint PointAtAngle(double t)
    {
      return m_plane.PointAt(radius[0] * Math.Cos(t), radius[1] * Math.Sin(t));
    }
  }

  public partial class OnEllipse : IOnEllipse
  {
    public OnEllipse() { }
    public OnEllipse(IOnPlane plane, double r0, double r1) { this.plane = new OnPlane(plane); radius[0] = r0; radius[1] = r1; }
  }
}
