// Stand-in for the CAD host SDK's geometry library (RMA.OpenNURBS): colours, materials and component indices.
// A small working replacement written from the plug-in's call sites.
using System;
using System.Drawing;

namespace RMA.OpenNURBS
{
  /// <summary>Colour with 0..255 channels; Alpha as in System.Drawing (255 opaque).</summary>
  public abstract partial class IOnColor
  {
    internal int m_r, m_g, m_b, m_a = 255;

    public int Red() { return m_r; }
    public int Green() { return m_g; }
    public int Blue() { return m_b; }
    public int Alpha() { return m_a; }

    public static implicit operator Color(IOnColor c)
    {
      return c == null ? Color.Empty : Color.FromArgb(c.m_a, c.m_r, c.m_g, c.m_b);
    }
  }

  public partial class OnColor : IOnColor
  {
    /// <summary>Black.</summary>
    public OnColor() { }
    public OnColor(int red, int green, int blue) { SetRGB(red, green, blue); }
    public OnColor(int red, int green, int blue, int alpha) { SetRGB(red, green, blue); m_a = Clamp(alpha); }
    public OnColor(Color color) { SetRGB(color.R, color.G, color.B); m_a = color.A; }
    internal OnColor(IOnColor other) { m_r = other.m_r; m_g = other.m_g; m_b = other.m_b; m_a = other.m_a; }

    public void SetRGB(int red, int green, int blue) { m_r = Clamp(red); m_g = Clamp(green); m_b = Clamp(blue); }

    /// <summary>Hue in radians (0..2pi), saturation and value in 0..1.</summary>
    public void SetHSV(double hue, double saturation, double value)
    {
      double r, g, b;
      if (saturation <= 0.0)
      {
        r = g = b = value;
      }
      else
      {
        double h = hue * 3.0 / Math.PI; // sextant 0..6
        h = h % 6.0;
        if (h < 0.0) h += 6.0;
        int i = (int)Math.Floor(h);
        double f = h - i;
        double p = value * (1.0 - saturation);
        double q = value * (1.0 - saturation * f);
        double t = value * (1.0 - saturation * (1.0 - f));
        switch (i)
        {
          case 0: r = value; g = t; b = p; break;
          case 1: r = q; g = value; b = p; break;
          case 2: r = p; g = value; b = t; break;
          case 3: r = p; g = q; b = value; break;
          case 4: r = t; g = p; b = value; break;
          default: r = value; g = p; b = q; break;
        }
      }
      SetRGB((int)Math.Round(255.0 * r), (int)Math.Round(255.0 * g), (int)Math.Round(255.0 * b));
    }

    private static int Clamp(int v) { return v < 0 ? 0 : (v > 255 ? 255 : v); }
  }

  /// <summary>Render material: colours, shine, transparency and name.</summary>
  public abstract partial class IOnMaterial
  {
    public string m_material_name = "";
    public OnColor m_ambient = new OnColor(0, 0, 0);
    public OnColor m_diffuse = new OnColor(128, 128, 128);
    public OnColor m_emission = new OnColor(0, 0, 0);
    public OnColor m_specular = new OnColor(255, 255, 255);
    public OnColor m_reflection = new OnColor(255, 255, 255);
    public OnColor m_transparent = new OnColor(255, 255, 255);
    /// <summary>0 .. MaxShine().</summary>
    public double m_shine = 0.0;
    /// <summary>0 opaque .. 1 clear.</summary>
    public double m_transparency = 0.0;
    public double m_reflectivity = 0.0;
    public double m_index_of_refraction = 1.0;

    public bool IsValid()
    {
      return m_shine >= 0.0 && m_shine <= OnMaterial.MaxShine() && m_transparency >= 0.0 && m_transparency <= 1.0;
    }

    /// <summary>No native object stands behind this stand-in.</summary>
    public IntPtr InternalPointer { get { return IntPtr.Zero; } }
  }

  public partial class OnMaterial : IOnMaterial
  {
    public OnMaterial() { }

    public OnMaterial(IOnMaterial other)
    {
      m_material_name = other.m_material_name;
      m_ambient = new OnColor(other.m_ambient);
      m_diffuse = new OnColor(other.m_diffuse);
      m_emission = new OnColor(other.m_emission);
      m_specular = new OnColor(other.m_specular);
      m_reflection = new OnColor(other.m_reflection);
      m_transparent = new OnColor(other.m_transparent);
      m_shine = other.m_shine;
      m_transparency = other.m_transparency;
      m_reflectivity = other.m_reflectivity;
      m_index_of_refraction = other.m_index_of_refraction;
    }

    public static double MaxShine() { return 255.0; }
  }

  public abstract partial class IOnCOMPONENT_INDEX
  {
    /// <summary>
    /// This stub lists only a few of the library's component types; the library's enum has more
    /// members, such as meshtop_vertex and pointcloud_point, alongside the same numeric values kept
    /// here.
    /// </summary>
    public enum TYPE
    {
      invalid_type = 0,
      brep_vertex = 1,
      brep_edge = 2,
      brep_face = 3,
      brep_trim = 4,
      brep_loop = 5,
      mesh_vertex = 11,
      mesh_face = 14,
      polycurve_segment = 31
    }

    public TYPE m_type = TYPE.invalid_type;
    public int m_index = -1;
  }

  public partial class OnCOMPONENT_INDEX : IOnCOMPONENT_INDEX
  {
    public OnCOMPONENT_INDEX() { }
    public OnCOMPONENT_INDEX(IOnCOMPONENT_INDEX.TYPE type, int index) { m_type = type; m_index = index; }
  }
}
