/*
 * Reads one arc or circle input and reports its center point and radius on two outputs, in the
 * order the outputs are registered.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;
using RMA.Rhino;
using CurveComponents.Properties;

namespace AnalysisComponents
{
  public class Component_ArcCenterPoint : EH_Component
  {
    public Component_ArcCenterPoint() : base("Center", "Cen", "Find the center point and radius of arcs and circles.", "Curve", "Analysis") { }

    protected override void RegisterInputParams(EH_Component.EH_InputParamManager pManager)
    {
      pManager.Register_ArcParam("Arc", "A", "Arc or circle", false);
    }
    protected override void RegisterOutputParams(EH_Component.EH_OutputParamManager pManager)
    {
      pManager.Register_PointParam("Center", "C", "Center of arc or circle");
      pManager.Register_DoubleParam("Radius", "R", "Radius of arc or circle");
    }
    protected override void SolveInstance(EH_Component.EH_IndexList iData)
    {
      EH_Arc eArc = null;
      if (!iData.GetData<EH_Arc>(0, out eArc)) return;
      // Stops with no outputs set when the arc's geometry cannot be loaded; Center() and radius
      // are only read after a successful load.
      if (!eArc.LoadGeometry()) return;

      // Output index 0 is the center point and index 1 the radius, matching the registration order
      // in RegisterOutputParams.
      iData.SetData(0, eArc.Center());
      iData.SetData(1, eArc.radius);
    }
    public override Guid ComponentGuid
    {
      get { return new Guid("{AFFF17ED-5975-460b-9883-525AE0677088}"); }
    }
    public override System.Drawing.Bitmap Icon_24x24
    {
      get { return Resources.Custom_24x24_ArcCenter; }
    }
  }
}
