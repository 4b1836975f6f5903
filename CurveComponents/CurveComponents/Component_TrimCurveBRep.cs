using System;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

namespace CurveComponents
{
    /// <summary>
    /// Component that trims a curve with a BRep.
    /// </summary>
    public class Component_TrimCurveBRep : EH_Component
    {
        #region EH_Component implementation

        /// <summary>
        /// Initializes a new instance of the Component_TrimCurveBRep class.
        /// </summary>
        public Component_TrimCurveBRep()
            : base("Trim with BRep", "Trim", "Trim a curve with a BRep.",
                "Curve", "Util")
        { }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Curve to trim", false);
            pManager.Register_BRepParam("BRep", "B", "BRep to trim against", false);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("Inside", "Ci", "Split curves inside the BRep");
            pManager.Register_CurveParam("Outside", "Co", "Split curves outside the BRep");
        }

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        /// <param name="iData">Access object that can be used to retrieve data from input parameters and 
        /// store data in output parameters.</param>
        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Curve cc = null;
            EH_Brep cb = null;

            if (!iData.GetData(0, out cc)) { return; }
            if (!iData.GetData(1, out cb)) { return; }

            if (!cc.IsValid) { return; }
            if (!cb.IsValid) { return; }

            // An open BRep only draws a warning and the trim still runs. However, IsSegmentInBrep
            // returns false for a BRep that is not solid, so every piece then lands in Outside.
            if (!cb.BRep.IsSolid())
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Curves should only be trimmed with a closed BRep.");
            }

            RMA.OpenNURBS.IOnCurve crv = cc.Curve;

            // Intersect curve with BRep
            var pts = Component_ShatterCurve.IntersectCurveBRep(crv, cb.BRep);
            if (pts == null) { AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Curve | BRep intersection failed"); return; }
            // With no crossing the curve lies wholly on one side, so a single midpoint test
            // classifies the whole curve.
            if (pts == null || pts.Count == 0) {
                if (Component_ShatterCurve.IsSegmentInBrep(crv, cb.BRep)) {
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
            // Parameters must come from the curve after the seam adjustment, because moving the
            // seam changes the parameterization.
            if (prms == null || prms.Count == 0) { return; }

            // Shatter curve
            var curs = Component_ShatterCurve.ShatterCurve(crv, prms);
            if (curs == null || curs.Count == 0) { return; }

            // Check if curve is inside BRep or not
            foreach (var cur in curs) {
                // Each piece between two consecutive crossings is taken to lie on one side, so its
                // midpoint decides the whole piece.
                if (Component_ShatterCurve.IsSegmentInBrep(cur, cb.BRep)) {
                    iData.SetData(0, cur);
                } else {
                    iData.SetData(1, cur);
                }
            }
        }

        /// <summary>
        /// Component guid is "{3EBA04BC-00E8-416d-B58F-A3DC8B3E22E2}".
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{3EBA04BC-00E8-416d-B58F-A3DC8B3E22E2}"); }
        }

        /// <summary>
        /// Gets the icon for this component.
        /// </summary>
        public override System.Drawing.Bitmap Icon_24x24
        {
            get { return Properties.Resources.Custom_24x24_TrimCurveBRep; }
        }
        #endregion
    }
}
