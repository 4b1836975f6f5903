/*
 * Builds an arc from a base plane, a radius and an angle interval in radians, and outputs the arc
 * with its length. The defaults are the world XY plane, radius 1 and angles 0 to π, which give a
 * half circle of length π, about 3.14.
 */
using System;
using System.Drawing;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;
using RMA.Rhino;
using CurveComponents.Properties;

namespace CurveComponents
{
  public class Component_Arc : EH_Component
  {
    public Component_Arc() : base("Arc", "Arc", "Create an arc defined by base plane, radius and angle interval.", "Curve", "Primitive") { }

    protected override void RegisterInputParams(EH_Component.EH_InputParamManager pManager)
    {
      pManager.Register_PlaneParam("Plane", "P", "Base plane of arc", new OnPlane(OnPlane.World_xy), false);
      pManager.Register_DoubleParam("Radius", "R", "Radius of arc", 1.0, false);
      pManager.Register_IntervalParam("Angle", "A", "Angle interval in radians", new OnInterval(0.0, Math.PI), false);
    }
    protected override void RegisterOutputParams(EH_Component.EH_OutputParamManager pManager)
    {
      pManager.Register_ArcParam("Arc", "A", "Resulting arc");
      pManager.Register_DoubleParam("Length", "L", "Arc length");
    }
    protected override void SolveInstance(EH_Component.EH_IndexList iData)
    {
      EH_Plane eP = null; EH_Number eR = null; EH_Interval eA = null;
      if (!iData.GetData<EH_Plane>(0, out eP)) return;
      if (!iData.GetData<EH_Number>(1, out eR)) return;
      if (!iData.GetData<EH_Interval>(2, out eA)) return;

      // All three inputs are read before any validity check; an invalid plane, radius or interval
      // stops with neither output set.
      if (!eP.IsValid) return;
      if (!eR.IsValid) return;
      if (!eA.IsValid) return;

      // The circle sets the center, orientation and radius on the plane, and the interval then
      // picks the angular span, so radius 2 with angles 0 to π/2 gives a quarter arc of length π.
      OnArc arc = new OnArc(new OnCircle(eP, eR.Value), eA);
      iData.SetData(0, arc);
      iData.SetData(1, arc.Length());
    }
    public override Guid ComponentGuid
    {
      get { return new Guid("{BB59BFFC-F54C-4682-9778-F6C3FE74FCE3}"); }
    }
    public override System.Drawing.Bitmap Icon_24x24
    {
      get { return Resources.Custom_24x24_Arc; }
    }
  }
}
