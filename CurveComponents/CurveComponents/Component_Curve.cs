/*
 * Builds a NURBS curve from control points, a degree and a periodic flag, and outputs the curve
 * with its length and parameter domain. SolveInstance reads the degree and the flag first and
 * checks the degree. It then reads the vertices and requires at least two. It builds either a
 * periodic or a clamped uniform curve and fills the three outputs only when that construction
 * succeeds.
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
    public class Component_Curve : EH_Component
    {
        public Component_Curve()
            : base("Curve", "Crv", "Create a nurbs curve from control points.", "Curve", "Spline")
        {

        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_PointParam("Vertices", "V", "Curve control points", true);
            // Defaults to 3, giving a cubic curve of order 4 when nothing is connected.
            pManager.Register_IntegerParam("Degree", "D", "Curve degree", 3, false);
            pManager.Register_BooleanParam("Periodic", "P", "Periodic curve", false, false);
        }
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Resulting nurbs curve");
            pManager.Register_DoubleParam("Length", "L", "Curve length");
            pManager.Register_IntervalParam("Domain", "D", "Curve domain");
        }
        protected override void SolveInstance(EH_IndexList iData)
        {
            int d = int.MinValue;
            bool per = false;

            // A failed read stops this solve silently, so the int.MinValue start value never
            // reaches the range check.
            if (!iData.GetData(1, out d)) return;
            if (!iData.GetData(2, out per)) return;

            // Accepted degrees are 1 to 11 inclusive. A degree of 0 or 12 gives an error message
            // and no outputs.
            if (d < 1 || d > 11)
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, string.Format("Invalid curve degree ({0})", d));
                return;
            }

            List<On3dPoint> vtx = new List<On3dPoint>();
            if (!iData.GetDataList(0, vtx)) return;
            if (vtx.Count < 2)
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Insufficient vertices for a curve");
                return;
            }

            OnNurbsCurve crv = new OnNurbsCurve();
            if (per)
            {
                // The 3 is the point dimension and d + 1 the order, so degree 3 becomes order 4. A
                // false return nulls crv, which leaves all outputs unset.
                if (!crv.CreatePeriodicUniformNurbs(3, d + 1, vtx.ToArray()))
                    crv = null;
            }
            else
            {
                if (!crv.CreateClampedUniformNurbs(3, d + 1, vtx.ToArray()))
                    crv = null;
            }

            // A failed construction sets no output and adds no runtime message.
            if (crv != null)
            {
                iData.SetData(0, crv);
                double l = 0.0;
                // If the length cannot be computed, the Length output still gets a value, 0.0,
                // rather than being left empty.
                if (crv.GetLength(ref l))
                    iData.SetData(1, l);
                else
                    iData.SetData(1, 0.0);
                iData.SetData(2, crv.Domain());
            }
        }

        /// <summary>
        /// Grasshopper identifies this component type by this GUID, so a new value would make it a
        /// different component.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{DDE71AEF-D6ED-40a6-AF98-6B0673983C82}"); }
        }

        public override System.Drawing.Bitmap Icon_24x24
        {
            get { return Properties.Resources.Custom_24x24_NurbsCurve; }
        }
    }
}
