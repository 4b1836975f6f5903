/*
 * Evaluates a curve at parameter t and outputs the point and tangent there. Unlike
 * Component_EvaluateCurve it has no Length output, and it checks the curve for null and loads its
 * geometry before use. Its display name matches that class, but it returns a different GUID and
 * ExposeInUI is false.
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
  public class Component_EvaluateCurve_OBSOLETE : EH_Component
  {
    public Component_EvaluateCurve_OBSOLETE() : base("Evaluate Curve", "Eval", "Evaluate a curve at the specified parameter.", "Curve", "Analysis") { }

    public override bool ExposeInUI { get { return false; } }

    protected override void RegisterInputParams(EH_Component.EH_InputParamManager pManager)
    {
      pManager.Register_CurveParam("Curve", "C", "Base curve", false);
      pManager.Register_DoubleParam("Parameter", "t", "Curve parameter to evaluate", false);
    }
    protected override void RegisterOutputParams(EH_Component.EH_OutputParamManager pManager)
    {
      pManager.Register_PointParam("Point", "P", "Point on the curve at {t}");
      pManager.Register_VectorParam("Tangent", "T", "Tangent vector at {t}");
    }
    protected override void SolveInstance(EH_Component.EH_IndexList iData)
    {
      EH_Curve eCrv = null;
      if (!iData.GetData<EH_Curve>(0, out eCrv)) return;
      if (eCrv == null) return;
      // A null curve or a failed load returns before any output is set.
      if (!eCrv.LoadGeometry()) return;

      EH_Number eT = null;
      if (!iData.GetData<EH_Number>(1, out eT)) return;
      if (!eT.IsValid) return;

      double t = eT.Value;
      // The domain check allows 1e-10 of slack at each end; a t past it only adds a warning, and
      // PointAt and TangentAt still run with t unchanged.
      if (t < eCrv.Curve.Domain().Min() - 1e-10 ||
          t > eCrv.Curve.Domain().Max() + 1e-10)
      {
        AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Parameter is outside the curve domain, results may be unpredictable");
      }

      iData.SetData(0, eCrv.Curve.PointAt(t));
      iData.SetData(1, eCrv.Curve.TangentAt(t));
    }
    public override Guid ComponentGuid
    {
      get { return new Guid("{164D0429-E5F5-4292-AA80-3F88D43CDAC2}"); }
    }
    public override System.Drawing.Bitmap Icon_24x24
    {
      get { return Resources.Custom_24x24_CurveEvaluate; }
    }
  }
}
