/*
 * Builds a Grasshopper component that fits a NURBS curve through input points with a chosen degree
 * and an optional closing point. SolveInstance reads the degree and periodic flag first and
 * rejects degrees outside 1 to 11. It then reads the point list and needs at least two points.
 * When periodic is set and the ends lie farther apart than a tiny threshold, a copy of the first
 * point is appended before the points go to RhinoInterpCurve. A successful curve fills the three
 * outputs with curve, length and domain, while a failure only adds an error message.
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
    public class Component_InterpCurve : EH_Component
    {
        public Component_InterpCurve()
            : base("Interpolate", "IntCrv", "Create an interpolated curve through a set of points.", "Curve", "Spline")
        {

        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_PointParam("Vertices", "V", "Interpolation points", true);
            // Degree defaults to 3, and SolveInstance accepts only values from 1 through 11.
            pManager.Register_IntegerParam("Degree", "D", "Curve degree", 3, false);
            pManager.Register_BooleanParam("Periodic", "P", "Periodic curve", false, false);
        }
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            // The output order fixes the indices 0, 1 and 2 used by SetData in SolveInstance, so
            // reordering these registrations breaks the outputs.
            pManager.Register_CurveParam("Curve", "C", "Resulting nurbs curve");
            pManager.Register_DoubleParam("Length", "L", "Curve length");
            pManager.Register_IntervalParam("Domain", "D", "Curve domain");
        }
        protected override void SolveInstance(EH_IndexList iData)
        {
            int d = int.MinValue;
            bool per = false;

            // If either the degree or the periodic flag cannot be read, the solve stops before any
            // output is set.
            if (!iData.GetData(1, out d)) return;
            if (!iData.GetData(2, out per)) return;

            // The degree is checked the same way as in the control-point curve component.
            if (d < 1 || d > 11)
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, string.Format("Invalid curve degree ({0})", d));
                return;
            }

            List<On3dPoint> vtx = new List<On3dPoint>();
            if (!iData.GetDataList(0, vtx)) return;
            // A list of one point is rejected here.
            if (vtx.Count < 2)
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Insufficient vertices for a curve");
                return;
            }

            //Make closed curve if requested.
            if (per && vtx[0].DistanceTo(vtx[vtx.Count - 1]) > 4.94e-322)
                vtx.Add(new On3dPoint(vtx[0]));

            // RhinoInterpCurve takes an On3dPointArray, so the list, including any appended
            // closing point, is copied over in order.
            On3dPointArray pts = new On3dPointArray();
            foreach (On3dPoint vtx0 in vtx)
                pts.Append(vtx0);

            // The last argument 1 selects the knot style passed to the interpolation; the null
            // arguments leave the end tangents unset.
            OnNurbsCurve crv = RhUtil.RhinoInterpCurve(d, pts, null, null, 1);
            // If interpolation fails, no output is set and an error is shown.
            if (crv != null)
            {
                iData.SetData(0, crv);
                double l = 0.0;
                // If length evaluation fails, Length is set to 0.0 rather than left empty.
                if (crv.GetLength(ref l))
                    iData.SetData(1, l);
                else
                    iData.SetData(1, 0.0);
                iData.SetData(2, crv.Domain());
            }
            else
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Curve interpolation failed");
        }

        public override Guid ComponentGuid
        {
            // This GUID identifies the component in saved files, so it must not change.
            get { return new Guid("{F5EA9D41-F062-487e-8DBF-7666CA53FBCD}"); }
        }

        public override System.Drawing.Bitmap Icon_24x24
        {
            get { return Properties.Resources.Custom_24x24_InterpCrv; }
        }
    }
}
