// Stand-in for the CAD host SDK's geometry library (RMA.OpenNURBS): simple arrays of numbers and points.
// A small working replacement written from the plug-in's call sites.
using System;
using System.Collections;
using System.Collections.Generic;

namespace RMA.OpenNURBS
{
  public partial class Arraydouble : IEnumerable<double>
  {
    internal List<double> m_a = new List<double>();

    public Arraydouble() { }

    public int Count() { return m_a.Count; }
    public double this[int index] { get { return m_a[index]; } set { m_a[index] = value; } }

    public IEnumerator<double> GetEnumerator() { return m_a.GetEnumerator(); }
    IEnumerator IEnumerable.GetEnumerator() { return m_a.GetEnumerator(); }
  }

  public partial class Arrayint : IEnumerable<int>
  {
    internal List<int> m_a = new List<int>();

    public Arrayint() { }

    public IEnumerator<int> GetEnumerator() { return m_a.GetEnumerator(); }
    IEnumerator IEnumerable.GetEnumerator() { return m_a.GetEnumerator(); }
  }

  public partial class ArrayOn2dPoint : IEnumerable<On2dPoint>
  {
    internal List<On2dPoint> m_a = new List<On2dPoint>();

    public ArrayOn2dPoint() { }

    public void Append(IOn2dPoint p) { m_a.Add(new On2dPoint(p.x, p.y)); }
    public void Append(double x, double y) { m_a.Add(new On2dPoint(x, y)); }

    public IEnumerator<On2dPoint> GetEnumerator() { return m_a.GetEnumerator(); }
    IEnumerator IEnumerable.GetEnumerator() { return m_a.GetEnumerator(); }
  }

  public partial class ArrayOn3dPoint : IEnumerable<On3dPoint>
  {
    internal List<On3dPoint> m_a;

    public ArrayOn3dPoint() { m_a = new List<On3dPoint>(); }
    public ArrayOn3dPoint(int capacity) { m_a = new List<On3dPoint>(Math.Max(0, capacity)); }

    public void Append(IOn3dPoint p) { m_a.Add(new On3dPoint(p)); }
    public int Count() { return m_a.Count; }
    public On3dPoint this[int index] { get { return m_a[index]; } set { m_a[index] = new On3dPoint(value); } }

    public IEnumerator<On3dPoint> GetEnumerator() { return m_a.GetEnumerator(); }
    IEnumerator IEnumerable.GetEnumerator() { return m_a.GetEnumerator(); }
  }

  /// <summary>Points kept by reference: the indexer gives the stored point, so callers can edit it in place.</summary>
  public abstract partial class IOn3dPointArray : IEnumerable<On3dPoint>
  {
    internal List<On3dPoint> m_a = new List<On3dPoint>();

    /// <summary>One coordinate of every point, indexed by point: X(i), Y(i), Z(i) read and write.</summary>
    public sealed class Coordinate
    {
      private readonly IOn3dPointArray m_owner;
      private readonly int m_axis;
      internal Coordinate(IOn3dPointArray owner, int axis) { m_owner = owner; m_axis = axis; }

      public double this[int index]
      {
        get
        {
          On3dPoint p = m_owner.m_a[index];
          return m_axis == 0 ? p.x : (m_axis == 1 ? p.y : p.z);
        }
        set
        {
          On3dPoint p = m_owner.m_a[index];
          if (m_axis == 0) p.x = value; else if (m_axis == 1) p.y = value; else p.z = value;
        }
      }
    }

    public Coordinate X { get { return new Coordinate(this, 0); } }
    public Coordinate Y { get { return new Coordinate(this, 1); } }
    public Coordinate Z { get { return new Coordinate(this, 2); } }

    public int Count() { return m_a.Count; }

    public On3dPoint this[int index] { get { return m_a[index]; } set { m_a[index] = new On3dPoint(value); } }

    public On3dPoint First() { return m_a.Count > 0 ? m_a[0] : null; }

    public OnBoundingBox BoundingBox() { return OnBoundingBox.Of(m_a); }

    public bool Transform(IOnXform xform)
    {
      foreach (On3dPoint p in m_a) p.Transform(xform);
      return true;
    }

    internal void Empty() { m_a.Clear(); }

    public IEnumerator<On3dPoint> GetEnumerator() { return m_a.GetEnumerator(); }
    IEnumerator IEnumerable.GetEnumerator() { return m_a.GetEnumerator(); }
  }

  public partial class On3dPointArray : IOn3dPointArray
  {
    public On3dPointArray() { }
    public On3dPointArray(int capacity) { m_a.Capacity = Math.Max(0, capacity); }

    public void Append(IOn3dPoint p) { m_a.Add(new On3dPoint(p)); }
    public void Append(double x, double y, double z) { m_a.Add(new On3dPoint(x, y, z)); }
  }
}
