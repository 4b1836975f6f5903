/*
 * Joins a list of curves with Rhino's curve merge at the active document's absolute tolerance. The
 * component is hidden from the user interface but keeps its own ComponentGuid. Compared with
 * Component_JoinCurves, it has no preserve input and always passes false for direction
 * preservation. It checks each curve with LoadGeometry instead of IsValid. Otherwise the flow is
 * the same: an empty list warns, a single curve is duplicated, unloadable curves are skipped, and
 * every merged result is written to output 0.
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
    public class Component_JoinCurves_OBSOLETE : EH_Component
    {
        /// <summary>
        /// The nickname "Join" is the same as the replacement component's; the display name and
        /// description mark this one as obsolete.
        /// </summary>
        public Component_JoinCurves_OBSOLETE():base("Join Curves [OBSOLETE]","Join","This component is obsolete. It has been replaced by a better Join curves component.","Curve","Util"){}

        public override bool ExposeInUI
        {
            get
            {
                // Returning false keeps the component out of the visible toolbars.
                return false;
            }
        }
        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_CurveParam("Curves", "C", "Curves to join", true);
        }
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("Curves", "C", "Join result");
        }
        protected override void SolveInstance(EH_IndexList iData)
        {
            List<EH_Curve> curves = new List<EH_Curve>();
            if (!iData.GetDataList<EH_Curve>(0, curves))
                return;

            if (curves.Count==0)
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "No curve geometry was provided");
                return;
            }

            if (curves.Count == 1)
            {
                // A single curve is returned as a duplicate without being loaded or merged.
                iData.SetData(0, curves[0].DuplicateCurve());
                return;
            }

            List<OnCurve> crvs = new List<OnCurve>();
            for (int i = 0; i < curves.Count; i++)
            {
                // Geometry has to load before .Curve is used. A curve that fails to load is
                // reported and skipped, and the remaining curves are still joined.
                if (curves[i].LoadGeometry())
                    crvs.Add(curves[i].Curve);
                else
                    AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Curve geometry failed to load");
            }

            if (crvs.Count == 0)
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "No curve geometry could be loaded");
                return;
            }

            OnCurve[] result = null;
            // Direction preservation is hard-coded to false, so the merge is not asked to keep
            // input directions.
            if (RhUtil.RhinoMergeCurves(crvs.ToArray(), ref result, RhUtil.RhinoApp().ActiveDoc().AbsoluteTolerance(), false))
            {
                // A success result with a null array is reported as an error.
                if (result == null)
                {
                    AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Joining algorithm failed to return results");
                    return;
                }

                for (int i = 0; i < result.Length; i++)
                    iData.SetData(0, new EH_Curve(result[i]));
                return;
            }
            AddRuntimeMessage(EH_RuntimeMessageLevel.Error,"Curve joining failed");

        }

        /// <summary>
        /// This GUID differs from Component_JoinCurves, so the two components are distinct.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{54531A39-8C5F-417c-8607-D66335412AEC}"); }
        }

        public override Bitmap Icon_24x24
        {
            get { return Properties.Resources.Custom_24x24_JoinCurves; }
        }
    }//End Component_JoinCurves_OBSOLETE
}//End NameSpace CurveComponents
