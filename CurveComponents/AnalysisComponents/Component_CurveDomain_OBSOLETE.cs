/*
 * Reports the parameter domain of a curve as an interval output; ExposeInUI is false for this
 * class and it returns no icon.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;
using RMA.Rhino;

namespace AnalysisComponents
{
  public class Component_CurveDomain_OBSOLETE : EH_Component
  {
    public Component_CurveDomain_OBSOLETE() : base("Curve Domain", "Dom", "Retrieve the domain of a curve. This component is obsolete", "Curve", "Analysis") { }

    public override bool ExposeInUI { get { return false; } }

    protected override void RegisterInputParams(EH_Component.EH_InputParamManager pManager)
    {
      pManager.Register_CurveParam("Curve", "C", "Base curve", false);
    }
    protected override void RegisterOutputParams(EH_Component.EH_OutputParamManager pManager)
    {
      pManager.Register_IntervalParam("Domain", "D", "Curve domain");
    }
    protected override void SolveInstance(EH_Component.EH_IndexList iData)
    {
      EH_Curve eCrv = null;
      if (!iData.GetData<EH_Curve>(0, out eCrv)) return;
      if (eCrv == null) return;
      // The curve's geometry is loaded before Domain() is read; a null input or a failed load
      // leaves the Domain output unset.
      if (!eCrv.LoadGeometry()) return;

      iData.SetData(0, eCrv.Curve.Domain());
    }
    public override Guid ComponentGuid
    {
      get { return new Guid("{15AC45A8-B190-420a-BD66-E78ED6BCFAA4}"); }
    }
    public override System.Drawing.Bitmap Icon_24x24
    {
      // Null is returned here, so no 24x24 bitmap is supplied for this class.
      get { return null; }
    }
  }
}
