/*
 * Builds an arc that runs from a start point through an interior point to an end point, and
 * outputs the arc, its plane and its radius.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;
using RMA.Rhino;
using CurveComponents.Properties;

namespace CurveComponents
{
  public class Component_Arc3Pt : EH_Component
  {
    public Component_Arc3Pt() : base("Arc 3Pt", "Arc", "Create an arc through three points.", "Curve", "Primitive") { }

    protected override void RegisterInputParams(EH_Component.EH_InputParamManager pManager)
    {
      pManager.Register_PointParam("Point A", "A", "Start point of arc", false);
      pManager.Register_PointParam("Point B", "B", "Point on arc interior", false);
      pManager.Register_PointParam("Point C", "C", "End point of arc", false);
    }
    protected override void RegisterOutputParams(EH_Component.EH_OutputParamManager pManager)
    {
      pManager.Register_ArcParam("Arc", "A", "Resulting arc");
      // The plane output is flagged not to preview its geometry through index 1, which relies on
      // it being the second output registered.
      pManager.Register_PlaneParam("Plane", "P", "Arc plane"); OutputParams[1].PreviewGeometry = false;
      pManager.Register_DoubleParam("Radius", "R", "Arc radius");
    }
    protected override void SolveInstance(EH_Component.EH_IndexList iData)
    {
      EH_Point eA = null; EH_Point eB = null; EH_Point eC = null;
      if (!iData.GetData<EH_Point>(0, out eA)) return;
      if (!iData.GetData<EH_Point>(1, out eB)) return;
      if (!iData.GetData<EH_Point>(2, out eC)) return;

      // Each point wrapper must be valid, or the method returns with no outputs set.
      if (!eA.IsValid) return;
      if (!eB.IsValid) return;
      if (!eC.IsValid) return;

      // The plane and radius outputs are read from the arc this constructor yields for the three
      // points, once that arc is known to be valid.
      OnArc arc = new OnArc(eA.Point, eB.Point, eC.Point);
      // When the three points yield no valid arc, the method returns with no outputs set rather
      // than passing the invalid arc on.
      if (!arc.IsValid()) return;
      iData.SetData(0, arc);
      iData.SetData(1, arc.plane);
      iData.SetData(2, arc.radius);
    }
    public override Guid ComponentGuid
    {
      get { return new Guid("{9FA1B081-B1C7-4a12-A163-0AA8DA9FF6C4}"); }
    }
    public override System.Drawing.Bitmap Icon_24x24
    {
      get { return Resources.Custom_24x24_Arc3Pt; }
    }
  }
}
