/*
 * Builds a regular polygon with optionally filleted corners, places it on a chosen plane and
 * reports the curve and its length. SolveInstance reads and checks the plane, radius, side count
 * and fillet radius. RoundedPolygon then builds the outline as a poly curve around the World XY
 * origin. A change-of-basis transform carries that outline onto the input plane before its length
 * is measured. With a positive radius the first vertex sits on the +X axis and the vertices follow
 * counter-clockwise.
 */
using System;
using System.Linq;

using System.Drawing;

using RMA.OpenNURBS;
using RMA.Rhino;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

namespace CurveComponents
{
    public class Component_Polygon : EH_Component
    {
        /// <summary>
        /// Initializes a new instance of the Component_Polygon class.
        /// </summary>
        public Component_Polygon()
            : base("Polygon", "Polygon", "Create a polygon with optional round edges.", "Curve", "Primitive")
        {
        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_PlaneParam("Plane", "P", "Polygon base plane", new OnPlane(OnPlane.World_xy), false);
            pManager.Register_DoubleParam("Radius", "R", "Radius of polygon (distance from center to tip).", 3.0, false);
            pManager.Register_IntegerParam("Segments", "S", "Number of segments", 6, false);
            pManager.Register_DoubleParam("Fillet Radius", "Rf", "Polygon corner fillet radius", 0.0, false);
        }

        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("Polygon", "P", "Polygon");
            pManager.Register_DoubleParam("Length", "L", "Length of polygon curve");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Plane myPlane = null;
            if (!iData.GetData(0, out myPlane)) { return; }

            double span; if (!iData.GetData(1, out span)) { return; }
            int num; if (!iData.GetData(2, out num)) { return; }
            double rad; if (!iData.GetData(3, out rad)) { return; }

            if (!myPlane.IsValid) { return; }
            if (Double.IsNaN(span)) { return; }
            if (Double.IsNaN(rad)) { return; }
            if (num < 3) { this.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Polygon must have at least 3 sides"); return; }

            // A negative radius passes this check and places every vertex on the opposite side of
            // the centre.
            if (Math.Abs(span) < 1e-12)
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Polygon span cannot be zero");
                return;
            }

            OnCurve poly = RoundedPolygon(span, num, rad);

            if (poly == null)
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Rectangle construction failed");
                return;
            }

            OnXform xf = new OnXform();
            xf.ChangeBasis(myPlane, OnPlane.World_xy);
            poly.Transform(xf);

            double length = 0.0;
            poly.GetLength(ref length);

            iData.SetData(0, poly);
            iData.SetData(1, length);
        }

        OnCurve RoundedPolygon(double span, int sides, double r)
        {
            // theta is both the angle between neighbouring vertices and the turn at each corner;
            // dl is the side length. For example, radius 3 with 6 sides gives theta 60° and dl 3.
            double theta = 2.0 * Math.PI / sides;
            double dl = 2 * span * Math.Sin(0.50 * theta);
            // t is how far each fillet's tangent points lie from the corner, r·tan(theta/2); for r
            // = 1 on a hexagon that is about 0.577. It is clamped to [0, dl/2] so the two fillets
            // on one side never cross, which makes the arc smaller than r when r is too large.
            double t = Math.Tan(0.5 * theta) * r;
            t = Math.Max(t, 0.0);
            t = Math.Min(t, 0.5 * dl);

            OnPolyCurve pc = new OnPolyCurve();

            // The 0.1·theta margin absorbs rounding in the summed angle, so the loop runs exactly
            // `sides` times instead of sometimes adding an extra edge near 2π.
            for (double angle = 0; angle < 2.0 * Math.PI - 0.1 * theta; angle += theta)
            {
                On3dPoint pt0 = new On3dPoint(span * Math.Cos(angle + 0 * theta) + 0, span * Math.Sin(angle + 0 * theta) + 0, 0.0);
                On3dPoint pt1 = new On3dPoint(span * Math.Cos(angle + 1 * theta) + 0, span * Math.Sin(angle + 1 * theta) + 0, 0.0);

                if (r <= 0.0)
                {
                    // glue together the line parts
                    pc.AppendAndMatch(new OnLineCurve(pt0, pt1));
                }
                else
                {
                    // glue together the line and arc parts
                    On3dPoint pt2 = new On3dPoint(span * Math.Cos(angle + 2 * theta) + 0, span * Math.Sin(angle + 2 * theta) + 0, 0.0);
                    On3dVector v01 = pt1 - pt0;
                    On3dVector v12 = pt2 - pt1;
                    v01.Unitize(); v12.Unitize();
                    // pt01 and pt12 lie t along the edges on each side of a corner. This
                    // iteration's pt12 is the next iteration's pt01, so the pieces meet end to end
                    // and the last arc closes onto the first line. When t was clamped to half a
                    // side, pt01 equals pt11 and the line is skipped, leaving arcs only.
                    On3dPoint pt01 = pt0 + (v01 * t);
                    On3dPoint pt11 = pt1 - (v01 * t);
                    On3dPoint pt12 = pt1 + (v12 * t);

                    // output line
                    if (pt01.DistanceTo(pt11) != 0.0) pc.AppendAndMatch(new OnLineCurve(pt01, pt11));

                    // output arc
                    OnArc arc = new OnArc(); arc.Create(pt11, v01, pt12); pc.AppendAndMatch(new OnArcCurve(arc));
                }
            }

            return pc;
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{845527A6-5CEA-4ae9-A667-96AE1667A4E8}"); }
        }

        public override Bitmap Icon_24x24
        {
            get { return CurveComponents.Properties.Resources.Custom_24x24_Polygon; }
        }
    }
}
