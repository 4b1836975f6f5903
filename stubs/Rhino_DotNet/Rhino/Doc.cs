// Stand-in for the CAD host SDK's document (RMA.Rhino): MRhinoDoc with its object table, layer and
// block tables, tolerances and undo records; the document objects, their attributes, object
// references, the object iterator and the event watchers that hear of deletions and commands.
using System;
using System.Collections.Generic;
using RMA.OpenNURBS;

namespace RMA.Rhino
{
  /// <summary>
  /// Document objects live in one in-memory list. The Add methods wrap geometry in a new object and
  /// append it, giving it a fresh id when its id is empty or already held by an object that is not
  /// deleted. Deleting only sets a flag, and lookups and the iterator skip flagged objects.
  /// DeleteObject, UndeleteObject and the undo-record calls tell every registered, enabled event
  /// watcher in turn. Unlike Rhino, tolerances and units are fixed, there is one layer, and
  /// morphing, wireframe extraction and drawing do nothing.
  /// </summary>
  public class MRhinoDoc
  {
    internal readonly List<MRhinoObject> m_objects = new List<MRhinoObject>();
    internal readonly List<MRhinoObject> m_last_deleted = new List<MRhinoObject>();
    private uint m_undo_serial;
    private uint m_undo_active;
    private readonly MRhinoDocProperties m_properties = new MRhinoDocProperties();
    public readonly MRhinoLayerTable m_layer_table = new MRhinoLayerTable();
    public readonly MRhinoInstanceDefinitionTable m_instance_definition_table = new MRhinoInstanceDefinitionTable();

    // Fixed document settings.
    public double AbsoluteTolerance() { return 0.01; }
    public double AngleToleranceRadians() { return Math.PI / 180.0; }
    public MRhinoDocProperties Properties() { return m_properties; }

    // Nothing to draw.
    public void Regen() { }
    public void Redraw() { }
    public void DeferredRedraw() { }
    /// <summary>
    /// Selection is not tracked here, so UnselectAll changes nothing, unlike Rhino, where it clears
    /// the selection of every object.
    /// </summary>
    public void UnselectAll() { }

    public IRhinoObject LookupObject(Guid id)
    {
      foreach (MRhinoObject obj in m_objects)
        if (!obj.m_deleted && obj.m_attributes.m_uuid == id) return obj;
      return null;
    }

    // Stores the object in the table with a new id; attributes (if any) are copied first.
    internal T Add<T>(T obj, IRhinoObjectAttributes attributes) where T : MRhinoObject
    {
      if (attributes != null) obj.ModifyAttributes(attributes);
      if (obj.m_attributes.m_uuid == Guid.Empty || LookupObject(obj.m_attributes.m_uuid) != null)
        obj.m_attributes.m_uuid = Guid.NewGuid();
      obj.m_doc = this;
      obj.m_deleted = false;
      m_objects.Add(obj);
      return obj;
    }

    public MRhinoCurveObject AddCurveObject(IOnCurve curve, IRhinoObjectAttributes attributes = null)
    {
      MRhinoCurveObject obj = new MRhinoCurveObject();
      obj.SetCurve(curve.DuplicateCurve());
      return Add(obj, attributes);
    }
    public MRhinoCurveObject AddCurveObject(OnLine line, IRhinoObjectAttributes attributes = null) { return AddCurveObject(new OnLineCurve(line), attributes); }
    public MRhinoCurveObject AddCurveObject(OnPolyline polyline, IRhinoObjectAttributes attributes = null) { return AddCurveObject(new OnPolylineCurve(polyline), attributes); }
    public MRhinoCurveObject AddCurveObject(OnArc arc, IRhinoObjectAttributes attributes = null) { return AddCurveObject(new OnArcCurve(arc), attributes); }
    public MRhinoCurveObject AddCurveObject(OnCircle circle, IRhinoObjectAttributes attributes = null) { return AddCurveObject(new OnArcCurve(circle), attributes); }

    public MRhinoPointObject AddPointObject(IOn3dPoint point, IRhinoObjectAttributes attributes = null)
    {
      MRhinoPointObject obj = new MRhinoPointObject();
      obj.m_point = new On3dPoint(point);
      return Add(obj, attributes);
    }

    public MRhinoBrepObject AddBrepObject(IOnBrep brep, IRhinoObjectAttributes attributes = null)
    {
      MRhinoBrepObject obj = new MRhinoBrepObject();
      obj.SetBrep(new OnBrep(brep));
      return Add(obj, attributes);
    }

    public MRhinoBrepObject AddSurfaceObject(IOnSurface surface, IRhinoObjectAttributes attributes = null)
    {
      MRhinoBrepObject obj = new MRhinoBrepObject();
      obj.m_surface = surface;
      obj.SetBrep(surface.BrepForm());
      return Add(obj, attributes);
    }

    public MRhinoMeshObject AddMeshObject(IOnMesh mesh, IRhinoObjectAttributes attributes = null)
    {
      MRhinoMeshObject obj = new MRhinoMeshObject();
      obj.m_mesh = new OnMesh(mesh);
      return Add(obj, attributes);
    }

    public bool AddObject(MRhinoObject obj)
    {
      if (obj == null) return false;
      Add(obj, null);
      return true;
    }

    // Space morphs of document objects belong to the CAD kernel: not done here.
    public MRhinoObject MorphObject(MRhinoObject obj, IOnSpaceMorph morph, bool bDeleteOriginal, bool bCopyConstruction) { return null; }

    // Marks the object deleted and tells the event watchers.
    public bool DeleteObject(MRhinoObjRef objref, bool bQuiet, bool bIgnoreModes)
    {
      MRhinoObject obj = objref == null ? null : objref.Object() as MRhinoObject;
      if (obj == null || obj.m_deleted || obj.m_doc != this) return false;
      obj.m_deleted = true;
      m_last_deleted.Add(obj);
      MRhinoEventWatcher.RaiseDeleteObject(this, obj, false);
      return true;
    }

    // Brings back a deleted object and tells the event watchers (the host's Undo).
    internal bool UndeleteObject(MRhinoObject obj)
    {
      if (obj == null || !obj.m_deleted || obj.m_doc != this) return false;
      obj.m_deleted = false;
      m_last_deleted.Remove(obj);
      MRhinoEventWatcher.RaiseDeleteObject(this, obj, true);
      return true;
    }

    public uint BeginUndoRecord(string description)
    {
      m_undo_active = ++m_undo_serial;
      MRhinoEventWatcher.RaiseUndoEvent(IRhinoEventWatcher.undo_event.begin_recording, m_undo_active, null);
      return m_undo_active;
    }

    public bool EndUndoRecord()
    {
      if (m_undo_active == 0) return false;
      uint serial = m_undo_active;
      m_undo_active = 0;
      MRhinoEventWatcher.RaiseUndoEvent(IRhinoEventWatcher.undo_event.end_recording, serial, null);
      return true;
    }
  }

  public class MRhinoDocProperties
  {
    private readonly MRhinoDocUnits m_units = new MRhinoDocUnits();
    public MRhinoDocUnits ModelUnits() { return m_units; }
  }

  // Model units: millimeters.
  public class MRhinoDocUnits
  {
    public IOn.unit_system m_unit_system = IOn.unit_system.millimeters;
    public string m_custom_unit_name = "";
  }

  // One layer, the current one.
  public class MRhinoLayerTable
  {
    public int CurrentLayerIndex() { return 0; }
  }

  public class MRhinoInstanceDefinitionTable
  {
    private readonly List<IRhinoInstanceDefinition> m_defs = new List<IRhinoInstanceDefinition>();

    public IRhinoInstanceDefinition this[int index]
    {
      get { return index >= 0 && index < m_defs.Count ? m_defs[index] : null; }
    }

    public int FindInstanceDefinition(string name)
    {
      for (int i = 0; i < m_defs.Count; i++)
        if (string.Equals(m_defs[i].m_name, name, StringComparison.OrdinalIgnoreCase)) return i;
      return -1;
    }

    public int AddInstanceDefinition(OnInstanceDefinition definition, MRhinoObject[] objects)
    {
      IRhinoInstanceDefinition def = new IRhinoInstanceDefinition();
      def.m_definition = definition;
      def.m_name = definition == null ? "" : definition.m_name;
      def.m_objects = objects;
      m_defs.Add(def);
      return m_defs.Count - 1;
    }
  }

  public class IRhinoInstanceDefinition
  {
    internal OnInstanceDefinition m_definition;
    internal string m_name;
    internal MRhinoObject[] m_objects;
  }

  // ---------------------------------------------------------------- attributes

  public class IRhinoObjectAttributes : On3dmObjectAttributes
  {
    public int m_layer_index;
    public int m_wire_density = 1;
  }

  public class MRhinoObjectAttributes : IRhinoObjectAttributes
  {
    public MRhinoObjectAttributes() { }
    public MRhinoObjectAttributes(object source)
    {
      IRhinoObjectAttributes a = source as IRhinoObjectAttributes;
      if (a != null) CopyFrom(a);
    }
    public void Default()
    {
      m_layer_index = 0;
      m_wire_density = 1;
    }
    internal void CopyFrom(IRhinoObjectAttributes a)
    {
      m_uuid = a.m_uuid;
      m_layer_index = a.m_layer_index;
      m_wire_density = a.m_wire_density;
    }
  }

  // ---------------------------------------------------------------- objects

  public class IRhinoObject
  {
    public enum GEOMETRY_TYPE { unknown_object_type = 0, point_object = 1, curve_object = 4, surface_object = 8, polysrf_object = 16, mesh_object = 32, edge_object = 512 }

    internal readonly MRhinoObjectAttributes m_attributes = new MRhinoObjectAttributes();
    internal MRhinoDoc m_doc;
    internal bool m_deleted;

    public IRhinoObjectAttributes Attributes() { return m_attributes; }
    public bool IsKindOf(object class_id)
    {
      Type t = class_id as Type;
      return t != null && t.IsInstanceOfType(this);
    }
    /// <summary>
    /// Both always give false here, so no object counts as hidden or locked; in Rhino they report
    /// the object's mode.
    /// </summary>
    public bool IsHidden() { return false; }
    public bool IsLocked() { return false; }
    public virtual OnBoundingBox BoundingBox()
    {
      IOnGeometry g = Geometry() as IOnGeometry;
      return g == null ? new OnBoundingBox() : g.BoundingBox();
    }
    internal virtual object Geometry() { return null; }
    internal virtual GEOMETRY_TYPE ObjectGeometryType() { return GEOMETRY_TYPE.unknown_object_type; }
    internal virtual IOn.object_type ObjectType() { return 0; }
  }

  public class MRhinoObject : IRhinoObject
  {
    public void ModifyAttributes(IRhinoObjectAttributes attributes)
    {
      if (attributes == null) return;
      Guid id = m_attributes.m_uuid;
      m_attributes.CopyFrom(attributes);
      if (m_doc != null) m_attributes.m_uuid = id;
    }
    // Nothing is drawn.
    public void Draw(object pipeline) { }
  }

  public interface IRhinoPointObject
  {
    IOnPoint Point();
  }

  public interface IRhinoCurveObject
  {
    IOnCurve Curve();
  }

  public interface IRhinoBrepObject
  {
    IOnBrep Brep();
    void SelectSubObject(OnCOMPONENT_INDEX component_index, bool bSelect, bool bSynchHighlight);
  }

  public interface IRhinoMeshObject
  {
    IOnMesh Mesh { get; }
  }

  public class MRhinoPointObject : MRhinoObject, IRhinoPointObject
  {
    public static readonly object m_CRhinoPointObject_class_id = typeof(MRhinoPointObject);
    internal On3dPoint m_point;
    public static IRhinoPointObject ConstCast(IRhinoObject obj) { return obj as IRhinoPointObject; }
    public IOnPoint Point() { return new OnPoint(m_point); }
    internal override object Geometry() { return m_point; }
    internal override GEOMETRY_TYPE ObjectGeometryType() { return GEOMETRY_TYPE.point_object; }
    internal override IOn.object_type ObjectType() { return IOn.object_type.point_object; }
    public override OnBoundingBox BoundingBox() { return new OnBoundingBox(m_point, m_point); }
  }

  public class MRhinoCurveObject : MRhinoObject, IRhinoCurveObject
  {
    public static readonly object m_CRhinoCurveObject_class_id = typeof(MRhinoCurveObject);
    internal OnCurve m_curve;
    public static IRhinoCurveObject ConstCast(IRhinoObject obj) { return obj as IRhinoCurveObject; }
    public static MRhinoCurveObject Cast(MRhinoObject obj) { return obj as MRhinoCurveObject; }
    public void SetCurve(OnCurve curve) { m_curve = curve; }
    public IOnCurve Curve() { return m_curve; }
    internal override object Geometry() { return m_curve; }
    internal override GEOMETRY_TYPE ObjectGeometryType() { return GEOMETRY_TYPE.curve_object; }
    internal override IOn.object_type ObjectType() { return IOn.object_type.curve_object; }
  }

  public class MRhinoBrepObject : MRhinoObject, IRhinoBrepObject
  {
    public static readonly object m_CRhinoBrepObject_class_id = typeof(MRhinoBrepObject);
    internal OnBrep m_brep;
    internal IOnSurface m_surface;
    public static IRhinoBrepObject ConstCast(IRhinoObject obj) { return obj as IRhinoBrepObject; }
    public static MRhinoBrepObject Cast(MRhinoObject obj) { return obj as MRhinoBrepObject; }
    public void SetBrep(OnBrep brep) { m_brep = brep; }
    public IOnBrep Brep() { return m_brep; }
    /// <summary>
    /// Does nothing in this stub, unlike Rhino, which selects or unselects the given component and
    /// can update its highlighting.
    /// </summary>
    public void SelectSubObject(OnCOMPONENT_INDEX component_index, bool bSelect, bool bSynchHighlight) { }
    // Wireframe extraction belongs to the CAD kernel: no curves.
    public int GetWireframeCurves(ref OnCurve[] curves)
    {
      curves = new OnCurve[0];
      return 0;
    }
    internal override object Geometry() { return m_brep != null ? (object)m_brep : m_surface; }
    internal override GEOMETRY_TYPE ObjectGeometryType()
    {
      if (m_brep == null || m_brep.m_F.Count() == 1) return GEOMETRY_TYPE.surface_object;
      return GEOMETRY_TYPE.polysrf_object;
    }
    internal override IOn.object_type ObjectType()
    {
      if (m_brep == null || m_brep.m_F.Count() == 1) return IOn.object_type.surface_object;
      return IOn.object_type.brep_object;
    }
  }

  public class MRhinoMeshObject : MRhinoObject, IRhinoMeshObject
  {
    public static readonly object m_CRhinoMeshObject_class_id = typeof(MRhinoMeshObject);
    internal OnMesh m_mesh;
    public static IRhinoMeshObject ConstCast(IRhinoObject obj) { return obj as IRhinoMeshObject; }
    public IOnMesh Mesh { get { return m_mesh; } }
    internal override object Geometry() { return m_mesh; }
    internal override GEOMETRY_TYPE ObjectGeometryType() { return GEOMETRY_TYPE.mesh_object; }
  }

  public class MRhinoAnnotationText : MRhinoObject
  {
    internal OnPlane m_plane;
    internal string m_text = "";
    internal double m_height = 1.0;
    public MRhinoAnnotationText() { }
    public MRhinoAnnotationText(On3dmObjectAttributes attributes)
    {
      IRhinoObjectAttributes a = attributes as IRhinoObjectAttributes;
      if (a != null) m_attributes.CopyFrom(a);
    }
    public void SetPlane(OnPlane plane) { m_plane = plane; }
    public void SetString(string text) { m_text = text; }
    public void SetTextHeight(double height) { m_height = height; }
  }

  public class MRhinoTextDot : MRhinoObject
  {
    internal On3dPoint m_point;
    internal string m_text = "";
    public void SetPoint(On3dPoint point) { m_point = point; }
    public void SetTextString(string text) { m_text = text; }
  }

  public class MRhinoInstanceObject : MRhinoObject
  {
    internal IRhinoInstanceDefinition m_definition;
    internal OnXform m_xform;
    public void SetInstanceDefinition(IRhinoInstanceDefinition definition) { m_definition = definition; }
    public void SetInstanceTransform(OnXform xform) { m_xform = xform; }
  }

  // ---------------------------------------------------------------- references and iteration

  public class MRhinoObjRef : OnObjRef
  {
    internal IRhinoObject m_object;
    internal On3dPoint m_point; // the pick point (a typed point on the object), if any

    public MRhinoObjRef() { }
    public MRhinoObjRef(Guid id)
    {
      m_uuid = id;
      m_object = RhUtil.RhinoApp().ActiveDoc().LookupObject(id);
    }
    public MRhinoObjRef(IRhinoObject obj)
    {
      m_object = obj;
      if (obj != null) m_uuid = obj.m_attributes.m_uuid;
    }

    public IRhinoObject Object() { return m_object; }
    public Guid ObjectUuid { get { return m_uuid; } }
    public object Geometry() { return m_object == null ? null : m_object.Geometry(); }
    public IRhinoObject.GEOMETRY_TYPE GeometryType() { return m_object == null ? IRhinoObject.GEOMETRY_TYPE.unknown_object_type : m_object.ObjectGeometryType(); }
    public IOnCurve Curve { get { MRhinoCurveObject c = m_object as MRhinoCurveObject; return c == null ? null : c.Curve(); } }
    public IOnBrep Brep { get { MRhinoBrepObject b = m_object as MRhinoBrepObject; return b == null ? null : b.Brep(); } }
    // Picks are whole objects: no edges; the face of a one-face brep.
    public IOnBrepEdge Edge() { return null; }
    public IOnBrepFace Face()
    {
      MRhinoBrepObject b = m_object as MRhinoBrepObject;
      return b == null || b.m_brep == null || b.m_brep.m_F.Count() != 1 ? null : b.m_brep.m_F[0];
    }
    // The parameter closest to the pick point; with no pick point, the start of the domain.
    public IOnCurve CurveParameter(ref double t)
    {
      IOnCurve c = Curve;
      if (c != null && (m_point == null || !c.GetClosestPoint(m_point, ref t))) t = c.Domain().Min();
      return c;
    }
    public IOnSurface SurfaceParameter(ref double u, ref double v)
    {
      IOnBrepFace f = Face();
      if (f != null && (m_point == null || !f.GetClosestPoint(m_point, ref u, ref v))) { u = f.Domain(0).Min(); v = f.Domain(1).Min(); }
      return f;
    }
  }

  public class IRhinoObjectIterator
  {
    public enum object_state { normal_objects = 1, locked_objects = 2, hidden_objects = 4, normal_or_locked_objects = 3, all_objects = 0xFFFF }
    public enum object_category { active_objects = 1, reference_objects = 2, active_and_reference_objects = 3 }
  }

  // Walks the document's object table (objects not deleted, of the filtered type).
  public class MRhinoObjectIterator : IRhinoObjectIterator, IDisposable
  {
    private readonly MRhinoDoc m_doc;
    private int m_index = -1;
    private int m_filter;

    /// <summary>
    /// State and category are ignored in this stub, unlike Rhino, whose iterator returns only
    /// objects in the requested state and category. Here only deletion and the type filter decide
    /// what Next returns.
    /// </summary>
    public MRhinoObjectIterator(MRhinoDoc doc, object_state state, object_category category) { m_doc = doc; }

    public void SetObjectFilter(IOn.object_type filter) { m_filter = (int)filter; }

    public IRhinoObject First()
    {
      m_index = -1;
      return Next();
    }

    public IRhinoObject Next()
    {
      if (m_doc == null) return null;
      while (++m_index < m_doc.m_objects.Count)
      {
        MRhinoObject obj = m_doc.m_objects[m_index];
        if (obj.m_deleted) continue;
        if (m_filter != 0 && (m_filter & (int)obj.ObjectType()) == 0) continue;
        return obj;
      }
      return null;
    }

    public void Dispose() { }
  }

  // ---------------------------------------------------------------- event watchers

  public class IRhinoEventWatcher
  {
    public enum undo_event { begin_recording = 0, end_recording = 1, begin_undo = 2, end_undo = 3, begin_redo = 4, end_redo = 5 }
  }

  public class MRhinoEventWatcher : IRhinoEventWatcher
  {
    private static readonly List<MRhinoEventWatcher> s_watchers = new List<MRhinoEventWatcher>();
    private bool m_enabled;

    public void Register() { if (!s_watchers.Contains(this)) s_watchers.Add(this); }
    public void UnRegister() { s_watchers.Remove(this); }
    public void Enable(bool bEnable) { m_enabled = bEnable; }

    public virtual void OnDeleteObject(ref MRhinoDoc doc, ref MRhinoObject obj) { }
    public virtual void OnUnDeleteObject(ref MRhinoDoc doc, ref MRhinoObject obj) { }
    public virtual void OnEndCommand(IRhinoCommand command, IRhinoCommandContext context, IRhinoCommand.result rc) { }
    public virtual void OnEndOpenDocument(ref MRhinoDoc doc, string filename, bool bMerge, bool bReference) { }
    public virtual void UndoEvent(undo_event undo_event, uint undo_record_serialnumber, IRhinoCommand cmd) { }

    private static List<MRhinoEventWatcher> Active()
    {
      return s_watchers.FindAll(w => w.m_enabled);
    }

    internal static void RaiseDeleteObject(MRhinoDoc doc, MRhinoObject obj, bool bUndelete)
    {
      foreach (MRhinoEventWatcher w in Active())
      {
        MRhinoDoc d = doc;
        MRhinoObject o = obj;
        if (bUndelete) w.OnUnDeleteObject(ref d, ref o); else w.OnDeleteObject(ref d, ref o);
      }
    }

    internal static void RaiseEndCommand(IRhinoCommand command, IRhinoCommandContext context, IRhinoCommand.result rc)
    {
      foreach (MRhinoEventWatcher w in Active()) w.OnEndCommand(command, context, rc);
    }

    internal static void RaiseUndoEvent(undo_event e, uint serial, IRhinoCommand cmd)
    {
      foreach (MRhinoEventWatcher w in Active()) w.UndoEvent(e, serial, cmd);
    }
  }
}
