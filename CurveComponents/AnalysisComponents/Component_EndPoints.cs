/*
 * Extracts the start and end points of a curve into two point outputs, after checking the input
 * for null and loading its geometry.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;
using RMA.Rhino;
using CurveComponents.Properties;

namespace AnalysisComponents
{
  public class Component_EndPoints : EH_Component
  {
    public Component_EndPoints() : base("End Points", "End", "Extract the end points of a curve.", "Curve", "Analysis") { }

    protected override void RegisterInputParams(EH_Component.EH_InputParamManager pManager)
    {
      pManager.Register_CurveParam("Curve", "C", "Base curve", false);
    }
    protected override void RegisterOutputParams(EH_Component.EH_OutputParamManager pManager)
    {
      pManager.Register_PointParam("Start", "S", "Curve start point");
      pManager.Register_PointParam("End", "E", "Curve end point");
    }
    protected override void SolveInstance(EH_Component.EH_IndexList iData)
    {
      EH_Curve eCrv = null;
      if (!iData.GetData<EH_Curve>(0, out eCrv)) return;
      if (eCrv == null) return;
      // Any failed step up to here returns with both outputs unset, so Start and End are only ever
      // written together.
      if (!eCrv.LoadGeometry()) return;

      // Index 0 maps to Start and index 1 to End, matching RegisterOutputParams.
      iData.SetData(0, eCrv.Curve.PointAtStart());
      iData.SetData(1, eCrv.Curve.PointAtEnd());
    }
    public override Guid ComponentGuid
    {
      get { return new Guid("{11BBD48B-BB0A-4f1b-8167-FA297590390D}"); }
    }
    public override System.Drawing.Bitmap Icon_24x24
    {
      get { return Resources.Custom_24x24_CurveEnds; }
    }
  }
}
