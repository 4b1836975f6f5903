/*
 * Builds a rectangle centred on the World XY origin, optionally with rounded corners, moves it
 * onto a chosen plane and reports the curve and its length. SolveInstance validates the plane and
 * sizes, caps the corner radius and picks one of three shapes. These are a sharp polyline from
 * Rectangle, a circle, or a poly curve of edges and corner arcs from RoundedRectangle. A
 * change-of-basis transform then carries the shape onto the input plane.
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
    public class Component_Rectangle : EH_Component
    {
        /// <summary>
        /// Initializes a new instance of the Component_Rectangle class.
        /// </summary>
        public Component_Rectangle()
            : base("Rectangle", "Rectangle", "Create a rectangle on a plane", "Curve", "Primitive")
        {
        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_PlaneParam("Plane", "P", "Rectangle base plane", new OnPlane(OnPlane.World_xy), false);
            pManager.Register_DoubleParam("X Size", "X", "Dimensions of rectangle in plane X direction.", 3.0, false);
            pManager.Register_DoubleParam("Y Size", "Y", "Dimensions of rectangle in plane y direction.", 0.5, false);
            pManager.Register_DoubleParam("Radius", "R", "Rectangle corner fillet radius", 0.0, false);
        }

        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("Rec", "R", "Rectangle");
            pManager.Register_DoubleParam("Length", "L", "Length of rectangle curve");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Plane myPlane = null;
            if (!iData.GetData(0, out myPlane)) { return; }

            double x; if (!iData.GetData(1, out x)) { return; }
            double y; if (!iData.GetData(2, out y)) { return; }
            double r; if (!iData.GetData(3, out r)) { return; }

            if (!myPlane.IsValid) { return; }
            if (Double.IsNaN(x)) { return; }
            if (Double.IsNaN(y)) { return; }
            if (Double.IsNaN(r)) { return; }

            // Either size near zero stops the solve with a warning; negative sizes are allowed and
            // mirror the shape.
            if (Math.Abs(x) < 1e-12 || Math.Abs(y) < 1e-12)
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Rectangle diagonal cannot be zero length");
                return;
            }

            double lesser = Math.Min(Math.Abs(x), Math.Abs(y));
            // The radius is capped at half the shorter side so opposite corner arcs can at most
            // meet; e.g. X 3, Y 0.5, R 1 becomes R 0.25.
            r = Math.Min(r, 0.5 * lesser);

            OnCurve rec = null;
            // A radius of zero or below gives sharp corners. A square whose capped radius equals
            // half its side has no straight edges left and becomes a circle of that radius. Every
            // other case goes to RoundedRectangle.
            if (r <= 0.0)
            {
                // construct a basic rectangle
                rec = Rectangle(x, y);
            }
            else if (x == y && r == 0.5 * x)
            {
                // construct a circle
                rec = new OnArcCurve(new OnCircle(OnPlane.World_xy, r));
            }
            else
            {
                // construct an advanced rectangle
                rec = RoundedRectangle(x, y, r);
            }

            if (rec == null) 
            { 
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Rectangle construction failed"); 
                return; 
            }

            OnXform xf = new OnXform();
            xf.ChangeBasis(myPlane, OnPlane.World_xy);
            rec.Transform(xf);

            double length = 0.0;
            rec.GetLength(ref length);

            iData.SetData(0, rec);
            iData.SetData(1, length);
        }


        OnCurve Rectangle(double x, double y)
        {
            // The first corner is repeated as the fifth point to close the outline, giving corners
            // (-x/2,-y/2), (x/2,-y/2), (x/2,y/2), (-x/2,y/2).
            OnPolyline pl = new OnPolyline();
            pl.Append(-0.5 * x, -0.5 * y, 0.0);
            pl.Append(0.5 * x, -0.5 * y, 0.0);
            pl.Append(0.5 * x, 0.5 * y, 0.0);
            pl.Append(-0.5 * x, 0.5 * y, 0.0);
            pl.Append(-0.5 * x, -0.5 * y, 0.0);

            return new OnPolylineCurve(pl);
        }

        OnCurve RoundedRectangle(double x, double y, double r)
        {
            // sx and sy carry the signs of the sizes, so the inset by r always moves toward the
            // centre, even for mirrored negative sizes.
            double sx = Math.Sign(x), sy = Math.Sign(y);
            x = .5 * x; y = .5 * y;
            // lx and ux are where the bottom and top edges start and stop, and ly and uy the same
            // for the sides. For example, X 3, Y 0.5, R 0.25 gives lx −1.25, ux 1.25 and ly = uy =
            // 0.
            double lx = -x + sx * r, ly = -y + sy * r, ux = x - sx * r, uy = y - sy * r;
            // pt0 to pt7 are the eight tangent points, two per side, in order around the outline
            // starting on the bottom edge.
            On3dPoint pt0 = new On3dPoint(lx, -y, 0.0);
            On3dPoint pt1 = new On3dPoint(ux, -y, 0.0);
            On3dPoint pt2 = new On3dPoint(x, ly, 0.0);
            On3dPoint pt3 = new On3dPoint(x, uy, 0.0);
            On3dPoint pt4 = new On3dPoint(ux, y, 0.0);
            On3dPoint pt5 = new On3dPoint(lx, y, 0.0);
            On3dPoint pt6 = new On3dPoint(-x, uy, 0.0);
            On3dPoint pt7 = new On3dPoint(-x, ly, 0.0);

            OnPolyCurve pc = new OnPolyCurve();
            // An edge is skipped when its two ends coincide, which happens when the radius equals
            // half that side. In the example above the left and right edges drop out and the short
            // ends become half circles.
            if (lx != ux) pc.AppendAndMatch(new OnLineCurve(pt0, pt1));
            // Each corner arc starts tangent to the direction of the preceding edge. The edges go
            // counter-clockwise unless mirrored: bottom, right, top, left.
            OnArc arc10 = new OnArc(); arc10.Create(pt1, new On3dVector(sx, 0.0, 0.0), pt2); pc.AppendAndMatch(new OnArcCurve(arc10));
            if (ly != uy) pc.AppendAndMatch(new OnLineCurve(pt2, pt3));
            OnArc arc21 = new OnArc(); arc21.Create(pt3, new On3dVector(0.0, sy, 0.0), pt4); pc.AppendAndMatch(new OnArcCurve(arc21));
            if (lx != ux) pc.AppendAndMatch(new OnLineCurve(pt4, pt5));
            OnArc arc32 = new OnArc(); arc32.Create(pt5, new On3dVector(-sx, 0.0, 0.0), pt6); pc.AppendAndMatch(new OnArcCurve(arc32));
            if (ly != uy) pc.AppendAndMatch(new OnLineCurve(pt6, pt7));
            OnArc arc43 = new OnArc(); arc43.Create(pt7, new On3dVector(0.0, -sy, 0.0), pt0); pc.AppendAndMatch(new OnArcCurve(arc43));

            return pc;
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{0CA0A214-396C-44ea-B22F-D3A1757C32D6}"); }
        }

        public override Bitmap Icon_24x24
        {
            get { return CurveComponents.Properties.Resources.Custom_24x24_Rectangle; }
        }
    }
}
