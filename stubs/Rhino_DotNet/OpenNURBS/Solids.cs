// Stand-in for the CAD host SDK's geometry library (RMA.OpenNURBS): spheres, cones, cylinders and tori (their data).
// A small working replacement written from the plug-in's call sites; the surface forms are built with the curve/surface types.
using System;

namespace RMA.OpenNURBS
{
  /// <summary>Sphere: centre at plane.origin.</summary>
  public abstract partial class IOnSphere
  {
    private OnPlane m_plane = new OnPlane();

    public OnPlane plane { get { return m_plane; } set { m_plane = new OnPlane(value); } }
    public double radius { get; set; } = 1.0;
  }

  public partial class OnSphere : IOnSphere
  {
    public OnSphere() { }
    public OnSphere(IOn3dPoint center, double radius)
    {
      plane = new OnPlane(center, new On3dVector(1, 0, 0), new On3dVector(0, 1, 0));
      this.radius = radius;
    }
  }

  /// <summary>Cone: apex at plane.origin, base circle of the given radius at plane.origin + height*plane.zaxis.</summary>
  public abstract partial class IOnCone
  {
    private OnPlane m_plane = new OnPlane();

    public OnPlane plane { get { return m_plane; } set { m_plane = new OnPlane(value); } }
    public double height { get; set; } = 1.0;
    public double radius { get; set; } = 1.0;

    public On3dPoint ApexPoint() { return new On3dPoint(m_plane.origin); }
  }

  public partial class OnCone : IOnCone
  {
    public OnCone() { }
    public OnCone(IOnPlane plane, double height, double radius) { this.plane = new OnPlane(plane); this.height = height; this.radius = radius; }
  }

  /// <summary>Cylinder: the circle swept along its normal from height[0] to height[1].</summary>
  public partial class OnCylinder
  {
    public OnCircle circle = new OnCircle();
    public double[] height = { 0.0, 1.0 };

    public OnCylinder() { }
    public OnCylinder(IOnCircle circle, double height)
    {
      this.circle = new OnCircle(circle);
      this.height[0] = 0.0;
      this.height[1] = height;
    }
  }

  /// <summary>Torus: centre at plane.origin, the tube's centre circle of major_radius in the plane.</summary>
  public abstract partial class IOnTorus
  {
    private OnPlane m_plane = new OnPlane();

    public OnPlane plane { get { return m_plane; } set { m_plane = new OnPlane(value); } }
    public double major_radius { get; set; } = 1.0;
    public double minor_radius { get; set; } = 0.5;
  }
}
