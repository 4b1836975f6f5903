/*
 * Extracts the two isocurves that pass through one {uv} point on a surface. The y coordinate of
 * the input point fixes v for the curve running in the u direction. The x coordinate fixes u for
 * the curve running in the v direction. Each output is set only when its extraction returns a
 * curve.
 */
using System;

using Grasshopper;
using Grasshopper.GUI.Canvas;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

using System.Drawing;

using RMA.OpenNURBS;
using RMA.Rhino;

namespace CurveComponents
{
    public class Component_IsoCurve : EH_Component
    {
        public Component_IsoCurve()
            : base("Iso Curve", "Iso", "Create {uv} isocurves on a surface.", "Curve", "Spline")
        {

        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_SurfaceParam("Surface", "S", "Base surface", false);
            pManager.Register_PointParam("UV point", "uv", "{uv} coordinate on surface for isocurve extraction.", false);
        }
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("U Isocurve", "U", "Isocurves in {u} direction");
            pManager.Register_CurveParam("V Isocurve", "V", "Isocurves in {v} direction");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Surface srf = null;
            EH_Point uv = null;

            if (!iData.GetData(0, out srf)) return;
            if (!iData.GetData(1, out uv)) return;
            // Validity is checked only after both reads succeed. An invalid surface or point ends
            // the solve silently.
            if (!srf.IsValid) return;
            if (!uv.IsValid) return;

            // Direction 0 yields the curve along u at constant v. For uv = (0.2, 0.6), U is the
            // curve at v = 0.6 and V is the curve at u = 0.2.
            OnCurve u = srf.Face.IsoCurve(0, uv.Point.y);
            OnCurve v = srf.Face.IsoCurve(1, uv.Point.x);

            // The two outputs are independent, so one can be filled while the other stays empty.
            if (u != null)
                iData.SetData(0, new EH_Curve(u));
            if (v != null)
                iData.SetData(1, new EH_Curve(v));
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{21CA41EE-BC18-4ac8-BA20-713E7EDF541E}"); }
        }

        public override System.Drawing.Bitmap Icon_24x24
        {
            get { return Properties.Resources.Custom_24x24_IsoCurves; }
        }
    }
}
