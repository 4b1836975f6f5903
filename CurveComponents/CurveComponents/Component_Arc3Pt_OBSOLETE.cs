/*
 * Grasshopper component, hidden from the UI, that builds an arc through three points.
 * SolveInstance reads points A, B and C, constructs an OnArc through them and, if the arc is
 * valid, writes the arc, its plane and its radius to outputs 0 to 2. Any input that cannot be
 * read, or an invalid arc, ends the solve with no outputs set.
 */
using System;
using Grasshopper.Kernel;
using RMA.OpenNURBS;

using Grasshopper.Plugin;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Expressions;

namespace CurveComponents
{
  public class Component_Arc3Pt_OBSOLETE : EH_Component
  {
    public Component_Arc3Pt_OBSOLETE()
      : base("Arc 3Pt [OBSOLETE]", "Arc", "Create an arc through three points.", "Curve", "Primitive")
    {
    }

    protected override void RegisterInputParams(EH_InputParamManager pManager)
    {
      pManager.Register_PointParam("Point A", "A", "Start point of arc", false);
      pManager.Register_PointParam("Point B", "B", "Point on arc interior", false);
      pManager.Register_PointParam("Point C", "C", "End point of arc", false);
    }

    protected override void RegisterOutputParams(EH_OutputParamManager pManager)
    {
      pManager.Register_CurveParam("Arc", "A", "Resulting arc");
      pManager.Register_PlaneParam("Plane", "P", "Arc plane");
      pManager.Register_DoubleParam("Radius", "R", "Arc radius");
      // Output 1 is the arc plane, and its preview is turned off so that only the arc is drawn.
      OutputParams[1].PreviewGeometry = false;
    }
  
    public override bool ExposeInUI
    {
      get
      {
        return false;
      }
    }

    protected override void SolveInstance(EH_IndexList iData)
    {
      On3dPoint pA = null;
      On3dPoint pB = null;
      On3dPoint pC = null;

      if (!iData.GetData<On3dPoint>(0, out pA)) { return; }
      if (!iData.GetData<On3dPoint>(1, out pB)) { return; }
      if (!iData.GetData<On3dPoint>(2, out pC)) { return; }

      OnArc arc = new OnArc(pA, pB, pC);
      // Coincident or collinear points yield an invalid arc, and returning here leaves all three
      // outputs empty.
      if (!arc.IsValid()) { return; }

      iData.SetData(0, arc);
      iData.SetData(1, arc.plane);
      iData.SetData(2, arc.radius);
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{32C57B97-B653-47dd-B78F-121E89FDD01C}"); }
    }

    public override System.Drawing.Bitmap Icon_24x24
    {
      get { return CurveComponents.Properties.Resources.Custom_24x24_Arc3Pt; }
    }
  }
}
