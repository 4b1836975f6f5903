// Stand-in for the CAD host SDK's command-line getters (RMA.Rhino: MRhinoGetPoint/Object/Number/
// Integer/String/Option/Color, command options, and the arc/box/circle getter arguments).
// A getter prints its prompt on the host program's console and takes the next line the user types
// there (StandInHost.ReadAnswer, which keeps the UI thread running while it waits):
//   an option name chooses that option; "x,y,z" (or "x,y") is a point; a number is a number;
//   object ids (separated by spaces or commas) pick objects of the document; "r,g,b" or a colour
//   name is a colour; Enter alone answers "nothing"; an answer that can't be read cancels.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using RMA.OpenNURBS;

namespace RMA.Rhino
{
  public class IRhinoGet
  {
    public enum result { cancel = 0, nothing = 1, nothing_ = 1, option = 2, point = 3, number = 4, @object = 5, object_ = 5, color = 6, @string = 7 }
  }

  public class MRhinoCommandOptionName
  {
    public string m_english_option_name;
    public MRhinoCommandOptionName(string english_option_name) { m_english_option_name = english_option_name; }
  }

  public class MRhinoCommandOptionValue
  {
    public string m_english_option_value;
    public MRhinoCommandOptionValue(string english_option_value) { m_english_option_value = english_option_value; }
  }

  public class MRhinoGet : IRhinoGet
  {
    private string m_prompt = "";
    private string m_default_string;
    private readonly List<MRhinoCommandOptionName> m_names = new List<MRhinoCommandOptionName>();
    private readonly List<MRhinoCommandOptionValue> m_values = new List<MRhinoCommandOptionValue>();
    private MRhinoCommandOptionName m_option;
    internal bool m_accept_nothing;

    public void SetCommandPrompt(string prompt) { m_prompt = prompt; }
    public void AcceptNothing(bool bAcceptNothing) { m_accept_nothing = bAcceptNothing; }
    public void SetDefaultString(string default_string) { m_default_string = default_string; }

    public void AddCommandOption(MRhinoCommandOptionName name) { AddCommandOption(name, null); }
    public void AddCommandOption(MRhinoCommandOptionName name, MRhinoCommandOptionValue value)
    {
      m_names.Add(name);
      m_values.Add(value);
    }
    public void ClearCommandOptions()
    {
      m_names.Clear();
      m_values.Clear();
    }

    // The option the user chose (after a result of "option").
    public MRhinoCommandOptionName Option() { return m_option; }

    // Asks the user; result: the trimmed answer, or: null = cancel, "" = nothing, or an option chosen.
    internal result Ask(out string answer)
    {
      string prompt = m_prompt;
      if (m_default_string != null) prompt += " <" + m_default_string + ">";
      if (m_names.Count > 0)
      {
        List<string> opts = new List<string>();
        for (int i = 0; i < m_names.Count; i++)
          opts.Add(m_values[i] == null ? m_names[i].m_english_option_name : m_names[i].m_english_option_name + "=" + m_values[i].m_english_option_value);
        prompt += " ( " + string.Join(" ", opts.ToArray()) + " )";
      }
      answer = StandInHost.ReadAnswer(prompt);
      if (answer == null) return result.cancel;
      answer = answer.Trim();
      if (answer.Length == 0) return result.nothing;
      foreach (MRhinoCommandOptionName name in m_names)
      {
        if (string.Equals(name.m_english_option_name, answer, StringComparison.OrdinalIgnoreCase))
        {
          m_option = name;
          return result.option;
        }
      }
      return result.@string;
    }

    internal static bool ParseNumber(string text, out double value)
    {
      return double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out value);
    }

    internal static On3dPoint ParsePoint(string text)
    {
      string[] parts = text.Split(',');
      if (parts.Length < 2 || parts.Length > 3) return null;
      double[] c = new double[3];
      for (int i = 0; i < parts.Length; i++)
        if (!ParseNumber(parts[i].Trim(), out c[i])) return null;
      return new On3dPoint(c[0], c[1], c[2]);
    }
  }

  public class MRhinoGetPoint : MRhinoGet
  {
    private On3dPoint m_point;
    private On3dPoint m_base_point = new On3dPoint(0.0, 0.0, 0.0);
    private readonly MRhinoViewport m_viewport = new MRhinoViewport();
    private OnPlane m_plane;
    private IOnBrepFace m_face;

    public IRhinoGet.result GetPoint()
    {
      string answer;
      result rc = Ask(out answer);
      if (rc != result.@string) return rc;
      On3dPoint pt = ParsePoint(answer);
      if (pt == null) return result.cancel;
      // Only a plane constraint moves the typed point here. A face given to Constrain(face) does
      // not, although the SDK keeps picks on that face.
      if (m_plane != null) pt = m_plane.ClosestPointTo(pt);
      m_point = pt;
      // The subclasses follow the "mouse" to the typed point, as they would in a viewport.
      OnMouseMove(m_viewport, 0, pt, System.Drawing.Point.Empty);
      return result.point;
    }

    public On3dPoint Point() { return m_point; }
    public On3dPoint BasePoint() { return m_base_point; }
    public void SetBasePoint(IOn3dPoint base_point) { m_base_point = new On3dPoint(base_point); }

    public virtual void OnMouseMove(MRhinoViewport vp, uint nFlags, IOn3dPoint point, System.Drawing.Point view_wnd_point) { }
    public virtual void DynamicDraw(IntPtr hdc, MRhinoViewport viewport, IOn3dPoint pt) { }

    public Color DynamicDrawColor() { return Color.Black; }
    // Typed points are projected onto the plane.
    public void Constrain(IOnPlane plane) { m_plane = plane == null ? null : new OnPlane(plane); }
    // A point on a face is picked on that face.
    public void Constrain(IOnBrepFace face) { m_face = face; }
    /// <summary>
    /// These snap and drawing settings have no effect in this stub, while the SDK applies them
    /// during interactive picking.
    /// </summary>
    public void AddSnapPoint(IOn3dPoint point) { }
    public void DrawLineFromPoint(IOn3dPoint point, bool bShowDistance) { }
    public void PermitObjectSnap(bool bPermit) { }
    public void EnableCurveSnapArrow(bool bDrawDirection) { }
    public void EnableObjectSnapCursors(bool bEnable) { }
    public void EnableSnapToCurves(bool bSnapToCurves) { }
    // The typed point is the click: it lies on the document curve or BRep that comes closest
    // within the document's tolerance, a curve before a BRep, or only on the constrained face's BRep.
    public bool PointOnObject(MRhinoObjRef objref)
    {
      MRhinoDoc doc = RhUtil.RhinoApp().ActiveDoc();
      double best = doc.AbsoluteTolerance(), t = 0, u = 0, v = 0;
      bool found = false;
      if (m_point == null) return false;
      foreach (MRhinoObject obj in doc.m_objects.OrderBy(o => o is MRhinoCurveObject ? 0 : 1))
      {
        MRhinoCurveObject c = obj as MRhinoCurveObject;
        MRhinoBrepObject b = obj as MRhinoBrepObject;
        On3dPoint p = new On3dPoint();
        if (obj.m_deleted || (found && c == null)) continue;
        if (c != null && m_face == null && c.m_curve.GetClosestPoint(m_point, ref t)) p = c.m_curve.PointAt(t);
        else if (b == null || (m_face != null && m_face.Brep() != b.m_brep) || !RhUtil.RhinoBrepClosestPoint(b.m_brep, m_point, null, ref u, ref v, p)) continue;
        if (p.DistanceTo(m_point) > best) continue;
        best = p.DistanceTo(m_point);
        found = true;
        objref.m_object = obj;
        objref.m_uuid = obj.m_attributes.m_uuid;
        objref.m_point = new On3dPoint(m_point);
      }
      return found;
    }
  }

  public class MRhinoGetNumber : MRhinoGet
  {
    private double m_number;

    public void SetDefaultNumber(double number) { m_number = number; }
    public double Number() { return m_number; }

    public IRhinoGet.result GetNumber()
    {
      string answer;
      result rc = Ask(out answer);
      if (rc != result.@string) return rc;
      double d;
      if (!ParseNumber(answer, out d)) return result.cancel;
      m_number = d;
      return result.number;
    }
  }

  public class MRhinoGetInteger : MRhinoGet
  {
    private int m_number;

    public int Number() { return m_number; }

    public IRhinoGet.result GetInteger()
    {
      string answer;
      result rc = Ask(out answer);
      if (rc != result.@string) return rc;
      int i;
      if (!int.TryParse(answer, NumberStyles.Integer, CultureInfo.InvariantCulture, out i)) return result.cancel;
      m_number = i;
      return result.number;
    }

    public IRhinoGet.result GetNumber() { return GetInteger(); }
  }

  public class MRhinoGetString : MRhinoGet
  {
    private string m_string;

    public string String() { return m_string; }

    public IRhinoGet.result GetString()
    {
      string answer;
      result rc = Ask(out answer);
      if (rc == result.@string) m_string = answer;
      return rc;
    }
  }

  public class MRhinoGetOption : MRhinoGet
  {
    public IRhinoGet.result GetOption()
    {
      string answer;
      result rc = Ask(out answer);
      return rc == result.@string ? result.cancel : rc;
    }
  }

  public class MRhinoGetColor : MRhinoGet
  {
    private Color m_color = System.Drawing.Color.Black;

    public Color Color() { return m_color; }

    public IRhinoGet.result GetColor()
    {
      string answer;
      result rc = Ask(out answer);
      if (rc != result.@string) return rc;
      string[] parts = answer.Split(',');
      int r, g, b;
      if (parts.Length == 3 && int.TryParse(parts[0].Trim(), out r) && int.TryParse(parts[1].Trim(), out g) && int.TryParse(parts[2].Trim(), out b)
          && r >= 0 && r < 256 && g >= 0 && g < 256 && b >= 0 && b < 256)
      {
        m_color = System.Drawing.Color.FromArgb(r, g, b);
        return result.color;
      }
      Color named = System.Drawing.Color.FromName(answer);
      if (!named.IsKnownColor) return result.cancel;
      m_color = named;
      return result.color;
    }
  }

  public class IRhinoGetObject : MRhinoGet
  {
    [Flags]
    public enum GEOMETRY_TYPE_FILTER { point_object = 1, curve_object = 4, surface_object = 8, polysrf_object = 16, mesh_object = 32, edge_object = 512 }
  }

  public class MRhinoGetObject : IRhinoGetObject
  {
    private readonly List<MRhinoObjRef> m_objects = new List<MRhinoObjRef>();
    private int m_filter;

    public void SetGeometryFilter(GEOMETRY_TYPE_FILTER filter) { m_filter = (int)filter; }
    /// <summary>
    /// The selection settings are ignored in this stub. Objects come only from typed ids, whereas
    /// the SDK lets the user select in viewports or use objects selected beforehand.
    /// </summary>
    public void EnablePreSelect(bool bEnable) { }
    public void EnablePostSelect(bool bEnable) { }
    public void EnableSubObjectSelect(bool bEnable) { }
    // Nothing is ever selected before the getter runs.
    public bool ObjectsWerePreSelected() { return false; }

    public int ObjectCount() { return m_objects.Count; }
    public MRhinoObjRef Object(int index) { return m_objects[index]; }

    // Takes object ids; max <= 0 means any number.
    public IRhinoGet.result GetObjects(int minimum_number, int maximum_number)
    {
      m_objects.Clear();
      string answer;
      result rc = Ask(out answer);
      if (rc != result.@string) return rc;
      MRhinoDoc doc = RhUtil.RhinoApp().ActiveDoc();
      foreach (string part in answer.Split(new char[] { ' ', ',', ';', '\t' }, StringSplitOptions.RemoveEmptyEntries))
      {
        Guid id;
        if (!Guid.TryParse(part, out id)) return Cancel();
        IRhinoObject obj = doc.LookupObject(id);
        if (obj == null) return Cancel();
        if (m_filter != 0 && (m_filter & (int)obj.ObjectGeometryType()) == 0) return Cancel();
        m_objects.Add(new MRhinoObjRef(obj));
      }
      if (m_objects.Count < Math.Max(1, minimum_number)) return Cancel();
      if (maximum_number > 0 && m_objects.Count > maximum_number) return Cancel();
      return result.@object;
    }

    private result Cancel()
    {
      m_objects.Clear();
      return result.cancel;
    }
  }

  // Argument classes of the arc/box/circle getters (RhUtil.RhinoGetArc/Box/Circle).
  public class MArgsRhinoGetArc
  {
    public void SetAcceptNumber(bool bAcceptNumber) { }
    public void SetAllowDeformable(bool bAllowDeformable) { }
  }

  public class MArgsRhinoGetCircle
  {
    public void SetAllowDeformable(bool bAllowDeformable) { }
  }

  public class MArgsRhinoGetBox
  {
    public void AcceptNothing(bool bAcceptNothing) { }
    public void SetAllow3Point(bool b) { }
    public void SetAllowCenter(bool b) { }
    public void SetAllowCorners(bool b) { }
    public void SetAllowVertical(bool b) { }
  }
}
