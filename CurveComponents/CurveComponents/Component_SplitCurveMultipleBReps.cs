using System;
using System.Collections.Generic;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

namespace CurveComponents
{
    /// <summary>
    /// Component that splits a curve with multiple BReps.
    /// </summary>
    public class Component_SplitCurveMultipleBReps : EH_Component
    {
        #region EH_Component implementation

        /// <summary>
        /// Initializes a new instance of the Component_SplitCurveMultipleBReps class.
        /// </summary>
        public Component_SplitCurveMultipleBReps()
            : base("Split with BReps", "Split", "Split a curve with multiple BReps.",
                "Curve", "Util")
        { }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Curve to trim", false);
            // This input is a list, so one curve is split against every BRep at once.
            pManager.Register_BRepParam("BRep", "B", "BRep to trim against", true);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Split curves");
            pManager.Register_PointParam("Points", "P", "Split points");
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
            // An invalid BRep is reported and skipped, and the solve carries on with the rest. The
            // error is shown each time this happens.
            foreach (var cb in cbs) {
                if (cb.IsValid) {
                    bs.Add(cb.BRep);
                } else {
                    AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Brep is invalid and cannot be used in a splitting operation.");
                }
            }

            RMA.OpenNURBS.IOnCurve crv = cc.Curve;

            // Intersect curve with BReps
            var pts = Component_ShatterCurve.IntersectCurveBreps(crv, bs);
            if (pts == null) { AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Curve | BRep intersection failed"); return; }
            // With no intersections, for example when every BRep was invalid or the list was
            // empty, the curve passes through whole as the single split piece.
            if (pts == null || pts.Count == 0) {
                iData.SetData(0, crv);
                return;
            }

            // Overlapping BReps can give duplicate points. They are output as they are, but
            // ShatterCurve skips the repeated parameters.
            foreach (var pt in pts) {
                iData.SetData(1, pt);
            }

            // Make sure first pt is seam-intersection
            crv = Component_ShatterCurve.AdjustIntersectionSeam(crv, pts);

            // Project points onto main curves
            var prms = Component_ShatterCurve.ProjectPoints(crv, pts);
            if (prms == null || prms.Count == 0) { return; }

            // Shatter curve
            var curs = Component_ShatterCurve.ShatterCurve(crv, prms);
            if (curs == null || curs.Count == 0) { return; }

            foreach (var cur in curs) {
                iData.SetData(0, cur);
            }
        }

        /// <summary>
        /// Component guid is "{5B742537-9BCB-4f06-9613-866DA5BF845E}".
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{5B742537-9BCB-4f06-9613-866DA5BF845E}"); }
        }

        /// <summary>
        /// Gets the icon for this component.
        /// </summary>
        public override System.Drawing.Bitmap Icon_24x24
        {
            get { return Properties.Resources.Custom_24x24_SplitCurveMultipleBRep; }
        }
        #endregion
    }
}
