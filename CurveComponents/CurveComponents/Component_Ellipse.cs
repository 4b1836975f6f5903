/*
 * Grasshopper component that makes an ellipse from a base plane and two radii along the plane's x
 * and y axes, and also outputs the ellipse's two foci. SolveInstance validates the inputs and
 * builds the ellipse. It then derives the foci from the distances the radii span on the plane and
 * places them on the longer axis.
 */
using System;
using Grasshopper.Kernel;
using RMA.OpenNURBS;

using Grasshopper.Plugin;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Expressions;

namespace CurveComponents
{
  public class Component_Ellipse : EH_Component
  {
    public Component_Ellipse()
      : base("Ellipse", "Ellipse", "Create an ellipse defined by base plane and two radii.", "Curve", "Primitive")
    {
    }

    protected override void RegisterInputParams(EH_InputParamManager pManager)
    {
      pManager.Register_PlaneParam("Base", "B", "Base plane of ellipse", new OnPlane(OnPlane.World_xy), false);
      pManager.Register_DoubleParam("Radius 1", "R1", "Radius in {x} direction", 1, false);
      pManager.Register_DoubleParam("Radius 2", "R2", "Radius in {y} direction", 1, false);
    }

    protected override void RegisterOutputParams(EH_OutputParamManager pManager)
    {
      pManager.Register_CurveParam("Ellipse", "E", "Resulting ellipse");
      pManager.Register_PointParam("Focus 1", "F1", "First focus point");
      pManager.Register_PointParam("Focus 2", "F2", "Second focus point");
      OutputParams[1].PreviewGeometry = false;
      // Both focus outputs are excluded from preview, so only the ellipse curve is drawn.
      OutputParams[2].PreviewGeometry = false;
    }

    protected override void SolveInstance(EH_IndexList iData)
    {
      EH_Plane plane = null;
      EH_Number rad1 = null;
      EH_Number rad2 = null;

      if (!iData.GetData<EH_Plane>(0, out plane)) { return; }
      if (!iData.GetData<EH_Number>(1, out rad1)) { return; }
      if (!iData.GetData<EH_Number>(2, out rad2)) { return; }

      if (!plane.IsValid) { return; }
      if (!rad1.IsValid) { return; }
      if (!rad2.IsValid) { return; }

      OnEllipse crv = new OnEllipse(plane, rad1.Value , rad2.Value);

      On3dPoint pA, pB;

      if (rad1 == rad2)
      {
        // In this branch both foci are set to the plane origin.
        pA = new On3dPoint(plane.origin);
        pB = new On3dPoint(plane.origin);        
      }
      else
      {
        // d1 and d2 are the radii measured as distances through plane.PointAt, so they are lengths
        // rather than signed values.
        double d1 = plane.origin.DistanceTo(plane.PointAt(rad1.Value, 0));
        double d2 = plane.origin.DistanceTo(plane.PointAt(0, rad2.Value));

        if (rad1.Value > rad2.Value)
        {
          // The focal distance is c = sqrt(a² − b²). For example, rad1 5 and rad2 3 on a plane
          // with unit axes give c = 4, with foci at (-4,0) and (4,0).
          double c = Math.Sqrt(d1 * d1 - d2 * d2);
          pA = new On3dPoint(plane.PointAt(-c, 0));
          pB = new On3dPoint(plane.PointAt(c, 0));
        }
        else
        {
          double c = Math.Sqrt(d2 * d2 - d1 * d1);
          // When the y axis is longer, the first focus is at +c on y and the second at −c, which
          // is the reverse of the x-axis order.
          pA = new On3dPoint(plane.PointAt(0, c));
          pB = new On3dPoint(plane.PointAt(0, -c));
        }
      }

      iData.SetData(0, crv);
      iData.SetData(1, pA);
      iData.SetData(2, pB);
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{46B5564D-D3EB-4bf1-AE16-15ED132CFD88}"); }
    }

    public override System.Drawing.Bitmap Icon_24x24
    {
      get { return CurveComponents.Properties.Resources.Custom_24x24_Ellipse; }
    }
  }
}
