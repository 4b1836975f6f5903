/*
 * Interpolates a curve on a surface through points whose x and y coordinates are read as surface
 * {uv} parameters. SolveInstance reads and checks the surface and the closed flag, then needs at
 * least two input points. It converts them to 2D parameters and passes them to Rhino's
 * curve-on-surface interpolation with the active document's absolute tolerance. On success it
 * outputs the curve, its length and its domain. On failure it adds an error message.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Grasshopper;
using Grasshopper.GUI.Canvas;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

using System.Drawing;

using RMA.OpenNURBS;
using RMA.Rhino;

namespace CurveComponents
{
    public class Component_InterpCurveOnSurface : EH_Component
    {
        public Component_InterpCurveOnSurface()
            : base("Curve On Surface", "CrvSrf", "Create an interpolated curve through a set of points on a surface.", "Curve", "Spline")
        {

        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_SurfaceParam("Surface", "S", "Base surface", false);
            pManager.Register_PointParam("UV coordinates", "uv", "{v} coordinates of interpolation points", true);
            pManager.Register_BooleanParam("Closed", "C", "Closed curve", false, false);
            // Turns off preview for the surface input so only the resulting curve is drawn.
            InputParams[0].PreviewGeometry = false;
        }
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Resulting nurbs curve");
            pManager.Register_DoubleParam("Length", "L", "Curve length");
            pManager.Register_IntervalParam("Domain", "D", "Curve domain");
        }
        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Surface srf = null;
            bool cls = false;

            if (!iData.GetData(0, out srf)) return;
            // An invalid surface ends the solve without a message.
            if (!srf.IsValid) return;
            if (!iData.GetData(2, out cls)) return;

            List<EH_Point> crd = new List<EH_Point>();
            if (!iData.GetDataList(1, crd)) return;
            // The count is taken before null points are dropped below, so it is the number of
            // supplied items, not of usable parameters.
            if (crd.Count < 2)
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Insufficient points for a curve");
                return;
            }

            ArrayOn2dPoint uv = new ArrayOn2dPoint();
            foreach (EH_Point pt in crd)
            {
                // Only x and y are used, as u and v, and z is ignored. A point (0.25, 0.7, 5)
                // becomes the parameter pair (0.25, 0.7). Points whose Point is null are skipped.
                On3dPoint p = pt.Point;
                if (p != null)
                    uv.Append(p.x, p.y);
            }
            // The interpolation call takes the closed flag as an integer: 1 for closed, 0 for
            // open.
            int f = 0;
            if (cls)
                f = 1;
            OnCurve c = RhUtil.RhinoInterpolatePointsOnSurface(srf.Surface, uv, f, RhUtil.RhinoApp().ActiveDoc().AbsoluteTolerance(), 1);
            if (c != null)
            {
                // The raw OnCurve is wrapped in an EH_Curve for the curve output.
                iData.SetData(0, new EH_Curve(c));
                double l = 0.0;
                // A length that cannot be computed is reported as 0.0.
                if (c.GetLength(ref l))
                    iData.SetData(1, l);
                else
                    iData.SetData(1, 0.0);
                iData.SetData(2, c.Domain());
            }
            else
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Curve on surface interpolation failed");
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{FFE2DBED-9B5D-4f91-8FE3-10C8961AC2F8}"); }
        }
        public override System.Drawing.Bitmap Icon_24x24
        {
            get { return Properties.Resources.Custom_24x24_CrvOnSrf; }
        }
    }
}
