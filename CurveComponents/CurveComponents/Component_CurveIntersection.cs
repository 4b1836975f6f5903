/*
 * Intersects two curves and reports each intersection event as a point, with the matching
 * parameter on each curve. SolveInstance reads both curves and stops without output if either is
 * missing or invalid. It then runs the curve–curve intersection at the active document's absolute
 * tolerance and walks the returned events. A point event produces one point, tA and tB; an overlap
 * event produces two of each, one for each end of the shared stretch.
 */
using System;

using System.Drawing;

using RMA.OpenNURBS;
using RMA.Rhino;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

namespace CurveComponents
{
    public class Component_CurveIntersection : EH_Component
    {
        /// <summary>
        /// Initializes a new instance of the Component_CurveIntersection class.
        /// </summary>
        public Component_CurveIntersection()
            : base("Curve | Curve", "CCX", "Solve intersection events for two curves.", "Intersect", "Physical")
        {
        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve A", "A", "First curve", false);
            pManager.Register_CurveParam("Curve B", "B", "Second curve", false);
        }

        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_PointParam("Points", "P", "Intersection events");
            pManager.Register_DoubleParam("Params A", "tA", "Parameters on first curve");
            pManager.Register_DoubleParam("Params B", "tB", "Parameters on second curve");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Curve crvA = null;
            EH_Curve crvB = null;
            if (!iData.GetData(0, out crvA)) { return; }
            if (!iData.GetData(1, out crvB)) { return; }

            if (!crvA.IsValid) { return; }
            if (!crvB.IsValid) { return; }

            ArrayOnX_EVENT xEvents = new ArrayOnX_EVENT();
            // The tolerance is read from the active Rhino document, so the same two curves can
            // give different events in documents with different absolute tolerances.
            int xCount = crvA.Curve.IntersectCurve(crvB.Curve, ref xEvents, RMA.Rhino.RhUtil.RhinoApp().ActiveDoc().AbsoluteTolerance());

            if (xCount > 0)
            {
                for (int x = 0; x < xCount; x++)
                {
                    On3dPoint ptAA = xEvents[x].get_m_pointA(0);
                    On3dPoint ptBA = xEvents[x].get_m_pointB(0);
                    // The reported point is the midpoint of the hit on A and the hit on B, which
                    // may differ by up to the tolerance; e.g. (0,0,0) and (0,0.002,0) give
                    // (0,0.001,0).
                    On3dPoint ptCA = ptAA + (ptBA - ptAA) * 0.5;
                    // Outputs 0, 1 and 2 are written together for every point, so the point, tA
                    // and tB of one hit are set in the same order.
                    iData.SetData(0, ptCA);
                    iData.SetData(1, xEvents[x].get_m_a(0));
                    iData.SetData(2, xEvents[x].get_m_b(0));

                    // For an overlap, index 0 holds the start and index 1 the end of the shared
                    // interval, so the end is written as a second point with its own parameters.
                    if (xEvents[x].IsOverlapEvent())
                    {
                        On3dPoint ptAB = xEvents[x].get_m_pointA(1);
                        On3dPoint ptBB = xEvents[x].get_m_pointB(1);
                        On3dPoint ptCB = ptAB + (ptBB - ptAB) * 0.5;
                        iData.SetData(0, ptCB);
                        iData.SetData(1, xEvents[x].get_m_a(1));
                        iData.SetData(2, xEvents[x].get_m_b(1));
                    }
                }
            }
        }

        public override Guid ComponentGuid
        {
            // Fixed identifier of this component type; each component in this project returns a
            // different one.
            get { return new Guid("{84627490-0FB2-4498-8138-AD134EE4CB36}"); }
        }

        public override Bitmap Icon_24x24
        {
            get { return CurveComponents.Properties.Resources.Custom_24x24_CurveCurveIntersection; }
        }
    }
}
