/*
 * Measures the full length of a curve and writes it to a single output, or warns when the length
 * cannot be computed.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;
using RMA.Rhino;
using CurveComponents.Properties;

namespace AnalysisComponents
{
  public class Component_Length : EH_Component
  {
    public Component_Length() : base("Length", "Len", "Measure the length of a curve.", "Curve", "Analysis") { }

    protected override void RegisterInputParams(EH_Component.EH_InputParamManager pManager)
    {
      pManager.Register_CurveParam("Curve", "C", "Curve to measure", false);
    }
    protected override void RegisterOutputParams(EH_Component.EH_OutputParamManager pManager)
    {
      pManager.Register_DoubleParam("Length", "L", "Curve length");
    }
    protected override void SolveInstance(EH_Component.EH_IndexList iData)
    {
      EH_Curve eCrv = null;
      if (!iData.GetData<EH_Curve>(0, out eCrv)) return;
      if (eCrv == null) return;
      // A null curve or a failed geometry load returns without any warning, unlike a failed length
      // calculation.
      if (!eCrv.LoadGeometry()) return;

      // The NaN start value is never output: the Length output is set only when GetLength reports
      // success, and on failure it stays unset while a warning is added.
      double dLength = double.NaN;
      if (eCrv.Curve.GetLength(ref dLength))
      {
        iData.SetData(0, dLength);
      }
      else
      {
        AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Length calculation failed on curve geometry");
      }
    }
    public override Guid ComponentGuid
    {
      get { return new Guid("{C75B62FA-0A33-4da7-A5BD-03FD0068FD93}"); }
    }
    public override System.Drawing.Bitmap Icon_24x24
    {
      get { return Resources.Custom_24x24_CurveLength; }
    }
  }
}
