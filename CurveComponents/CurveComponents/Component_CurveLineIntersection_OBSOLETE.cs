/*
 * Intersects a curve with a line and reports the intersection points and their parameters on the
 * curve. It uses the same bounding-box line cast and midpoint rule as
 * Component_CurveLineIntersection, but has no Limit input and no Events count. Overlap events add
 * a second point and parameter for the far end of the overlap. ExposeInUI returns false, so the
 * component is not offered in the UI, while its own identifier keeps it recognisable.
 */
using System;

using System.Drawing;

using RMA.OpenNURBS;
using RMA.Rhino;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;

namespace CurveComponents
{
    public class Component_CurveLineIntersection_OBSOLETE : EH_Component
    {
        /// <summary>
        /// Initializes a new instance of the Component_CurveLineIntersection_OBSOLETE class.
        /// </summary>
        public Component_CurveLineIntersection_OBSOLETE()
            : base("Curve | Line [OBSOLETE]", "CLX", "Solve intersection events for a curve and a line.", "Intersect", "Mathematical")
        {
        }

        public override bool ExposeInUI
        {
            get { return false; }
        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Curve to intersect", false);
            pManager.Register_LineParam("Line", "L", "Line to intersct with", false);
        }

        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_PointParam("Points", "P", "Intersection events");
            pManager.Register_DoubleParam("Params", "t", "Parameters on curve");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Curve crv = null;
            EH_Line lin = null;
            if (!iData.GetData(0, out crv)) { return; }
            if (!iData.GetData(1, out lin)) { return; }

            if (!crv.IsValid) { return; }
            if (!lin.IsValid) { return; }

            IOnBoundingBox box = crv.Boundingbox;
            if (box == null) { AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Curve bounding box could not be calculated"); return; }
            // The user's line is replaced by what LineThroughBox returns for the curve's bounding
            // box; a null result ends the solve with an error message.
            OnLine ln = Param_Line.LineThroughBox(lin, box);
            if (ln == null) { AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Ray could not be cast"); return; }

            ArrayOnX_EVENT xEvents = new ArrayOnX_EVENT();
            // The curve is intersected with the segment as an OnLineCurve, at the active
            // document's absolute tolerance.
            int xCount = crv.Curve.IntersectCurve(new OnLineCurve(ln), ref xEvents, RMA.Rhino.RhUtil.RhinoApp().ActiveDoc().AbsoluteTolerance());

            if(xCount > 0)
            {
                for (int x = 0; x < xCount; x++)
                {
                    On3dPoint ptAA = xEvents[x].get_m_pointA(0);
                    On3dPoint ptBA = xEvents[x].get_m_pointB(0);
                    // Midpoint of the hit on the curve and the hit on the segment; e.g. (1,0,0)
                    // and (1,0,0.004) give (1,0,0.002).
                    On3dPoint ptCA = ptAA + (ptBA - ptAA) * 0.5;
                    iData.SetData(0, ptCA);
                    // Only the curve parameter m_a is written; the parameter on the line segment
                    // is not reported.
                    iData.SetData(1, xEvents[x].get_m_a(0));

                    // An overlap's end is written as a separate point and parameter, so the
                    // outputs can hold more entries than there are events.
                    if (xEvents[x].IsOverlapEvent())
                    {
                        On3dPoint ptAB = xEvents[x].get_m_pointA(1);
                        On3dPoint ptBB = xEvents[x].get_m_pointB(1);
                        On3dPoint ptCB = ptAB + (ptBB - ptAB) * 0.5;
                        iData.SetData(0, ptCB);
                        iData.SetData(1, xEvents[x].get_m_a(1));
                    }
                }
            }
        }

        public override Guid ComponentGuid
        {
            // This identifier differs from Component_CurveLineIntersection's, so the two stay
            // distinct although they share a nickname and icon.
            get { return new Guid("{DDAEA1A9-D6BD-4a18-AC11-8A4993954A03}"); }
        }

        public override Bitmap Icon_24x24
        {
            get { return CurveComponents.Properties.Resources.Custom_24x24_CurveLineIntersection; }
        }
    }
}
