using System;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

namespace CurveComponents
{
    /// <summary>
    /// Component that shatters a curve into segments based on intersection with a BRep.
    /// </summary>
    public class Component_SplitCurveBRep : EH_Component
    {
        #region EH_Component implementation

        /// <summary>
        /// Initializes a new instance of the Component_SplitCurveBRep class.
        /// </summary>
        public Component_SplitCurveBRep()
            : base("Split with BRep", "Split", "Split a curve with a BRep.",
                "Curve", "Util")
        { }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Curve to split", false);
            // Splitting does not test the BRep for closure; any valid BRep that the curve crosses
            // will cut it.
            pManager.Register_BRepParam("BRep", "B", "BRep to split with", false);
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
            EH_Brep cb = null;

            if (!iData.GetData(0, out cc)) { return; }
            if (!iData.GetData(1, out cb)) { return; }

            if (!cc.IsValid) { return; }
            if (!cb.IsValid) { return; }

            RMA.OpenNURBS.IOnCurve crv = cc.Curve;

            // Intersect curve with BRep
            var pts = Component_ShatterCurve.IntersectCurveBRep(crv, cb.BRep);
            if (pts == null) { AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Curve | BRep intersection failed"); return; }
            // With no hits, neither curves nor points are output, unlike the multiple-BRep
            // version, which passes the curve through.
            if (pts == null || pts.Count == 0) { return; }

            // Points are written in the order they were found, before the seam moves, so this
            // order need not follow the curve.
            foreach (var pt in pts)
                iData.SetData(1, pt);

            // Make sure first pt is seam-intersection
            crv = Component_ShatterCurve.AdjustIntersectionSeam(crv, pts);

            // Project points onto main curves
            var prms = Component_ShatterCurve.ProjectPoints(crv, pts);
            // Projecting the 3D points back onto the adjusted curve turns them into parameters in
            // that curve's domain.
            if (prms == null || prms.Count == 0) { return; }

            // Shatter curve
            var curs = Component_ShatterCurve.ShatterCurve(crv, prms);
            if (curs == null || curs.Count == 0) { return; }

            foreach (var cur in curs) {
                iData.SetData(0, cur);
            }
        }

        /// <summary>
        /// Component guid is "{4BDC2EB0-24ED-4c90-A27B-A32DB069EAEF}".
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{4BDC2EB0-24ED-4c90-A27B-A32DB069EAEF}"); }
        }

        /// <summary>
        /// Gets the icon for this component.
        /// </summary>
        public override System.Drawing.Bitmap Icon_24x24
        {
            get { return Properties.Resources.Custom_24x24_SplitCurveBRep; }
        }
        #endregion
    }
}
