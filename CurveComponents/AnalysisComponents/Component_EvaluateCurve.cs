/*
 * Evaluates a curve at a parameter t, giving the point, the tangent and the arc length from the
 * start of the domain up to t. A t outside the domain, beyond a 1e-10 margin, only raises a
 * warning, and evaluation still goes ahead with the same value.
 */
using System;
using System.Linq;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;
using RMA.Rhino;
using CurveComponents.Properties;

namespace AnalysisComponents
{
  public class Component_EvaluateCurve : EH_Component
  {
    public Component_EvaluateCurve() : base("Evaluate Curve", "Eval", "Evaluate a curve at the specified parameter.", "Curve", "Analysis") { }

    protected override void RegisterInputParams(EH_Component.EH_InputParamManager pManager)
    {
      pManager.Register_CurveParam("Curve", "C", "Base curve", false);
      pManager.Register_DoubleParam("Parameter", "t", "Curve parameter to evaluate", false);
    }
    protected override void RegisterOutputParams(EH_Component.EH_OutputParamManager pManager)
    {
      pManager.Register_PointParam("Point", "P", "Point on the curve at {t}");
      pManager.Register_VectorParam("Tangent", "T", "Tangent vector at {t}");
      pManager.Register_DoubleParam("Length", "L", "Length along the curve from the start to {t}");
    }
    protected override void SolveInstance(EH_Component.EH_IndexList iData)
    {
      EH_Curve eCrv = null;
      if (!iData.GetData<EH_Curve>(0, out eCrv)) return;
      if (!eCrv.IsValid) return;

      EH_Number eT = null;
      if (!iData.GetData<EH_Number>(1, out eT)) return;
      if (!eT.IsValid) return;

      double t = eT.Value;
      // For a domain of [0, 4], t = 4.5 warns but still produces outputs, while t = 4 + 1e-12
      // falls inside the margin and does not warn.
      if (t < eCrv.Curve.Domain().Min() - 1e-10 ||
          t > eCrv.Curve.Domain().Max() + 1e-10)
      {
        AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Parameter is outside the curve domain, results may be unpredictable");
      }

      double dLength = 0.0;
      // The sub-interval runs from the domain start to t, so with domain [0, 4] and t = 1 the
      // length covers the first quarter of the parameter range, which need not be a quarter of the
      // curve's length.
      OnInterval dom = new OnInterval(eCrv.Curve.Domain().Min(), t);
      // If GetLength fails on that sub-interval, NaN is written to the Length output instead of
      // leaving it unset.
      if (!eCrv.Curve.GetLength(ref dLength, 1e-8, dom))
        dLength = double.NaN;

      iData.SetData(0, eCrv.Curve.PointAt(t));
      iData.SetData(1, eCrv.Curve.TangentAt(t));
      iData.SetData(2, dLength);
    }
    public override Guid ComponentGuid
    {
      get { return new Guid("{FDF09135-FAE5-4e5f-B427-B1F384CA3009}"); }
    }
    public override System.Drawing.Bitmap Icon_24x24
    {
      get { return Resources.Custom_24x24_CurveEvaluate; }
    }
  }
}
