/*
 * Builds one cubic Bezier span, stored as a degree-3 NURBS curve, from a start point, a start
 * tangent, an end point and an end tangent, and outputs the curve with its length and parameter
 * domain. SolveInstance reads the four inputs in order and returns with no output if any is
 * missing or invalid. It then places four control points and a clamped knot vector on [0,1].
 */
using System;
using System.Drawing;

using Grasshopper.Kernel;

using RMA.OpenNURBS;
using RMA.Rhino;

using Grasshopper.Kernel.Types;

namespace CurveComponents
{
    public class Component_BezierSpan:EH_Component
    {
        public Component_BezierSpan():base("Bezier Span","BzSpan","Create a bezier span from endpoints and tangents.","Curve","Spline")
        {
        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_PointParam("Start point", "A", "Start of curve", false);
            pManager.Register_VectorParam("Start tangent", "At", "Tangent at start", false);
            pManager.Register_PointParam("End point", "B", "End of curve", false);
            pManager.Register_VectorParam("End tangent", "Bt", "Tangent at end", false);
        }
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Resulting bezier span");
            pManager.Register_DoubleParam("Length", "L", "Curve length");
            pManager.Register_IntervalParam("Domain", "D", "Curve domain");
        }
        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Point pt1 = null;
            EH_Vector vec1 = null;
            EH_Point pt2 = null;
            EH_Vector vec2 = null;

            if (!iData.GetData<EH_Point>(0, out pt1))
                return;
            if (!iData.GetData<EH_Vector>(1, out vec1))
                return;
            if (!iData.GetData<EH_Point>(2, out pt2))
                return;
            if (!iData.GetData<EH_Vector>(3, out vec2))
                return;

            if (!pt1.IsValid)
                return;
            if (!vec1.IsValid)
                return;
            if (!pt2.IsValid)
                return;
            if (!vec2.IsValid)
                return;

            // Dimension 3, non-rational, order 4 (degree 3) and four control points, which need
            // order + count - 2 = 6 knots.
            OnNurbsCurve c = new OnNurbsCurve(3, false, 4, 4);

            c.SetCV(0, pt1.Point);
            // The start derivative of a cubic Bezier is 3 × (CV1 - CV0), here 3 × At. For example,
            // A = (0,0,0) and At = (1,0,0) give CV1 = (1,0,0) and a start derivative of (3,0,0).
            c.SetCV(1, pt1.Point + vec1);
            // CV2 is B + Bt, so the end derivative is 3 × (B - (B + Bt)) = -3 × Bt. The curve
            // reaches B heading opposite to Bt.
            c.SetCV(2, pt2.Point + vec2);
            c.SetCV(3, pt2.Point);

            // Knots 0,0,0,1,1,1 clamp the span so that it passes through A at t = 0 and B at t =
            // 1, making the domain output [0,1].
            c.SetKnot(0, 0);
            c.SetKnot(1, 0);
            c.SetKnot(2, 0);
            c.SetKnot(3, 1);
            c.SetKnot(4, 1);
            c.SetKnot(5, 1);

            if (c != null)
            {
                iData.SetData(0, c);
                double length = 0.0;
                // When the length cannot be computed, 0.0 is written, so the length output always
                // gets a value.
                if (c.GetLength(ref length))
                    iData.SetData(1,length);
                else
                    iData.SetData(1, 0.0);

                iData.SetData(2,c.Domain());
            }
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{30CE59CE-22A1-49ee-9E21-E6D16B3684A8}"); }
        }

        public override Bitmap Icon_24x24
        {
            get { return Properties.Resources.Custom_24x24_BezierCurve; }
        }
    }//end Component_BezierSpan
}//End namespace CurveComponents
