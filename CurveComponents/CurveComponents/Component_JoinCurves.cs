/*
 * Joins a list of curves with Rhino's curve merge, using the active document's absolute tolerance
 * and an option to preserve input directions, and writes out every resulting curve. SolveInstance
 * reads the preserve flag before the list. An empty list produces a warning. A single curve is
 * passed through as a duplicate without being merged. Invalid curves are dropped with a warning,
 * and only valid ones reach the merge.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Grasshopper.Kernel;

using RMA.OpenNURBS;
using RMA.Rhino;

using Grasshopper.Kernel.Types;

namespace CurveComponents
{
    public class Component_JoinCurves:EH_Component
    {
        public Component_JoinCurves() : base("Join Curves", "Join", "Join as many curves as possible", "Curve", "Util") { }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_CurveParam("Curves", "C", "Curves to join", true);
            // The preserve flag defaults to false.
            pManager.Register_BooleanParam("Preserve", "P", "Preserve direction of input curves", false, false);
        }
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("Curves", "C", "Joined curves and individual curves that could not be joined.");
        }
        protected override void SolveInstance(EH_IndexList iData)
        {
            bool preserve = false;
            if (!iData.GetData<bool>(1, out preserve))
                return;

            List<EH_Curve> curves = new List<EH_Curve>();
            if (!iData.GetDataList<EH_Curve>(0, curves))
                return;

            if (curves.Count == 0)
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Insufficient curves for join operation");
                return;
            }

            if (curves.Count == 1)
            {
                // A single input is returned without an IsValid check and without passing through
                // the merge.
                iData.SetData(0, curves[0].DuplicateCurve());
                return;
            }

            List<OnCurve> crvs = new List<OnCurve>();
            for (int i = 0; i < curves.Count; i++)
            {
                // Each invalid curve adds its own warning, but the join still proceeds with the
                // rest. Even one remaining valid curve goes through the merge.
                if (curves[i].IsValid)
                    crvs.Add(curves[i].Curve);
                else
                    AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Curve geometry failed to load");
            }

            if (crvs.Count == 0)
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Insufficient curves for join operation");
                return;
            }

            OnCurve[] result = null;
            // The tolerance comes from the active Rhino document, so the result depends on that
            // document's units and settings. The preserve flag is passed straight through to the
            // merge.
            if (RhUtil.RhinoMergeCurves(crvs.ToArray(), ref result, RhUtil.RhinoApp().ActiveDoc().AbsoluteTolerance(), preserve))
            {
                // The merge can report success while leaving result null. That case is treated as
                // an error rather than as an empty output.
                if (result == null)
                {
                    AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Joining algorithm failed to return results");
                    return;
                }

                // Each merged curve is wrapped in a new EH_Curve and written to output 0 in the
                // order the merge returned them.
                for (int i = 0; i < result.Length; i++)
                    iData.SetData(0, new EH_Curve(result[i]));
                return;
            }
            AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Curve joining failed");

        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{8073A420-6BEC-49e3-9B18-367F6FD76AC3}"); }
        }

        public override Bitmap Icon_24x24
        {
            get { return Properties.Resources.Custom_24x24_JoinCurves; }
        }
    }//End component_JoinCurves
}//End NameSpace CurveComponents
