// Stand-in for the CAD host SDK's geometry library (RMA.OpenNURBS): lines and polylines.
// A small working replacement written from the plug-in's call sites; the math is computed for real.
using System;

namespace RMA.OpenNURBS
{
  public abstract partial class IOnLine
  {
    private On3dPoint m_from = new On3dPoint(0, 0, 0);
    private On3dPoint m_to = new On3dPoint(0, 0, 0);

    public On3dPoint from { get { return m_from; } set { m_from = new On3dPoint(value); } }
    public On3dPoint to { get { return m_to; } set { m_to = new On3dPoint(value); } }

    public bool IsValid()
    {
      return m_from != m_to && !double.IsNaN(m_from.x + m_from.y + m_from.z + m_to.x + m_to.y + m_to.z);
    }

    public double Length() { return m_from.DistanceTo(m_to); }

    /// <summary>to - from.</summary>
    public On3dVector Direction() { return m_to - m_from; }

    /// <summary>Unit direction.</summary>
    public On3dVector Tangent()
    {
      On3dVector v = Direction();
      v.Unitize();
      return v;
    }

    /// <summary>(1-t)*from + t*to.</summary>
    public On3dPoint PointAt(double t)
    {
      double s = 1.0 - t;
      return new On3dPoint(s * m_from.x + t * m_to.x, s * m_from.y + t * m_to.y, s * m_from.z + t * m_to.z);
    }

    /// <summary>Parameter of the foot of the perpendicular on the infinite line.</summary>
    public bool ClosestPointTo(IOn3dPoint point, ref double t)
    {
      On3dVector d = Direction();
      double l2 = d.LengthSquared();
      if (l2 <= 0.0) { t = 0.0; return false; }
      t = ((point - m_from) * d) / l2;
      return true;
    }

    /// <summary>Foot of the perpendicular on the infinite line.</summary>
    public On3dPoint ClosestPointTo(IOn3dPoint point)
    {
      double t = 0.0;
      ClosestPointTo(point, ref t);
      return PointAt(t);
    }

    /// <summary>Distance to the nearest point of the segment.</summary>
    public double DistanceTo(IOn3dPoint point)
    {
      double t = 0.0;
      ClosestPointTo(point, ref t);
      t = Math.Min(1.0, Math.Max(0.0, t));
      return PointAt(t).DistanceTo(point);
    }

    public OnBoundingBox BoundingBox()
    {
      OnBoundingBox b = new OnBoundingBox();
      b.Set(m_from, false);
      b.Set(m_to, true);
      return b;
    }
  }

  public partial class OnLine : IOnLine
  {
    public OnLine() { }
    public OnLine(IOn3dPoint from, IOn3dPoint to) { this.from = new On3dPoint(from); this.to = new On3dPoint(to); }
    public OnLine(IOnLine line) { from = line.from; to = line.to; }

    public bool Transform(IOnXform xform)
    {
      from.Transform(xform);
      to.Transform(xform);
      return true;
    }

    public bool Translate(IOn3dVector delta)
    {
      from = from + delta;
      to = to + delta;
      return true;
    }
  }

  public abstract partial class IOnPolyline : IOn3dPointArray
  {
  }

  public partial class OnPolyline : IOnPolyline
  {
    public OnPolyline() { }
    public OnPolyline(IOn3dPointArray points) { foreach (On3dPoint p in points) m_a.Add(new On3dPoint(p)); }

    public void Append(IOn3dPoint p) { m_a.Add(new On3dPoint(p)); }
    public void Append(double x, double y, double z) { m_a.Add(new On3dPoint(x, y, z)); }

    public void SetCapacity(int capacity) { if (capacity >= m_a.Count) m_a.Capacity = capacity; }
    public void Shrink() { m_a.TrimExcess(); }

    /// <summary>At least three segments and the last point on the first.</summary>
    public bool IsClosed()
    {
      return m_a.Count >= 4 && m_a[0] == m_a[m_a.Count - 1];
    }

    /// <summary>Removes consecutive duplicate points; returns how many went.</summary>
    public int Clean()
    {
      int removed = 0;
      for (int i = m_a.Count - 1; i > 0; i--)
      {
        if (m_a[i] == m_a[i - 1])
        {
          m_a.RemoveAt(i);
          removed++;
        }
      }
      return removed;
    }

    /// <summary>Nearest point on any of the segments.</summary>
    public On3dPoint ClosestPointTo(IOn3dPoint point)
    {
      if (m_a.Count == 0) return null;
      On3dPoint best = new On3dPoint(m_a[0]);
      double bestD = best.DistanceTo(point);
      for (int i = 1; i < m_a.Count; i++)
      {
        OnLine seg = new OnLine(m_a[i - 1], m_a[i]);
        double t = 0.0;
        seg.ClosestPointTo(point, ref t);
        On3dPoint q = seg.PointAt(Math.Min(1.0, Math.Max(0.0, t)));
        double d = q.DistanceTo(point);
        if (d < bestD) { bestD = d; best = q; }
      }
      return best;
    }
  }
}
