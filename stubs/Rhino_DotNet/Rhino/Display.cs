// Stand-in for the CAD host SDK's viewports, display pipeline and display materials (RMA.Rhino).
// The host stand-in has no 3D viewport: everything here is plain, nothing is drawn.
using System;
using System.Drawing;
using RMA.OpenNURBS;

namespace RMA.Rhino
{
  /// <summary>
  /// Viewport, display pipeline and projection hold only simple state. The draw calls have empty
  /// bodies, unlike Rhino, where they render into the view. GetWorldToScreenScale always gives
  /// false and zero, while Rhino computes the scale from the view.
  /// </summary>
  public class MRhinoViewport
  {
    private OnColor m_color = new OnColor(0, 0, 0);
    private readonly MRhinoDisplayPipeline m_pipeline = new MRhinoDisplayPipeline();
    private readonly On3dmConstructionPlane m_cplane = new On3dmConstructionPlane();

    public MRhinoDisplayPipeline DisplayPipeline() { return m_pipeline; }
    public MRhinoViewProjection VP { get { return m_pipeline.VP; } }
    public On3dmConstructionPlane ConstructionPlane() { return m_cplane; }

    public OnColor DrawColor() { return m_color; }
    public void SetDrawColor(OnColor color) { m_color = color; }
    public void DrawLine(IOn3dPoint from, IOn3dPoint to) { }
    public void DrawDottedLine(IOn3dPoint from, IOn3dPoint to) { }
    public void DrawPoint(IOn3dPoint point) { }
    public void DrawActivePoint(IOn3dPoint point) { }
    public void DrawCurve(IOnCurve curve) { }
    public void DrawConstructionPlane(On3dmConstructionPlane cplane, bool bShowGrid, bool bShowAxes, Color thin_line_color, Color thick_line_color) { }
  }

  public class MRhinoDisplayPipeline
  {
    private int m_thickness = 1;
    private readonly MRhinoViewProjection m_vp = new MRhinoViewProjection();
    public MRhinoViewProjection VP { get { return m_vp; } }

    // Returns the previous thickness.
    public int SetCurveThickness(int thickness)
    {
      int old = m_thickness;
      m_thickness = thickness;
      return old;
    }
    public void DrawLine(IOn3dPoint from, IOn3dPoint to, Color color, int thickness) { }
    public void DrawPolygon(On3dPointArray points, Color color, bool bFilled) { }
  }

  // The viewport projection: with no screen, no world-to-screen mapping exists.
  public class MRhinoViewProjection
  {
    public bool GetWorldToScreenScale(IOn3dPoint point, out double pixels_per_unit)
    {
      pixels_per_unit = 0.0;
      return false;
    }
    public On3dVector CameraZ { get { return new On3dVector(0.0, 0.0, 1.0); } }
    public bool GetXform(IOn.coordinate_system src, IOn.coordinate_system dst, OnXform xform) { return false; }
  }

  public class MDisplayPipelineMaterial
  {
    public OnMaterial m_material;
    public MDisplayPipelineMaterial(OnMaterial material) { m_material = material; }
  }
}
