/*
 * Builds an arc from a start point, an end point and the tangent direction at the start, and
 * outputs the arc, its plane and its radius. The construction is delegated to the static ARC_SED
 * on Component_PolyArc, which receives the two points and the vector wrapper as read from the
 * inputs.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;
using RMA.Rhino;
using CurveComponents.Properties;

namespace CurveComponents
{
  public class Component_ArcSED : EH_Component
  {
    public Component_ArcSED() : base("Arc SED", "Arc", "Create an arc defined by start point, end point and a tangent vector.", "Curve", "Primitive") { }

    protected override void RegisterInputParams(EH_Component.EH_InputParamManager pManager)
    {
      pManager.Register_PointParam("Start", "S", "Start point of arc", false);
      pManager.Register_PointParam("End", "E", "End point of arc", false);
      pManager.Register_VectorParam("Direction", "D", "Direction (tangent) at start", false);
    }
    protected override void RegisterOutputParams(EH_Component.EH_OutputParamManager pManager)
    {
      pManager.Register_ArcParam("Arc", "A", "Resulting arc");
      // Preview is turned off for the plane output right after it is registered at index 1, so
      // that index must stay in step with the registration order.
      pManager.Register_PlaneParam("Plane", "P", "Arc plane"); OutputParams[1].PreviewGeometry = false;
      pManager.Register_DoubleParam("Radius", "R", "Arc radius");
    }
    protected override void SolveInstance(EH_Component.EH_IndexList iData)
    {
      EH_Point eS = null; EH_Point eE = null; EH_Vector eD = null;
      if (!iData.GetData<EH_Point>(0, out eS)) return;
      if (!iData.GetData<EH_Point>(1, out eE)) return;
      if (!iData.GetData<EH_Vector>(2, out eD)) return;

      if (!eS.IsValid) return;
      if (!eE.IsValid) return;
      if (!eD.IsValid) return;

      OnArc arc = Component_PolyArc.ARC_SED(eS.Point, eE.Point, eD);
      // A null arc from ARC_SED leaves all three outputs unset.
      if (arc == null) return;

      iData.SetData(0, arc);
      iData.SetData(1, arc.plane);
      iData.SetData(2, arc.radius);
    }
    public override Guid ComponentGuid
    {
      get { return new Guid("{9D2583DD-6CF5-497c-8C40-C9A290598396}"); }
    }
    public override System.Drawing.Bitmap Icon_24x24
    {
      get { return Resources.Custom_24x24_ArcSED; }
    }
  }
}
