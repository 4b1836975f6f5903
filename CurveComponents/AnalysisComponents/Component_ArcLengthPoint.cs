/*
 * Finds the point, tangent and curve parameter at a given fraction of a curve's arc length.
 * SolveInstance reads the curve, the length value and the Normalized flag by input index, turns
 * the length into a fraction between 0 and 1, and then asks the curve for the parameter at that
 * fraction. A fraction out of range gives a warning and leaves all outputs unset.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;
using RMA.Rhino;
using CurveComponents.Properties;

namespace AnalysisComponents
{
  public class Component_ArcLengthPoint : EH_Component
  {
    public Component_ArcLengthPoint() : base("Evaluate Length", "Eval", "Evaluate a curve at a certain factor along its length. Length factors can be supplied both in curve units and normalized units. Change the [N] parameter to toggle between the two modes.", "Curve", "Analysis") { }

    protected override void RegisterInputParams(EH_Component.EH_InputParamManager pManager)
    {
      pManager.Register_CurveParam("Curve", "C", "Base curve", false);
      pManager.Register_DoubleParam("Length", "L", "Length factor for curve evaluation", 0.0, false);
      pManager.Register_BooleanParam("Normalized", "N", "If True, the Length factor is normalized (0.0 ~ 1.0)", true, false);
    }
    protected override void RegisterOutputParams(EH_Component.EH_OutputParamManager pManager)
    {
      pManager.Register_PointParam("Point", "P", "Point at the specified length");
      pManager.Register_VectorParam("Tangent", "T", "Tangent vector at the specified length");
      pManager.Register_DoubleParam("Parameter", "t", "Curve parameter at the specified length");
    }
    protected override void SolveInstance(EH_Component.EH_IndexList iData)
    {
      EH_Curve eCrv = null;
      if (!iData.GetData<EH_Curve>(0, out eCrv)) return;
      if (eCrv == null) return;
      if (!eCrv.LoadGeometry())
      {
        AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Curve geometry could not be loaded");
        return;
      }

      EH_Number eL = null;
      if (!iData.GetData<EH_Number>(1, out eL)) return;
      if (!eL.IsValid) return;

      double dLength = eL.Value;

      EH_Boolean eN = null;
      if (!iData.GetData<EH_Boolean>(2, out eN)) return;
      // With Normalized false the length is in curve units and is divided by the total curve
      // length, so on a curve 20 units long L = 5 becomes 0.25; a zero-length curve maps every
      // length to 0.
      if (!eN.Value)
      {
        double dDist = 0.0;
        eCrv.Curve.GetLength(ref dDist);
        if (dDist == 0.0)
          dLength = 0.0;
        else
          dLength = dLength / dDist;
      }

      // Values less than 1e-10 below zero are snapped to 0, so rounding noise does not raise the
      // warning; anything further below stops evaluation.
      if (dLength < 0.0)
      {
        if (-dLength < 1e-10)
          dLength = 0.0;
        else
        {
          AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Normalized length cannot be smaller than zero");
          return;
        }
      }

      // The same tolerance holds at the top end: 1.00000000000005 becomes 1, while a 25-unit
      // length on a 20-unit curve gives 1.25 and stops with a warning.
      if (dLength > 1.0)
      {
        if (dLength - 1.0 < 1e-10)
          dLength = 1.0;
        else
        {
          AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Normalized length cannot be larger than one");
          return;
        }
      }

      double dParam = 0.0;
      // dParam receives the curve parameter at that length, and the point and tangent are
      // evaluated there.
      if (eCrv.Curve.GetNormalizedArcLengthPoint(dLength, ref dParam))
      {
        iData.SetData(0, eCrv.Curve.PointAt(dParam));
        iData.SetData(1, eCrv.Curve.TangentAt(dParam));
        iData.SetData(2, dParam);
      }
      else AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, string.Format("Curve could not be evaluated at: {0:0.00}", dLength));
    }
    public override Guid ComponentGuid
    {
      get { return new Guid("{6B021F56-B194-4210-B9A1-6CEF3B7D0848}"); }
    }
    public override System.Drawing.Bitmap Icon_24x24
    {
      get { return Resources.Custom_24x24_ArcLength; }
    }
  }
}
