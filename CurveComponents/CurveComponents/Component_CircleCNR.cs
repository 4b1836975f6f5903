/*
 * Grasshopper component that makes a circle from a center point, a plane normal and a radius.
 * SolveInstance builds a plane through the center, perpendicular to the normal, and places a
 * circle of the absolute radius on it. The normal defaults to +Z and the radius to 1.
 */
using System;

using Grasshopper.Kernel;
using RMA.OpenNURBS;

using Grasshopper.Plugin;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Expressions;

namespace CurveComponents
{
  public class Component_CircleCNR : EH_Component
  {
    public Component_CircleCNR()
      : base("Circle CNR", "Circle", "Create a circle defined by center, normal and radius.", "Curve", "Primitive")
    {
    }

    protected override void RegisterInputParams(EH_InputParamManager pManager)
    {
      pManager.Register_PointParam("Center", "C", "Center point", false);
      pManager.Register_VectorParam("Normal", "N", "Normal vector of circle plane", new On3dVector(0,0,1), false);
      pManager.Register_DoubleParam("Radius", "R", "Radius of circle", 1, false);
    }

    protected override void RegisterOutputParams(EH_OutputParamManager pManager)
    {
      pManager.Register_CircleParam("Circle", "C", "Resulting circle");
    }

    protected override void SolveInstance(EH_IndexList iData)
    {
      EH_Point cen = null;
      EH_Vector nor = null;
      EH_Number rad = null;

      if (!iData.GetData<EH_Point>(0, out cen)) { return; }
      if (!iData.GetData<EH_Vector>(1, out nor)) { return; }
      if (!iData.GetData<EH_Number>(2, out rad)) { return; }

      // Only the center has LoadGeometry called, and its geometry must load before its validity
      // and its .Point are checked.
      if (!cen.LoadGeometry()) { return; }

      if (!cen.IsValid) { return; }
      if (!nor.IsValid) { return; }
      if (!rad.IsValid) { return; }

      // Math.Abs lets a negative radius work. For example, center (0,0,0), normal (0,0,1) and
      // radius -3 give a circle of radius 3 in the world XY plane.
      OnCircle crv = new OnCircle(new OnPlane(cen.Point, nor), Math.Abs(rad.Value));

      iData.SetData(0, crv);
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{D114323A-E6EE-4164-946B-E4CA0CE15EFA}"); }
    }

    public override System.Drawing.Bitmap Icon_24x24
    {
      get { return CurveComponents.Properties.Resources.Custom_24x24_CircleCNR; }
    }
  }
}
