/*
 * Tests a curve for planarity and reports a plane and how far the curve strays from it. If the
 * curve is planar, the plane found is returned with zero deviation. Otherwise the curve is
 * converted to NURBS and sampled along its domain, a plane is fitted to the samples, and the
 * largest distance from a sample to that plane becomes the deviation.
 */
using System;
using System.Linq;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;
using RMA.Rhino;
using CurveComponents.Properties;

namespace AnalysisComponents
{
  public class Component_Planar : EH_Component
  {
    public Component_Planar() : base("Planar", "Planar", "Test a curve for planarity.", "Curve", "Analysis") { }

    protected override void RegisterInputParams(EH_Component.EH_InputParamManager pManager)
    {
      pManager.Register_CurveParam("Curve", "C", "Curve to evaluate", false);
    }
    protected override void RegisterOutputParams(EH_Component.EH_OutputParamManager pManager)
    {
      pManager.Register_BooleanParam("Planar", "P", "Planarity of curve");
      pManager.Register_PlaneParam("Plane", "P", "Curve plane");
      pManager.Register_DoubleParam("Deviation", "D", "Deviation from curve plane");
    }
    protected override void SolveInstance(EH_Component.EH_IndexList iData)
    {
      EH_Curve eCrv = null;
      if (!iData.GetData<EH_Curve>(0, out eCrv)) return;
      if (eCrv == null) return;
      if (!eCrv.LoadGeometry()) return;

      OnPlane pln = new OnPlane();
      if (eCrv.Curve.IsPlanar(pln))
      {
        iData.SetData(0, true);
        iData.SetData(1, pln);
        iData.SetData(2, 0.0);
        return;
      }

      // Without a NURBS form there is nothing to sample, so the curve frame at the domain start is
      // used as the plane and the deviation is NaN.
      OnNurbsCurve nc = eCrv.Curve.NurbsCurve();
      if (nc == null)
      {
        AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Curve could not be evaluated");
        eCrv.Curve.FrameAt(eCrv.Curve.Domain().Min(), ref pln);
        iData.SetData(0, false);
        iData.SetData(1, pln);
        iData.SetData(2, double.NaN);
        return;
      }

      ArrayOn3dPoint pts = new ArrayOn3dPoint();
      double dS = nc.Domain().Min();
      double dC = nc.Domain().Max();
      // The step is 0.2% of the domain length, so a domain of [0, 10] steps by 0.02 and gives
      // about 500 samples; the loop stops before the domain end, so the end point itself is not
      // sampled.
      double dInc = 0.002 * nc.Domain().Length();
      while (dS < dC)
      {
        pts.Append(nc.PointAt(dS));
        dS = dS + dInc;
      }

      // A new plane is created so the fit does not start from the object that was passed to
      // IsPlanar.
      pln = new OnPlane();
      OnBoundingBox bbox = new OnBoundingBox();
      RhUtil.RhinoFitPlaneToPoints(pts, ref pln, ref bbox);
      double dD = 0.0;
      for (int i = 0; i < pts.Count(); i++)
        dD = Math.Max(dD, pln.DistanceTo(pts[i]));

      iData.SetData(0, false);
      iData.SetData(1, pln);
      iData.SetData(2, dD);
    }
    public override Guid ComponentGuid
    {
      get { return new Guid("{5816EC9C-F170-4c59-AC44-364401FF84CD}"); }
    }
    public override System.Drawing.Bitmap Icon_24x24
    {
      get { return Resources.Custom_24x24_CurvePlanarity; }
    }
  }
}
