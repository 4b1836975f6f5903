/*
 * Splits a curve into segments and reports their vertices. SolveInstance reads the curve and the
 * recursion flag and lets CurveSegments fill one list. It then outputs each segment and its end
 * point, with the first segment's start point put before them. CurveSegments splits a polycurve
 * into its segment curves, recursing into nested ones only when asked. It turns a polyline into
 * one line per edge, and any other curve into the spans of its NURBS form between position (C0)
 * discontinuities.
 */
using System;
using System.Collections.Generic;

using Grasshopper;
using Grasshopper.Kernel;
using RMA.OpenNURBS;
using Grasshopper.Kernel.Types;
using CurveComponents.Properties;

namespace AnalysisComponents
{
    public class Component_ExplodeCurve : EH_Component
    {
        /// <summary>
        /// Initializes a new instance of the Component_ExplodeCurve class.
        /// </summary>
        public Component_ExplodeCurve()
            : base("Explode", "Explode",
              "Decompose a curve into its component parts.",
              "Curve", "Analysis")
        {
        }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Curve to decompose", false);
            pManager.Register_BooleanParam("Recursive", "R", "Recursive decomposition until all segments are atomic", true, false);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("Segments", "S", "Segments that make up the base curve");
            pManager.Register_PointParam("Vertices", "V", "Vertices of the curve segments");
        }

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        protected override void SolveInstance(EH_IndexList DA)
        {
            OnCurve C = null;
            EH_Boolean R = null;

            if (!DA.GetData(0, out C)) { return; }
            if (C == null) { return; }
            if (!DA.GetData(1, out R)) { return; }
            if (R == null) { return; }

            List<IOnCurve> L = new List<IOnCurve>();

            // The return value is ignored; a curve that cannot be taken apart leaves the list
            // empty and nothing is output.
            CurveSegments(L, C, R.Value);

            // Vertices are the first segment's start followed by each segment's end, so n segments
            // give n+1 vertices.
            if (L.Count > 0)
            {
                DA.SetData(1, L[0].PointAtStart());
            }

            for (int i = 0; i < L.Count; i++)
            {
                DA.SetData(0, L[i]);
                DA.SetData(1, L[i].PointAtEnd());
            }
        }

        /// <summary>
        /// Appends the pieces of crv to L in curve order and returns false only for null input or a
        /// polycurve without segments. L is shared through the recursion.
        /// </summary>
        protected bool CurveSegments(List<IOnCurve> L, IOnCurve crv, bool Recursive)
        {
            if (crv == null) { return false; }

            if (crv.IsKindOf(OnPolyCurve.m_ON_PolyCurve_class_id))
            {
                IOnPolyCurve p = OnPolyCurve.ConstCast(crv);
                IOnCurve[] segs = p.SegmentCurves();
                if (segs == null) { return false; }
                if (segs.Length == 0) { return false; }
                // Recursive only matters here: without it nested polycurves stay whole, while
                // non-polycurve input is always split at kinks whatever the flag.
                if (Recursive == true)
                {
                    foreach (IOnCurve seg in segs)
                    {
                        CurveSegments(L, seg, true);
                    }
                    return true;
                }
                else
                {
                    L.AddRange(segs);
                    return true;
                }
            }
            else if (crv.IsKindOf(OnPolylineCurve.m_ON_PolylineCurve_class_id))
            {
                IOnPolylineCurve p = OnPolylineCurve.ConstCast(crv);
                // A polyline with n vertices gives n-1 lines; with fewer than two vertices nothing
                // is added, yet true is returned.
                for (int i = 0; i < p.m_pline.Count() - 1; i++)
                {
                    L.Add(new OnLineCurve(p.m_pline[i], p.m_pline[i + 1]));
                }
                return true;
            }

            OnNurbsCurve n = crv.NurbsCurve();
            if (n == null) { return false; }
            double t0 = n.Domain().Min(); double t1 = n.Domain().Max();
            double t = t0;

            // L may already hold earlier pieces, so this size tells whether this call added any
            // span.
            int count = L.Count;
            // Each call finds the next C0 discontinuity after t0 and before t1. Example: domain
            // [0,3] with kinks at 1 and 2 gives spans [0,1] and [1,2] here and the tail [2,3]
            // below.
            while (n.GetNextDiscontinuity(IOn.continuity.C0_continuous, t0, t1, ref t))
            {
                OnInterval range = new OnInterval(t0, t);
                // Spans shorter than 1e-10 are skipped while t0 still advances, so coincident
                // discontinuities yield no degenerate pieces.
                if (range.Length() < 1e-10)
                {
                    t0 = t;
                    continue;
                }
                OnNurbsCurve nn = new OnNurbsCurve(n);
                nn.Trim(range);
                if (nn.IsValid())
                {
                    L.Add(nn);
                }
                t0 = t;
            }
            // The loop ends at the last discontinuity, so the tail up to t1 is added here, but
            // only if something was split.
            if (L.Count > count)
            {
                OnInterval last = new OnInterval(t0, t1);
                if (last.Length() >= 1e-10)
                {
                    OnNurbsCurve nl = new OnNurbsCurve(n);
                    nl.Trim(last);
                    if (nl.IsValid())
                    {
                        L.Add(nl);
                    }
                }
            }
            // With no discontinuity or no usable span, the whole NURBS curve is a single segment.
            if (L.Count == count)
            {
                L.Add(n);
            }
            return true;
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{AFB96615-C59A-45c9-9CAC-E27ACB1C7CA0}"); }
        }

        /// <summary>
        /// Gets the 24x24 components icon.
        /// </summary>
        public override System.Drawing.Bitmap Icon_24x24
        {
            get { return Resources.Custom_24x24_DecomposeCurve; }
        }
    }
}
