using System;
using System.Collections.Generic;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using RMA.OpenNURBS;
using RMA.Rhino;

namespace CurveComponents
{
    /// <summary>
    /// Component that shatters a curve into individual segments.
    /// </summary>
    public class Component_ShatterCurve : EH_Component
    {
        #region EH_Component implementation

        /// <summary>
        /// Initializes a new instance of the Component_ShatterCurve class.
        /// </summary>
        public Component_ShatterCurve()
            : base("Shatter", "Shatter", "Shatter a curve into segments.",
                "Curve", "Division")
        { }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Curve to trim", false);
            // This input is a list, so several split parameters come in together for one curve.
            pManager.Register_DoubleParam("Parameters", "t", "Parameters to split at", true);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("Segments", "S", "Shattered remains");
        }

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        /// <param name="iData">Access object that can be used to retrieve data from input parameters and 
        /// store data in output parameters.</param>
        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Curve c = null;
            var ts = new List<double>();

            if (!iData.GetData(0, out c)) { return; }
            // An empty parameter list returns early, so the output stays empty rather than passing
            // the curve through whole.
            if (!iData.GetDataList(1, ts)) { return; }

            if (!c.IsValid) { return; }
            if (ts.Count == 0) { return; }

            // Strip parameters outside of curve domain
            var crvDom = c.Curve.Domain();
            // The loop walks backwards so that RemoveAt does not shift the items still to be
            // checked. The end points themselves are removed too, since a cut there would make a
            // zero-length piece.
            for (int i = ts.Count - 1; i >= 0; i--)
                if (ts[i] >= crvDom.Max() || ts[i] <= crvDom.Min())
                    ts.RemoveAt(i);

            // ShatterCurve sorts ts in place when it is out of order.
            var segs = ShatterCurve(c.Curve, ts);

            // If every parameter was stripped, ShatterCurve gets an empty list and returns no
            // segments, so that case is reported as an error as well.
            if (segs == null || segs.Count == 0) {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Curve shattering failed");
                return;
            }

            foreach (var seg in segs) {
                iData.SetData(0, seg);
            }
        }

        /// <summary>
        /// Component guid is "{2AD2A4D4-3DE1-42f6-A4B8-F71835F35710}".
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{2AD2A4D4-3DE1-42f6-A4B8-F71835F35710}"); }
        }

        /// <summary>
        /// Gets the icon for this component.
        /// </summary>
        public override System.Drawing.Bitmap Icon_24x24
        {
            get { return Properties.Resources.Custom_24x24_ShatterCurve; }
        }
        #endregion

        #region utility functions
        /// <summary>
        /// Intersect a curve with a reference brep.
        /// </summary>
        /// <param name="crv">Curve to intersect.</param>
        /// <param name="brp">Intersecting BRep.</param>
        /// <returns>List of intersection points.</returns>
        public static List<On3dPoint> IntersectCurveBRep(IOnCurve crv, IOnBrep brp)
        {
            RMA.OpenNURBS.OnCurve[] overlaps;
            RMA.OpenNURBS.On3dPointArray ppts;

            // A failed intersection gives null. Only the point hits are used and the overlap curves
            // are dropped, so a stretch of curve lying on the surface gives no split points of its
            // own.
            if (!RMA.Rhino.RhUtil.RhinoCurveBrepIntersect(
                crv,
                brp,
                Grasshopper.Kernel.EH_Component.DocumentTolerance(),
                out overlaps,
                out ppts)) return null;

            if (ppts == null)
                return new List<On3dPoint>();

            var parts = new List<On3dPoint>();
            foreach (On3dPoint pt in ppts)
                parts.Add(pt);

            return parts;
        }

        /// <summary>
        /// Intersect a curve with a sequence of reference breps.
        /// </summary>
        /// <param name="crv">Curve to intersect.</param>
        /// <param name="breps">Intersecting BReps.</param>
        /// <returns>List of intersection points.</returns>
        public static List<On3dPoint> IntersectCurveBreps(IOnCurve crv, IEnumerable<IOnBrep> breps)
        {
            var allPts = new List<On3dPoint>();

            // Points from all breps are concatenated with no merging, so a point shared by two
            // breps appears twice.
            foreach (var brp in breps) {
                var pts = IntersectCurveBRep(crv, brp);
                if (pts == null) return null;
                allPts.AddRange(pts);
            }

            return allPts;
        }

        /// <summary>
        /// Check if segment's start point is a intersection point, and update an intersection point as new seam if it is not. It would be better to update the start point at the very beginning, so every returning segments could be in the right order to perform segment-based processes.
        /// </summary>
        /// <param name="crv">Curve to shatter.</param>
        /// <param name="pts">Intersecting points that may be matched with the start point.</param>
        /// <returns>New curve with potential updated seam.</returns>
        public static IOnCurve AdjustIntersectionSeam(IOnCurve crv, List<On3dPoint> pts)
        {
            // Open curves are returned unchanged, because their start and end already bound the
            // pieces.
            if (crv == null) { return crv; }
            if (pts == null) { return crv; }
            if (pts.Count == 0) { return crv; }
            if (!crv.IsClosed()) { return crv; }

            // Get start pt
            var sPt = crv.PointAtStart();

            // Check if one of the intersection pts is the start pt
            foreach (var pt in pts) {
                // This uses exact equality, so a hit that is only within tolerance of the seam
                // still moves the seam.
                if (pt.DistanceTo(sPt) == 0) {
                    return crv;
                }
            }

            // Get parameter of first point on curve
            double t = 0;
            // The new seam is placed at the first listed point, whatever its order along the
            // curve.
            crv.GetClosestPoint(pts[0], ref t);

            var nCrv = crv.DuplicateCurve();
            // If moving the seam fails, the original curve is kept instead of the duplicate.
            bool check = nCrv.ChangeClosedCurveSeam(t);

            return (check ? nCrv : crv);
        }

        /// <summary>
        /// Project a point on a curve using geometric closest point.
        /// </summary>
        /// <param name="crv">Curve to project onto.</param>
        /// <param name="pts">Points to project.</param>
        /// <returns>Parameters on curve.</returns>
        public static List<double> ProjectPoints(IOnCurve crv, List<On3dPoint> pts)
        {
            var prms = new List<double>();

            if (crv == null) { return prms; }
            if (pts == null) { return prms; }
            if (pts.Count == 0) { return prms; }

            double t = 0;

            for (int i = 0; i < pts.Count; i++) {
                // Points whose closest-point search fails are dropped silently, so the result can
                // be shorter than pts.
                if (crv.GetClosestPoint(pts[i], ref t)) {
                    prms.Add(t);
                }
            }

            return prms;
        }

        /// <summary>
        /// Shatter a curve at a set of parameters and return just the curve segments.
        /// </summary>
        /// <param name="crv">Curve to shatter.</param>
        /// <param name="ts">Parameters on the curve.</param>
        /// <returns>Curve segments.</returns>
        public static List<OnNurbsCurve> ShatterCurve(IOnCurve crv, List<double> ts)
        {
            var segs = new List<OnNurbsCurve>();

            if (crv == null) { return segs; }
            if (ts == null) { return segs; }
            if (ts.Count == 0) { return segs; }

            // Check parameter order
            for (int i = 0; i < ts.Count - 1; i++) {
                // Sorting happens only if an inversion is found. The list is sorted in place,
                // which changes the caller's list.
                if (ts[i] > ts[i + 1]) {
                    ts.Sort();
                    break;
                }
            }

            // Get start parameter
            var t0 = crv.Domain().Min();
            var tS = t0;

            // Handle segments between consecutive parameters
            for (int i = 0; i < ts.Count; i++) {
                tS = ts[i];
                // A parameter equal to the previous cut, within 1e-12, is skipped, so duplicates
                // do not produce zero-length segments. Example: ts {1, 1, 2} on the domain [0, 3]
                // cuts [0,1], [1,2] and [2,3].
                if (Math.Abs(tS - t0) > 1e-12) {
                    var seg = new OnNurbsCurve();
                    // Each piece is rebuilt as a NURBS curve over the sub-interval [t0, tS].
                    // Invalid results are dropped, so there can be fewer segments than cuts.
                    crv.NurbsCurve(seg, Grasshopper.Kernel.EH_Component.DocumentTolerance(), new RMA.OpenNURBS.OnInterval(t0, tS));

                    if (seg.IsValid()) {
                        segs.Add(seg);
                    }

                    t0 = tS;
                }
            }

            // Handle ending segment
            if (Math.Abs(crv.Domain().Max() - tS) > 1e-10) {
                var seg = new OnNurbsCurve();
                crv.NurbsCurve(seg, Grasshopper.Kernel.EH_Component.DocumentTolerance(), new RMA.OpenNURBS.OnInterval(tS, crv.Domain().Max()));

                if (seg.IsValid()) {
                    segs.Add(seg);
                }
            }

            return segs;
        }

        /// <summary>
        /// Check if curve midpoint is inside BRep.
        /// </summary>
        /// <param name="crv">Curve geometry.</param>
        /// <param name="brp">BRep reference.</param>
        /// <returns>Boolean value, true if inside.</returns>
        public static bool IsSegmentInBrep(IOnCurve crv, IOnBrep brp)
        {
            if (crv == null) { return false; }
            if (brp == null) { return false; }
            // Open breps always count as outside.
            if (!brp.IsSolid()) { return false; }

            // Only the middle parameter is tested, so the whole segment is taken to be on the same
            // side as that one point. This assumes no other crossing lies between its ends.
            var mid = crv.PointAt(crv.Domain().Mid());
            return RMA.Rhino.RhUtil.RhinoIsPointInBrep(brp, mid, Grasshopper.Kernel.EH_Component.DocumentTolerance(), false);
        }

        /// <summary>
        /// Check if curve midpoint is inside any of the BReps.
        /// </summary>
        /// <param name="crv">Curve geometry.</param>
        /// <param name="brp">BRep references.</param>
        /// <returns>Boolean value, true if inside.</returns>
        public static bool IsSegmentInBrep(IOnCurve crv, List<IOnBrep> brp)
        {
            if (crv == null) { return false; }
            if (brp == null) { return false; }

            // Returns true as soon as any brep contains the midpoint. The result is the union of
            // the solids, not each one on its own.
            foreach (var b in brp) {
                if (IsSegmentInBrep(crv, b)) {
                    return true;
                }
            }

            return false;
        }
        #endregion
    }
}
