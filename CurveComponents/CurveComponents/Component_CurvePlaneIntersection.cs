/*
 * Intersects a curve with a plane and reports each intersection point, its parameter on the curve
 * and its u,v position on the plane. Param_Plane.PlaneThroughBox turns the plane into a finite
 * OnPlaneSurface, using the curve's bounding box. The curve is then intersected with that surface
 * at the document's absolute tolerance. Overlap events, where part of the curve lies in the plane,
 * contribute their start and end as two entries.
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
    public class Component_CurvePlaneIntersection : EH_Component
    {
        /// <summary>
        /// Initializes a new instance of the Component_CurvePlaneIntersection class.
        /// </summary>
        public Component_CurvePlaneIntersection()
            : base("Curve | Plane", "PCX", "Solve intersection events for a curve and a plane.", "Intersect", "Mathematical")
        {
        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Base curve", false);
            pManager.Register_PlaneParam("Plane", "P", "Intersection plane", false);
        }

        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_PointParam("Points", "P", "Intersection events");
            pManager.Register_DoubleParam("Params C", "t", "Parameters {t} on curve");
            pManager.Register_PointParam("Params P", "uv", "Parameters {uv} on plane");

            // The uv output packs plane parameters into points (u, v, 0). These are not world
            // locations, so drawing them in the viewport would place dots at meaningless spots,
            // and preview is turned off.
            OutputParams[2].PreviewGeometry = false;
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Curve crv = null;
            EH_Plane pln = null;
            if (!iData.GetData(0, out crv)) { return; }
            if (!iData.GetData(1, out pln)) { return; }

            if (!crv.IsValid) { return; }
            if (!pln.IsValid) { return; }

            OnPlaneSurface pl = Param_Plane.PlaneThroughBox(pln, crv.Boundingbox);
            // A null surface result ends the solve with an error message.
            if (pl == null) { AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Section plane could not be constructed"); return; }

            ArrayOnX_EVENT xEvents = new ArrayOnX_EVENT();
            int xCount = crv.Curve.IntersectSurface(pl, ref xEvents, RMA.Rhino.RhUtil.RhinoApp().ActiveDoc().AbsoluteTolerance());

            if (xCount > 0)
            {
                for (int x = 0; x < xCount; x++)
                {
                    On3dPoint ptAA = xEvents[x].get_m_pointA(0);
                    On3dPoint ptBA = xEvents[x].get_m_pointB(0);
                    On3dPoint ptCA = ptAA + (ptBA - ptAA) * 0.5;
                    double uA = 0.0, vA = 0.0;
                    // u and v come from projecting the midpoint onto the input plane, not from the
                    // intersection event, so they are measured in that plane's own frame.
                    pln.ClosestPointTo(ptCA, ref uA, ref vA);
                    iData.SetData(0, ptCA);
                    iData.SetData(1, xEvents[x].get_m_a(0));
                    // u and v go into x and y with z set to 0; e.g. a hit 2 units along the
                    // plane's x axis and 1 along its y axis gives (2,1,0).
                    iData.SetData(2, new On3dPoint(uA, vA, 0.0));

                    if (xEvents[x].IsOverlapEvent())
                    {
                        On3dPoint ptAB = xEvents[x].get_m_pointA(1);
                        On3dPoint ptBB = xEvents[x].get_m_pointB(1);
                        On3dPoint ptCB = ptAB + (ptBB - ptAB) * 0.5;
                        // uA and vA are reused for the overlap's end; ClosestPointTo overwrites
                        // both before they are read.
                        pln.ClosestPointTo(ptCB, ref uA, ref vA);
                        iData.SetData(0, ptCB);
                        iData.SetData(1, xEvents[x].get_m_a(1));
                        iData.SetData(2, new On3dPoint(uA, vA, 0.0));
                    }
                }
            }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{B7C12ED1-B09A-4e15-996F-3FA9F3F16B1C}"); }
        }

        public override Bitmap Icon_24x24
        {
            get { return CurveComponents.Properties.Resources.Custom_24x24_CurvePlaneIntersection; }
        }
    }
}
