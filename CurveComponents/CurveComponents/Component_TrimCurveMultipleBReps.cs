using System;
using System.Collections.Generic;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

namespace CurveComponents
{
    /// <summary>
    /// Component that trims a curve with multiple BReps.
    /// </summary>
    public class Component_TrimCurveMultipleBReps : EH_Component
    {
        #region EH_Component implementation

        /// <summary>
        /// Initializes a new instance of the Component_TrimCurveMultipleBReps class.
        /// </summary>
        public Component_TrimCurveMultipleBReps()
            : base("Trim with BReps", "Trim", "Trim a curve with multiple BReps.",
                "Curve", "Util")
        { }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Curve to trim", false);
            pManager.Register_BRepParam("BRep", "B", "BRep to trim against", true);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("Inside", "Ci", "Split curves on the inside of the trimming BReps");
            pManager.Register_CurveParam("Outside", "Co", "Split curves on the outside of the trimming BReps");
        }

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        /// <param name="iData">Access object that can be used to retrieve data from input parameters and 
        /// store data in output parameters.</param>
        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Curve cc = null;
            var cbs = new List<EH_Brep>();

            if (!iData.GetData(0, out cc)) { return; }
            if (!iData.GetDataList(1, cbs)) { return; }

            if (!cc.IsValid) { return; }

            // Unpack data
            var bs = new List<RMA.OpenNURBS.IOnBrep>();
            // Open BReps are still kept in bs, so they still cut the curve; they are only skipped
            // by the inside test.
            foreach (var cb in cbs) {
                if (cb.IsValid) {
                    bs.Add(cb.BRep);
                    if (!cb.BRep.IsSolid()) {
                        AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Brep is not closed and will be ignored during inside/outside testing.");
                    }
                } else {
                    // An invalid BRep is dropped entirely. It neither cuts the curve nor takes
                    // part in the inside test.
                    AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Brep is invalid and cannot be used in a trimming operation.");
                }
            }

            RMA.OpenNURBS.IOnCurve crv = cc.Curve;

            // Intersect curve with BReps
            var pts = Component_ShatterCurve.IntersectCurveBreps(crv, bs);
            if (pts == null) { AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Curve | BRep intersection failed"); return; }
            // This branch also catches an empty bs. In that case IsSegmentInBrep finds nothing to
            // test and the whole curve goes to Outside.
            if (pts == null || pts.Count == 0) {
                if (Component_ShatterCurve.IsSegmentInBrep(crv, bs)) {
                    iData.SetData(0, crv);
                } else {
                    iData.SetData(1, crv);
                }

                return;
            }

            // Make sure first pt is seam-intersection
            crv = Component_ShatterCurve.AdjustIntersectionSeam(crv, pts);

            // Project points onto main curves
            var prms = Component_ShatterCurve.ProjectPoints(crv, pts);
            if (prms == null || prms.Count == 0) { return; }

            // Shatter curve
            var curs = Component_ShatterCurve.ShatterCurve(crv, prms);
            if (curs == null || curs.Count == 0) { return; }

            // Check if curve is inside BRep or not
            foreach (var cur in curs) {
                // A piece counts as inside when its midpoint lies in any closed BRep, so the
                // Inside output follows the union of the solids. Where solids overlap, a piece
                // inside both still goes to Inside once.
                if (Component_ShatterCurve.IsSegmentInBrep(cur, bs)) {
                    iData.SetData(0, cur);
                } else {
                    iData.SetData(1, cur);
                }
            }
        }

        /// <summary>
        /// Component guid is "{916E7EBC-524C-47ce-8936-E50A09A7B43C}".
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{916E7EBC-524C-47ce-8936-E50A09A7B43C}"); }
        }

        /// <summary>
        /// Gets the icon for this component.
        /// </summary>
        public override System.Drawing.Bitmap Icon_24x24
        {
            get { return Properties.Resources.Custom_24x24_TrimCurveMultipleBRep; }
        }
        #endregion
    }
}
