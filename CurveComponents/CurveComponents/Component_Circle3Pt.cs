/*
 * Grasshopper component that fits a circle through three points and reports the circle, its plane
 * and its radius. SolveInstance reads the points as EH_Point values, loads their geometry and
 * builds the circle. It writes outputs 0 to 2 only when every step succeeds, and any failure
 * leaves all outputs empty.
 */
using System;

using Grasshopper.Kernel;
using RMA.OpenNURBS;

using Grasshopper.Plugin;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Expressions;

namespace CurveComponents
{
  public class Component_Circle3Pt : EH_Component
  {
    public Component_Circle3Pt()
      : base("Circle 3Pt", "Circle", "Create a circle defined by three points.", "Curve", "Primitive")
    {
    }

    protected override void RegisterInputParams(EH_InputParamManager pManager)
    {
      pManager.Register_PointParam("Point A", "A", "First point on circle", false);
      pManager.Register_PointParam("Point B", "B", "Second point on circle", false);
      pManager.Register_PointParam("Point C", "C", "Third point on circle", false);
    }

    protected override void RegisterOutputParams(EH_OutputParamManager pManager)
    {
      pManager.Register_CircleParam("Circle", "C", "Resulting circle");
      pManager.Register_PlaneParam("Plane", "P", "Circle plane");
      pManager.Register_DoubleParam("Radius", "R", "Circle radius");
      // The plane at output 1 is not previewed, which leaves only the circle visible.
      OutputParams[1].PreviewGeometry = false;
    }

    protected override void SolveInstance(EH_IndexList iData)
    {
      EH_Point ptA = null;
      EH_Point ptB = null;
      EH_Point ptC = null;

      if (!iData.GetData<EH_Point>(0, out ptA)) { return; }
      if (!iData.GetData<EH_Point>(1, out ptB)) { return; }
      if (!iData.GetData<EH_Point>(2, out ptC)) { return; }

      // LoadGeometry must succeed before .Point is read below, and a point that fails to load ends
      // the solve.
      if (!ptA.LoadGeometry()) { return; }
      if (!ptB.LoadGeometry()) { return; }
      if (!ptC.LoadGeometry()) { return; }

      // Coincident or collinear points give no valid circle, and nothing is output.
      OnCircle crv = new OnCircle(ptA.Point, ptB.Point, ptC.Point);
      if (!crv.IsValid()) { return; }

      iData.SetData(0, crv);
      // The plane and radius come from the constructed circle, so they match output 0 exactly.
      iData.SetData(1, crv.plane);
      iData.SetData(2, crv.radius);
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{47886835-E3FF-4516-A3ED-1B419F055464}"); }
    }

    public override System.Drawing.Bitmap Icon_24x24
    {
      get { return CurveComponents.Properties.Resources.Custom_24x24_Circle3Pt; }
    }
  }
}
