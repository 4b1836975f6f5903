/*
 * Reflects a point through a surface and outputs the mirrored point and its distance from the
 * input. SolveInstance first finds the closest point on the surface's BRep. When the frame flag is
 * set, it re-queries the surface from that point for a uv and mirrors the input across the tangent
 * plane of the surface frame at that uv. Otherwise the point is reflected through the BRep closest
 * point itself. ExposeInUI reports false here as well.
 */
using System;
using System.Drawing;

using RMA.OpenNURBS;
using RMA.Rhino;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Specialized;
using Grasshopper.Kernel.Types;

namespace LinearXForms
{
    public class Component_MirrorSurface_OBSOLETE : EH_Component
    {
        public Component_MirrorSurface_OBSOLETE()
          : base("Mirror Surface", "Mirror", "Mirror a point in a surface.", "XForm", "Morph")
        {

        }

        public override Boolean ExposeInUI
        {
            get { return false; }
        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_PointParam("Point", "P", "Point to mirror", false);
            pManager.Register_SurfaceParam("Surface", "S", "Mirror surface", false);
            pManager.Register_BooleanParam("Frame", "F", "Mirror frame (if true, mirror behaviour extends beyond surface edge)", true, false);
        }

        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_PointParam("Point", "P", "Mirrored point");
            pManager.Register_DoubleParam("Distance", "D", "Mirror distance");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Point pPoint = null;
            EH_Surface pSurface = null;
            EH_Boolean pFrame = null;
            // If any input is missing, the solve returns with no output.
            if (!iData.GetData<EH_Point>(0, out pPoint)) return;
            if (!iData.GetData<EH_Surface>(1, out pSurface)) return;
            if (!iData.GetData<EH_Boolean>(2, out pFrame)) return;

            if (!pPoint.IsValid) return;
            if (!pSurface.IsValid) return;

            // pIndex, dU, dV and pTest are output slots filled by the BRep query; pTest receives
            // the closest point.
            OnCOMPONENT_INDEX pIndex = new OnCOMPONENT_INDEX();
            On3dPoint pTest = new On3dPoint();
            Double dU = 0.0;
            Double dV = 0.0;

            // ClosestPoint is split into separate BrepClosestPoint and SurfaceClosestPoint operations because 
            // RhinoBrep is wildly inaccurate in returning the correct uv for trimmed surfaces.

            if (!RhUtil.RhinoBrepClosestPoint(pSurface.BRep, pPoint.Point, pIndex, ref dU, ref dV, pTest))
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "BRep closest point operation failed");
                return;
            }

            // On the frame path, dU and dV are passed by ref to the surface query, which
            // overwrites the values from the BRep call before FrameAt uses them.
            if (pFrame.Value)
            {
                if (!pSurface.Surface.GetClosestPoint(pTest, ref dU, ref dV))
                {
                    AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Surface closest point operation failed");
                    return;
                }

                // The frame's zaxis serves as the mirror normal. The mirror plane therefore
                // touches the surface at the closest point and extends past the surface edges.
                OnPlane pPlane = pSurface.FrameAt(dU, dV);
                OnXform pXForm = new OnXform();
                // Mirror across the plane through origin with normal zaxis. A point at height h
                // above the plane lands at height -h, so the reported distance is 2h.
                pXForm.Mirror(pPlane.origin, pPlane.zaxis);
                On3dPoint pR = new On3dPoint(pPoint.Point);
                pR.Transform(pXForm);

                iData.SetData(0, pR);
                iData.SetData(1, pPoint.Point.DistanceTo(pR));
            }
            else
            {
                // Point reflection through the closest point: P = (1,1,3) with T = (1,1,0) gives R
                // = (1,1,-3) and a distance of 6.
                On3dPoint pR = pTest + (pTest - pPoint.Point);

                iData.SetData(0, pR);
                iData.SetData(1, pPoint.Point.DistanceTo(pR));
            }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{3431F5C6-7578-4d26-A2B6-DFC064A9C65E}"); }
        }

        public override Bitmap Icon_24x24
        {
            get { return XformComponents.Properties.Resources.Default_24x24_SurfaceMirror; }
        }
    }
}
