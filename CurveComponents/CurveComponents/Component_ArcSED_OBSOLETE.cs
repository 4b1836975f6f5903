/*
 * Hidden Grasshopper component that builds an arc from a start point, an end point and a start
 * tangent. SolveInstance gathers the three inputs, hands construction to
 * Component_PolyArc.ARC_SED, and publishes the arc with its plane and radius. An input that cannot
 * be read, or a null result, stops the solve before any output is written.
 */
using System;
using Grasshopper.Kernel;
using RMA.OpenNURBS;

using Grasshopper.Plugin;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Expressions;

namespace CurveComponents
{
  public class Component_ArcSED_OBSOLETE : EH_Component
  {
    public Component_ArcSED_OBSOLETE()
      : base("Arc SED [OBSOLETE]", "Arc", "Create an arc defined by start point, end point and a tangent vector.", "Curve", "Primitive")
    {
    }

    protected override void RegisterInputParams(EH_InputParamManager pManager)
    {
      pManager.Register_PointParam("Start", "S", "Start point of arc", false);
      pManager.Register_PointParam("End", "E", "End point of arc", false);
      pManager.Register_VectorParam("Direction", "D", "Direction (tangent) at start", false);
    }

    protected override void RegisterOutputParams(EH_OutputParamManager pManager)
    {
      pManager.Register_CurveParam("Arc", "A", "Resulting arc");
      pManager.Register_PlaneParam("Plane", "P", "Arc plane");
      pManager.Register_DoubleParam("Radius", "R", "Arc radius");
      // Only the arc is previewed, and the plane output at index 1 is not drawn.
      OutputParams[1].PreviewGeometry = false;
    }

    public override bool ExposeInUI
    {
      get
      {
        // Each obsolete arc component returns false here, while the circle and ellipse components
        // leave this property to the base class.
        return false;
      }
    }

    protected override void SolveInstance(EH_IndexList iData)
    {
      On3dPoint pA = null;
      On3dPoint pB = null;
      On3dVector dr = null;

      if (!iData.GetData<On3dPoint>(0, out pA)) { return; }
      if (!iData.GetData<On3dPoint>(1, out pB)) { return; }
      if (!iData.GetData<On3dVector>(2, out dr)) { return; }

      OnArc arc = Component_PolyArc.ARC_SED(pA, pB, dr);

      // ARC_SED reports failure with null, so this check has to come before arc.plane and
      // arc.radius are read.
      if (arc == null) { return; }

      iData.SetData(0, arc);
      iData.SetData(1, arc.plane);
      iData.SetData(2, arc.radius);
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{F17C37AE-B44A-481a-BD65-B4398BE55EC8}"); }
    }

    public override System.Drawing.Bitmap Icon_24x24
    {
      get { return CurveComponents.Properties.Resources.Custom_24x24_ArcSED; }
    }
  }
}
