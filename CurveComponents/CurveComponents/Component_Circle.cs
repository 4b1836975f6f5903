/*
 * Grasshopper component that makes a circle from a base plane and a radius, with defaults of the
 * world XY plane and radius 1. SolveInstance validates both inputs and emits one circle.
 */
using System;

using Grasshopper.Kernel;
using RMA.OpenNURBS;

using Grasshopper.Plugin;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Expressions;

namespace CurveComponents
{
  public class Component_Circle : EH_Component
  {
    public Component_Circle()
      : base("Circle", "Cir", "Create a circle defined by base plane and radius.", "Curve", "Primitive")
    {
    }

    protected override void RegisterInputParams(EH_InputParamManager pManager)
    {
      pManager.Register_PlaneParam("Plane", "P", "Base plane of circle", new OnPlane(OnPlane.World_xy), false);
      pManager.Register_DoubleParam("Radius", "R", "Radius of circle", 1, false);
    }

    protected override void RegisterOutputParams(EH_OutputParamManager pManager)
    {
      pManager.Register_CircleParam("Circle", "C", "Resulting circle");
    }

    protected override void SolveInstance(EH_IndexList iData)
    {
      EH_Plane plane = null;
      EH_Number radius = null;

      if (!iData.GetData<EH_Plane>(0, out plane)) { return; }
      if (!iData.GetData<EH_Number>(1, out radius)) { return; }

      if (!plane.IsValid) { return; }
      // A failed read, an invalid plane or an invalid number stops the solve here with no output.
      if (!radius.IsValid) { return; }

      // The sign of the radius is dropped, so -2 and 2 both give a circle of radius 2.
      OnCircle crv = new OnCircle(plane, Math.Abs(radius.Value));

      iData.SetData(0, crv);
    }

    public override Guid ComponentGuid
    {
      // The GUID is a fixed literal, so every call returns the same component identity.
      get { return new Guid("{807B86E3-BE8D-4970-92B5-F8CDCB45B06B}"); }
    }

    public override System.Drawing.Bitmap Icon_24x24
    {
      get { return CurveComponents.Properties.Resources.Custom_24x24_Circle; }
    }
  }
}
