// Stand-in for the CAD host SDK's geometry library (RMA.OpenNURBS): axis-aligned bounding boxes.
// A small working replacement written from the plug-in's call sites; the math is computed for real.
using System;

namespace RMA.OpenNURBS
{
  public abstract partial class IOnBoundingBox
  {
    // An empty box has min above max, so it is not valid until a point or box is added.
    private On3dPoint m_pmin = new On3dPoint(1, 1, 1);
    private On3dPoint m_pmax = new On3dPoint(-1, -1, -1);

    public On3dPoint m_min { get { return m_pmin; } set { m_pmin = new On3dPoint(value); } }
    public On3dPoint m_max { get { return m_pmax; } set { m_pmax = new On3dPoint(value); } }

    public On3dPoint Min() { return m_pmin; }
    public On3dPoint Max() { return m_pmax; }
    public On3dPoint Center() { return new On3dPoint(0.5 * (m_pmin.x + m_pmax.x), 0.5 * (m_pmin.y + m_pmax.y), 0.5 * (m_pmin.z + m_pmax.z)); }
    public On3dVector Diagonal() { return m_pmax - m_pmin; }

    public bool IsValid()
    {
      return m_pmin.x <= m_pmax.x && m_pmin.y <= m_pmax.y && m_pmin.z <= m_pmax.z &&
             !double.IsNaN(m_pmin.x + m_pmin.y + m_pmin.z + m_pmax.x + m_pmax.y + m_pmax.z);
    }

    /// <summary>0 a proper box, 1 flat, 2 a line, 3 a point, 4 not valid.</summary>
    public int IsDegenerate()
    {
      if (!IsValid()) return 4;
      On3dVector d = Diagonal();
      double tol = 1e-12 * Math.Max(1.0, Math.Max(Math.Abs(d.x), Math.Max(Math.Abs(d.y), Math.Abs(d.z))));
      int n = 0;
      if (d.x <= tol) n++;
      if (d.y <= tol) n++;
      if (d.z <= tol) n++;
      return n;
    }

    /// <summary>Corner with x from min (0) or max (1), likewise y and z.</summary>
    public On3dPoint Corner(int x_index, int y_index, int z_index)
    {
      return new On3dPoint(x_index == 0 ? m_pmin.x : m_pmax.x, y_index == 0 ? m_pmin.y : m_pmax.y, z_index == 0 ? m_pmin.z : m_pmax.z);
    }

    /// <summary>The eight corners: the bottom face counter-clockwise from min, then the top face the same way.</summary>
    public bool GetCorners(On3dPointArray corners)
    {
      corners.Empty();
      for (int k = 0; k < 2; k++)
      {
        corners.Append(Corner(0, 0, k));
        corners.Append(Corner(1, 0, k));
        corners.Append(Corner(1, 1, k));
        corners.Append(Corner(0, 1, k));
      }
      return IsValid();
    }

    public bool IsPointIn(IOn3dPoint p)
    {
      return p.x >= m_pmin.x && p.x <= m_pmax.x && p.y >= m_pmin.y && p.y <= m_pmax.y && p.z >= m_pmin.z && p.z <= m_pmax.z;
    }

    public On3dPoint ClosestPoint(IOn3dPoint p)
    {
      return new On3dPoint(Math.Min(Math.Max(p.x, m_pmin.x), m_pmax.x),
                           Math.Min(Math.Max(p.y, m_pmin.y), m_pmax.y),
                           Math.Min(Math.Max(p.z, m_pmin.z), m_pmax.z));
    }
  }

  public partial class OnBoundingBox : IOnBoundingBox
  {
    /// <summary>An empty (not valid) box.</summary>
    public OnBoundingBox() { }

    public OnBoundingBox(IOnBoundingBox other) { m_min = other.m_min; m_max = other.m_max; }

    public OnBoundingBox(IOn3dPoint min, IOn3dPoint max) { m_min = new On3dPoint(min); m_max = new On3dPoint(max); }

    /// <summary>Grows this box to hold the other; a not valid box counts as empty.</summary>
    public bool Union(IOnBoundingBox other)
    {
      if (other == null || !other.IsValid()) return IsValid();
      if (!IsValid())
      {
        m_min = other.m_min; m_max = other.m_max;
        return true;
      }
      m_min = new On3dPoint(Math.Min(m_min.x, other.m_min.x), Math.Min(m_min.y, other.m_min.y), Math.Min(m_min.z, other.m_min.z));
      m_max = new On3dPoint(Math.Max(m_max.x, other.m_max.x), Math.Max(m_max.y, other.m_max.y), Math.Max(m_max.z, other.m_max.z));
      return true;
    }

    /// <summary>With grow_box set (and a valid box) the box grows to hold the point, otherwise it becomes the point.</summary>
    public bool Set(IOn3dPoint point, bool grow_box)
    {
      if (grow_box && IsValid())
      {
        m_min = new On3dPoint(Math.Min(m_min.x, point.x), Math.Min(m_min.y, point.y), Math.Min(m_min.z, point.z));
        m_max = new On3dPoint(Math.Max(m_max.x, point.x), Math.Max(m_max.y, point.y), Math.Max(m_max.z, point.z));
      }
      else
      {
        m_min = new On3dPoint(point);
        m_max = new On3dPoint(point);
      }
      return true;
    }

    /// <summary>Box of a set of points; empty when there are none.</summary>
    internal static OnBoundingBox Of(System.Collections.Generic.IEnumerable<IOn3dPoint> points)
    {
      OnBoundingBox b = new OnBoundingBox();
      foreach (IOn3dPoint p in points) b.Set(p, true);
      return b;
    }
  }
}
