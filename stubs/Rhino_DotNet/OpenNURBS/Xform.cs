// Stand-in for the CAD host SDK's geometry library (RMA.OpenNURBS): 4x4 transforms.
// A small working replacement written from the plug-in's call sites; the math is computed for real.
using System;

namespace RMA.OpenNURBS
{
  public abstract partial class IOnXform
  {
    /// <summary>Row-major 4x4 matrix: a point p maps to m * (p, 1).</summary>
    internal double[,] m = new double[4, 4];

    /// <summary>+1 orientation preserving similarity, -1 orientation reversing similarity, 0 otherwise.</summary>
    public int IsSimilarity()
    {
      const double tol = 1e-8;
      if (Math.Abs(m[3, 0]) > tol || Math.Abs(m[3, 1]) > tol || Math.Abs(m[3, 2]) > tol || Math.Abs(m[3, 3] - 1.0) > tol) return 0;
      // columns of the linear part must be orthogonal and of equal length
      double[] len2 = new double[3];
      for (int i = 0; i < 3; i++)
        len2[i] = m[0, i] * m[0, i] + m[1, i] * m[1, i] + m[2, i] * m[2, i];
      double s = len2[0];
      if (s <= 0.0) return 0;
      for (int i = 0; i < 3; i++)
      {
        if (Math.Abs(len2[i] - s) > tol * s) return 0;
        for (int j = i + 1; j < 3; j++)
        {
          double d = m[0, i] * m[0, j] + m[1, i] * m[1, j] + m[2, i] * m[2, j];
          if (Math.Abs(d) > tol * s) return 0;
        }
      }
      return Det3() > 0.0 ? 1 : -1;
    }

    internal double Det3()
    {
      return m[0, 0] * (m[1, 1] * m[2, 2] - m[1, 2] * m[2, 1])
           - m[0, 1] * (m[1, 0] * m[2, 2] - m[1, 2] * m[2, 0])
           + m[0, 2] * (m[1, 0] * m[2, 1] - m[1, 1] * m[2, 0]);
    }
  }

  public partial class OnXform : IOnXform
  {
    /// <summary>Identity.</summary>
    public OnXform() { SetIdentity(); }

    public OnXform(IOnXform xform) { Array.Copy(xform.m, m, 16); }

    /// <summary>16 values, row by row.</summary>
    public OnXform(double[] values)
    {
      for (int i = 0; i < 4; i++)
        for (int j = 0; j < 4; j++)
          m[i, j] = values[4 * i + j];
    }

    internal void SetIdentity()
    {
      Array.Clear(m, 0, 16);
      m[0, 0] = m[1, 1] = m[2, 2] = m[3, 3] = 1.0;
    }

    /// <summary>Sets the linear 3x3 part (row-major l) and the translation t.</summary>
    private void SetAffine(double[,] l, double tx, double ty, double tz)
    {
      SetIdentity();
      for (int i = 0; i < 3; i++)
        for (int j = 0; j < 3; j++)
          m[i, j] = l[i, j];
      m[0, 3] = tx; m[1, 3] = ty; m[2, 3] = tz;
    }

    /// <summary>Sets linear part l and keeps point c fixed.</summary>
    private void SetAffineAbout(double[,] l, IOn3dPoint c)
    {
      double tx = c.x - (l[0, 0] * c.x + l[0, 1] * c.y + l[0, 2] * c.z);
      double ty = c.y - (l[1, 0] * c.x + l[1, 1] * c.y + l[1, 2] * c.z);
      double tz = c.z - (l[2, 0] * c.x + l[2, 1] * c.y + l[2, 2] * c.z);
      SetAffine(l, tx, ty, tz);
    }

    public void Translation(IOn3dVector v) { Translation(v.x, v.y, v.z); }

    public void Translation(double dx, double dy, double dz)
    {
      SetIdentity();
      m[0, 3] = dx; m[1, 3] = dy; m[2, 3] = dz;
    }

    /// <summary>Rotation by an angle (radians) about an axis through a center point.</summary>
    public void Rotation(double angle, IOn3dVector axis, IOn3dPoint center)
    {
      On3dVector a = On3dVector.Unit(axis);
      if (a.IsZero()) { SetIdentity(); return; }
      double c = Math.Cos(angle), s = Math.Sin(angle), t = 1.0 - c;
      double x = a.x, y = a.y, z = a.z;
      double[,] l = {
        { t * x * x + c,     t * x * y - s * z, t * x * z + s * y },
        { t * x * y + s * z, t * y * y + c,     t * y * z - s * x },
        { t * x * z - s * y, t * y * z + s * x, t * z * z + c     } };
      SetAffineAbout(l, center);
    }

    /// <summary>Rotation about a center that turns start_dir onto end_dir.</summary>
    public void Rotation(IOn3dVector start_dir, IOn3dVector end_dir, IOn3dPoint center)
    {
      On3dVector a = On3dVector.Unit(start_dir);
      On3dVector b = On3dVector.Unit(end_dir);
      On3dVector axis = On3dVector.Cross(a, b);
      double sin = axis.Length();
      double cos = a * b;
      if (sin <= 1e-12)
      {
        if (cos > 0.0) { SetIdentity(); return; }
        // opposite directions: half turn about any axis perpendicular to a
        axis = Math.Abs(a.x) < 0.9 ? On3dVector.Cross(a, new On3dVector(1, 0, 0)) : On3dVector.Cross(a, new On3dVector(0, 1, 0));
        Rotation(Math.PI, axis, center);
        return;
      }
      Rotation(Math.Atan2(sin, cos), axis, center);
    }

    public void Scale(IOn3dPoint center, double scale)
    {
      double[,] l = { { scale, 0, 0 }, { 0, scale, 0 }, { 0, 0, scale } };
      SetAffineAbout(l, center);
    }

    /// <summary>Non-uniform scale along the plane's axes, keeping the plane's origin fixed.</summary>
    public void Scale(IOnPlane plane, double x_scale, double y_scale, double z_scale)
    {
      On3dVector X = On3dVector.Unit(plane.xaxis), Y = On3dVector.Unit(plane.yaxis), Z = On3dVector.Unit(plane.zaxis);
      double[] s = { x_scale, y_scale, z_scale };
      On3dVector[] ax = { X, Y, Z };
      double[,] l = new double[3, 3];
      for (int k = 0; k < 3; k++)
      {
        double[] v = { ax[k].x, ax[k].y, ax[k].z };
        for (int i = 0; i < 3; i++)
          for (int j = 0; j < 3; j++)
            l[i, j] += s[k] * v[i] * v[j];
      }
      SetAffineAbout(l, plane.origin);
    }

    /// <summary>Reflection in the plane through point_on_mirror with the given normal.</summary>
    public void Mirror(IOn3dPoint point_on_mirror, IOn3dVector normal)
    {
      On3dVector n = On3dVector.Unit(normal);
      double[] v = { n.x, n.y, n.z };
      double[,] l = new double[3, 3];
      for (int i = 0; i < 3; i++)
        for (int j = 0; j < 3; j++)
          l[i, j] = (i == j ? 1.0 : 0.0) - 2.0 * v[i] * v[j];
      SetAffineAbout(l, point_on_mirror);
    }

    /// <summary>Parallel projection onto the plane.</summary>
    public void PlanarProjection(IOnPlane plane)
    {
      On3dVector n = On3dVector.Unit(plane.zaxis);
      double[] v = { n.x, n.y, n.z };
      double[,] l = new double[3, 3];
      for (int i = 0; i < 3; i++)
        for (int j = 0; j < 3; j++)
          l[i, j] = (i == j ? 1.0 : 0.0) - v[i] * v[j];
      SetAffineAbout(l, plane.origin);
    }

    /// <summary>Keeps the plane's origin fixed and sends its x, y and z axes to x1, y1 and z1.</summary>
    public void Shear(IOnPlane plane, IOn3dVector x1, IOn3dVector y1, IOn3dVector z1)
    {
      double[,] A = { { plane.xaxis.x, plane.yaxis.x, plane.zaxis.x }, { plane.xaxis.y, plane.yaxis.y, plane.zaxis.y }, { plane.xaxis.z, plane.yaxis.z, plane.zaxis.z } };
      double[,] B = { { x1.x, y1.x, z1.x }, { x1.y, y1.y, z1.y }, { x1.z, y1.z, z1.z } };
      double[,] Ai = Inverse3(A);
      if (Ai == null) { SetIdentity(); return; }
      SetAffineAbout(Mul3(B, Ai), plane.origin);
    }

    /// <summary>
    /// If P = plane0.origin + a0*plane0.xaxis + b0*plane0.yaxis + c0*plane0.zaxis
    ///      = plane1.origin + a1*plane1.xaxis + b1*plane1.yaxis + c1*plane1.zaxis,
    /// the transform sends (a0,b0,c0) to (a1,b1,c1).
    /// </summary>
    public void ChangeBasis(IOnPlane plane0, IOnPlane plane1)
    {
      OnXform f0 = Frame(plane0);
      OnXform f1 = Frame(plane1);
      if (!f1.Invert()) { SetIdentity(); return; }
      OnXform r = Multiply(f1, f0);
      Array.Copy(r.m, m, 16);
    }

    /// <summary>Local coordinates of the plane to world coordinates.</summary>
    internal static OnXform Frame(IOnPlane p)
    {
      OnXform f = new OnXform();
      f.m[0, 0] = p.xaxis.x; f.m[0, 1] = p.yaxis.x; f.m[0, 2] = p.zaxis.x; f.m[0, 3] = p.origin.x;
      f.m[1, 0] = p.xaxis.y; f.m[1, 1] = p.yaxis.y; f.m[1, 2] = p.zaxis.y; f.m[1, 3] = p.origin.y;
      f.m[2, 0] = p.xaxis.z; f.m[2, 1] = p.yaxis.z; f.m[2, 2] = p.zaxis.z; f.m[2, 3] = p.origin.z;
      return f;
    }

    /// <summary>Product a*b: b is applied first.</summary>
    internal static OnXform Multiply(IOnXform a, IOnXform b)
    {
      OnXform r = new OnXform();
      for (int i = 0; i < 4; i++)
        for (int j = 0; j < 4; j++)
        {
          double s = 0.0;
          for (int k = 0; k < 4; k++) s += a.m[i, k] * b.m[k, j];
          r.m[i, j] = s;
        }
      return r;
    }

    /// <summary>Inverts in place (Gauss-Jordan with partial pivoting); false and unchanged when singular.</summary>
    public bool Invert()
    {
      double[,] a = (double[,])m.Clone();
      double[,] inv = new double[4, 4];
      for (int i = 0; i < 4; i++) inv[i, i] = 1.0;
      for (int c = 0; c < 4; c++)
      {
        int p = c;
        for (int r = c + 1; r < 4; r++) if (Math.Abs(a[r, c]) > Math.Abs(a[p, c])) p = r;
        if (Math.Abs(a[p, c]) < 1e-300) return false;
        if (p != c)
          for (int k = 0; k < 4; k++)
          {
            double t = a[p, k]; a[p, k] = a[c, k]; a[c, k] = t;
            t = inv[p, k]; inv[p, k] = inv[c, k]; inv[c, k] = t;
          }
        double d = 1.0 / a[c, c];
        for (int k = 0; k < 4; k++) { a[c, k] *= d; inv[c, k] *= d; }
        for (int r = 0; r < 4; r++)
        {
          if (r == c) continue;
          double f = a[r, c];
          if (f == 0.0) continue;
          for (int k = 0; k < 4; k++) { a[r, k] -= f * a[c, k]; inv[r, k] -= f * inv[c, k]; }
        }
      }
      Array.Copy(inv, m, 16);
      return true;
    }

    private static double[,] Mul3(double[,] a, double[,] b)
    {
      double[,] r = new double[3, 3];
      for (int i = 0; i < 3; i++)
        for (int j = 0; j < 3; j++)
          r[i, j] = a[i, 0] * b[0, j] + a[i, 1] * b[1, j] + a[i, 2] * b[2, j];
      return r;
    }

    private static double[,] Inverse3(double[,] a)
    {
      double det = a[0, 0] * (a[1, 1] * a[2, 2] - a[1, 2] * a[2, 1])
                 - a[0, 1] * (a[1, 0] * a[2, 2] - a[1, 2] * a[2, 0])
                 + a[0, 2] * (a[1, 0] * a[2, 1] - a[1, 1] * a[2, 0]);
      if (Math.Abs(det) < 1e-300) return null;
      double id = 1.0 / det;
      return new double[,] {
        { (a[1, 1] * a[2, 2] - a[1, 2] * a[2, 1]) * id, (a[0, 2] * a[2, 1] - a[0, 1] * a[2, 2]) * id, (a[0, 1] * a[1, 2] - a[0, 2] * a[1, 1]) * id },
        { (a[1, 2] * a[2, 0] - a[1, 0] * a[2, 2]) * id, (a[0, 0] * a[2, 2] - a[0, 2] * a[2, 0]) * id, (a[0, 2] * a[1, 0] - a[0, 0] * a[1, 2]) * id },
        { (a[1, 0] * a[2, 1] - a[1, 1] * a[2, 0]) * id, (a[0, 1] * a[2, 0] - a[0, 0] * a[2, 1]) * id, (a[0, 0] * a[1, 1] - a[0, 1] * a[1, 0]) * id } };
    }
  }
}
