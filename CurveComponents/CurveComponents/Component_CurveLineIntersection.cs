/*
 * Intersects a curve with a line and reports the intersection points, their parameters on the
 * curve and how many points were written. The input line is replaced by the segment
 * Param_Line.LineThroughBox returns for the curve's bounding box. That segment is wrapped as an
 * OnLineCurve and intersected with the curve at the document's absolute tolerance. The Limit flag
 * ends the event loop after the first event, and a running count of written points goes to the
 * Events output.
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
    public class Component_CurveLineIntersection : EH_Component
    {
        /// <summary>
        /// Initializes a new instance of the Component_CurveLineIntersection class.
        /// </summary>
        public Component_CurveLineIntersection()
            : base("Curve | Line", "CLX", "Solve intersection events for a curve and a line.", "Intersect", "Mathematical")
        {
        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Curve to intersect", false);
            pManager.Register_LineParam("Line", "L", "Line to intersct with", false);
            // Limit defaults to false, so every event is reported unless it is switched on.
            pManager.Register_BooleanParam("Limit", "Lf", "Limit to first intersection only", false, false);
        }

        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_PointParam("Points", "P", "Intersection events");
            pManager.Register_DoubleParam("Params", "t", "Parameters on curve");
            pManager.Register_IntegerParam("Events", "E", "Number of intersection events");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Curve crv = null;
            EH_Line lin = null;
            EH_Boolean bln = null;
            if (!iData.GetData(0, out crv)) { return; }
            if (!iData.GetData(1, out lin)) { return; }
            if (!iData.GetData(2, out bln)) { return; }

            if (!crv.IsValid) { return; }
            if (!lin.IsValid) { return; }
            if (!bln.IsValid) { return; }

            IOnBoundingBox box = crv.Boundingbox;
            // Unlike a missing or invalid input, a failed bounding box or line cast stops the
            // solve with an error message on the component.
            if (box == null) { AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Curve bounding box could not be calculated"); return; }
            OnLine ln = Param_Line.LineThroughBox(lin, box);
            if (ln == null) { AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Ray could not be cast"); return; }

            ArrayOnX_EVENT xEvents = new ArrayOnX_EVENT();
            int xCount = crv.Curve.IntersectCurve(new OnLineCurve(ln), ref xEvents, RMA.Rhino.RhUtil.RhinoApp().ActiveDoc().AbsoluteTolerance());

            // With no events only the count is written, so Events reads 0 while Points and Params
            // receive nothing.
            if (xCount == 0)
            {
                iData.SetData(2, 0);
                return;
            }

            int retval = 0;
            for (int x = 0; x < xCount; x++)
            {
                // The check comes before event 0 is written, so Limit still keeps the first event
                // in full; if that event is an overlap, both of its ends are written and the count
                // is 2.
                if (bln.Value && x > 0)
                    break;

                On3dPoint ptAA = xEvents[x].get_m_pointA(0);
                On3dPoint ptBA = xEvents[x].get_m_pointB(0);
                On3dPoint ptCA = ptAA + (ptBA - ptAA) * 0.5;
                iData.SetData(0, ptCA);
                iData.SetData(1, xEvents[x].get_m_a(0));
                // retval counts written points, not events: three events of which one is an
                // overlap give 4.
                retval++;

                if (xEvents[x].IsOverlapEvent())
                {
                    On3dPoint ptAB = xEvents[x].get_m_pointA(1);
                    On3dPoint ptBB = xEvents[x].get_m_pointB(1);
                    On3dPoint ptCB = ptAB + (ptBB - ptAB) * 0.5;
                    iData.SetData(0, ptCB);
                    iData.SetData(1, xEvents[x].get_m_a(1));
                    retval++;
                }
            }

            iData.SetData(2, retval);
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{9396BE03-8159-43bf-B3E7-2C86C8D04FC0}"); }
        }

        public override Bitmap Icon_24x24
        {
            get { return CurveComponents.Properties.Resources.Custom_24x24_CurveLineIntersection; }
        }
    }
}
