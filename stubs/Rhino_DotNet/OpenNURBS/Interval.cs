// Stand-in for the CAD host SDK's geometry library (RMA.OpenNURBS): intervals.
// A small working replacement written from the plug-in's call sites; the math is computed for real.
using System;

namespace RMA.OpenNURBS
{
  public abstract partial class IOnInterval
  {
    /// <summary>The two ends: m_t[0] start, m_t[1] end (not necessarily increasing).</summary>
    public double[] m_t = new double[2];

    /// <summary>Same as m_t: interval(0) is the start, interval(1) the end.</summary>
    public double this[int index] { get { return m_t[index]; } set { m_t[index] = value; } }

    public double Min() { return Math.Min(m_t[0], m_t[1]); }
    public double Max() { return Math.Max(m_t[0], m_t[1]); }
    public double Mid() { return 0.5 * (m_t[0] + m_t[1]); }

    /// <summary>Signed length m_t[1] - m_t[0].</summary>
    public double Length() { return m_t[1] - m_t[0]; }

    public bool IsValid() { return !double.IsNaN(m_t[0]) && !double.IsNaN(m_t[1]) && !double.IsInfinity(m_t[0]) && !double.IsInfinity(m_t[1]); }
    public bool IsIncreasing() { return IsValid() && m_t[0] < m_t[1]; }
    public bool IsDecreasing() { return IsValid() && m_t[0] > m_t[1]; }
    public bool IsEmptySet() { return double.IsNaN(m_t[0]) && double.IsNaN(m_t[1]); }

    /// <summary>Value at the normalized parameter: 0 gives m_t[0], 1 gives m_t[1].</summary>
    public double ParameterAt(double x) { return (1.0 - x) * m_t[0] + x * m_t[1]; }

    /// <summary>Normalized parameter of t: m_t[0] gives 0, m_t[1] gives 1.</summary>
    public double NormalizedParameterAt(double t)
    {
      double l = m_t[1] - m_t[0];
      return l == 0.0 ? 0.0 : (t - m_t[0]) / l;
    }
  }

  public partial class OnInterval : IOnInterval
  {
    public OnInterval() { }
    public OnInterval(double t0, double t1) { m_t[0] = t0; m_t[1] = t1; }
    public OnInterval(IOnInterval other) { m_t[0] = other.m_t[0]; m_t[1] = other.m_t[1]; }

    public void Set(double t0, double t1) { m_t[0] = t0; m_t[1] = t1; }

    /// <summary>The interval itself (callers edit it in place through this).</summary>
    public OnInterval Value { get { return this; } }

    public void set_m_t(int index, double value) { m_t[index] = value; }

    public void MakeIncreasing()
    {
      if (m_t[0] > m_t[1]) Swap();
    }

    /// <summary>Swaps the two ends (the callers rely on the bounds being swapped).</summary>
    public void Reverse() { Swap(); }

    internal void Swap()
    {
      double t = m_t[0];
      m_t[0] = m_t[1];
      m_t[1] = t;
    }
  }
}
