/*
 * Trims a curve with one closed region curve and provides static geometry helpers that the
 * multi-region component also calls. Both the curve and region copies are projected onto a plane,
 * then intersected to find parameters on the curve, and the curve is split there. Each resulting
 * piece is sorted by whether its parameter midpoint falls inside the region. The plane is either
 * supplied or fitted to points sampled along the curve. Every FitPlane overload falls back to the
 * world XY plane when it has nothing to fit.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;
using RMA.Rhino;

namespace CurveComponents
{
    public class Component_TrimCurveRegion : EH_Component
    {
        public Component_TrimCurveRegion()
          : base("Trim with Region", "Trim",
              "Trim a curve with a region.",
              "Curve", "Util")
        {

        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Curve to trim", false);
            pManager.Register_CurveParam("Region", "R", "Region to trim against", false);
            pManager.Register_PlaneParam("Plane", "P", "Optional solution plane. If omitted the curve best-fit plane is used.", false);
            // Marks the plane input optional so the component can solve without a plane connected.
            pManager[2].OptionalParameter = true;
        }
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("Inside", "Ci", "Split curves inside the region");
            pManager.Register_CurveParam("Outside", "Co", "Split curves outside the region");
        }
        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Curve cv = null;
            EH_Curve reg = null;
            OnPlane pln = null;

            if (!iData.GetData(0, out cv)) return;
            if (!iData.GetData(1, out reg)) return;
            // The plane is optional, so a failed read leaves pln null and it is fitted below.
            iData.GetData(2, out pln);

            if (!cv.IsValid) return;
            if (!reg.IsValid) return;
            // Only a warning is given. An open region makes IsCurveInRegion return false, so every
            // piece then goes to Outside.
            if (!reg.Curve.IsClosed())
                AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Curves should only be trimmed with a closed Region.");

            if (pln == null)
                pln = FitPlane(cv.Curve);

            List<double> t = IntersectCurveRegion(cv.Curve, reg.Curve, pln);
            if (t == null || t.Count == 0)
            {
                if (IsCurveInRegion(cv.Curve, reg.Curve, pln))
                    iData.SetData(0, cv);
                else
                    iData.SetData(1, cv);
                return;
            }

            // The intersection parameters are passed to Component_ShatterCurve.ShatterCurve. A
            // null or empty result sets no output.
            List<OnNurbsCurve> segs = Component_ShatterCurve.ShatterCurve(cv.Curve, t);
            if (segs == null) return;
            if (segs.Count == 0) return;

            foreach (OnNurbsCurve seg in segs)
            {
                if (IsCurveInRegion(seg, reg.Curve, pln))
                    iData.SetData(0, seg);
                else
                    iData.SetData(1, seg);
            }
           
        }

        /// <summary>
        /// A null curve yields the world XY plane. Otherwise the plane is fitted to 20 points
        /// sampled along the curve.
        /// </summary>
        public static OnPlane FitPlane(IOnCurve crv)
        {
            if (crv == null) return new OnPlane(OnPlane.World_xy);

            On3dPointArray pts = new On3dPointArray();

            AppendCurvePointsToSet(crv, pts);

            return FitPlane(pts);
        }
        /// <summary>
        /// Pools sampled points from every curve in the list into one fit. A null or empty list
        /// yields world XY.
        /// </summary>
        public static OnPlane FitPlane(List<IOnCurve> crv)
        {
            if (crv == null) return new OnPlane(OnPlane.World_xy);
            if (crv.Count == 0) return new OnPlane(OnPlane.World_xy);

            On3dPointArray pts = new On3dPointArray();

            foreach (IOnCurve c in crv)
                AppendCurvePointsToSet(c, pts);

            return FitPlane(pts);
        }
        public static OnPlane FitPlane(On3dPointArray pts)
        {
            if (pts == null) return new OnPlane(OnPlane.World_xy);
            if (pts.Count() == 0) return new OnPlane(OnPlane.World_xy);
            // A single point cannot define a plane by fitting, so the plane is placed at that
            // point with world x and y axes.
            if (pts.Count() == 1) return new OnPlane(pts.First(), new On3dVector(1.0, 0.0, 0.0), new On3dVector(0.0, 1.0, 0.0));
            
            OnPlane pl = new OnPlane();
            OnBoundingBox bb = new OnBoundingBox();
            // A negative return from the Rhino fit means failure and falls back to world XY. The
            // bounding box is filled by the call but not used.
            if (RhUtil.RhinoFitPlaneToPoints(pts, ref pl, ref bb) < 0)
                return new OnPlane(OnPlane.World_xy);
            return pl;
        }

        /// <summary>
        /// Samples 20 points at the fractions 0.00, 0.05, and so on up to 0.95 of the domain. The
        /// end parameter itself is not sampled. For domain [0, 10], t runs 0, 0.5, …, 9.5.
        /// </summary>
        private static void AppendCurvePointsToSet(IOnCurve crv, On3dPointArray pts)
        {
            double t0 = crv.Domain().Min();
            double t1 = crv.Domain().Max();

            for (int i = 0; i < 100; i += 5)
            {
                double t = t0 + i * 0.01 * (t1 - t0);
                pts.Append(crv.PointAt(t));
            }
        }

        /// <summary>
        /// Tests only the point at the parameter midpoint of the domain, which need not be the
        /// arc-length midpoint. Any nonzero result from the Rhino point-in-curve test counts as
        /// inside. Null inputs or an open region give false.
        /// </summary>
        public static bool IsCurveInRegion(IOnCurve crv, IOnCurve reg, IOnPlane pln)
        {
            if (crv == null) return false;
            if (reg == null) return false;
            if (!reg.IsClosed()) return false;
            On3dPoint pt = crv.PointAt(crv.Domain().Mid());
            int rc = RhUtil.RhinoPointInPlanarClosedCurve(pt, reg, pln, DocumentTolerance());
            return (rc != 0);
        }
        /// <summary>
        /// Returns true as soon as the midpoint lies in any closed region. Open regions are
        /// skipped, and an empty list gives false.
        /// </summary>
        public static bool IsCurveInRegion(IOnCurve crv, List<IOnCurve> reg, IOnPlane pln)
        {
            if (crv == null) return false;
            if (reg == null) return false;

            On3dPoint pt = crv.PointAt(crv.Domain().Mid());
            foreach (IOnCurve c in reg)
            {
                if (!c.IsClosed()) continue;
                int rc = RhUtil.RhinoPointInPlanarClosedCurve(pt, c, pln, DocumentTolerance());
                if (rc != 0) return true;
            }
            return false;
        }
        /// <summary>
        /// Returns an empty list, never null, when the inputs are null or nothing intersects.
        /// </summary>
        public static List<double> IntersectCurveRegion(IOnCurve crv, IOnCurve reg, IOnPlane pln)
        {
            List<double> t = new List<double>();
            if (crv == null) return t;
            if (reg == null) return t;

            OnXform xform = new OnXform();
            // Projecting both copies onto the plane lets curves that miss each other in 3D still
            // cross in the plane. Duplicating keeps the caller's curves unchanged.
            xform.PlanarProjection(pln);

            OnCurve c = crv.DuplicateCurve();
            OnCurve r = reg.DuplicateCurve();
            c.Transform(xform);
            r.Transform(xform);

            ArrayOnX_EVENT xx = new ArrayOnX_EVENT();
            // The intersection uses half the document tolerance.
            if (c.IntersectCurve(r, ref xx, 0.5 * DocumentTolerance()) == 0) return t;

            // m_a[0] is the parameter on the first curve, c. These values are used directly as
            // split parameters on the unprojected crv.
            for (int i = 0; i < xx.Count(); ++i)
                t.Add(xx[i].get_m_a(0));

            return t;
        }
        /// <summary>
        /// Projects the curve once, then intersects it with a projected copy of each region in
        /// turn. All parameters are appended in region order, unsorted and without removing
        /// duplicates.
        /// </summary>
        public static List<double> IntersectCurveRegion(IOnCurve crv, List<IOnCurve> reg, IOnPlane pln)
        {
            List<double> t = new List<double>();
            if (crv == null) return t;
            if (reg == null) return t;
            if (reg.Count == 0) return t;

            OnXform xform = new OnXform();
            xform.PlanarProjection(pln);

            OnCurve c = crv.DuplicateCurve();
            c.Transform(xform);

            foreach (IOnCurve r0 in reg)
            {
                OnCurve r = r0.DuplicateCurve();
                r.Transform(xform);
                ArrayOnX_EVENT xx = new ArrayOnX_EVENT();
                if (c.IntersectCurve(r, ref xx, 0.5 * DocumentTolerance()) != 0)
                    for (int i = 0; i < xx.Count(); ++i)
                        t.Add(xx[i].get_m_a(0));
            }
            return t;
        }

        public override Guid ComponentGuid
        {
            // Grasshopper identifies this component type by this GUID, so a new value would make
            // it a different component.
            get { return new Guid("{3092CAF0-7CF9-4885-BCC0-E635D878832A}"); }
        }

        /// <summary>
        /// Provides an Icon for the component.
        /// </summary>
        public override System.Drawing.Bitmap Icon_24x24
        {
            get { return Properties.Resources.Custom_24x24_TrimCurveRegion; }
        }
    }
}
