/*
 * Builds a tangent-continuous chain of arcs and lines through a list of points. SolveInstance
 * keeps the valid points and makes the first segment through the first three with Curve3Pt. For
 * each later point it calls CurveSED from the previous point, along the previous segment's end
 * tangent, and joins every piece onto one polycurve. CurveSED falls back to a line when that
 * tangent runs along the chord, and otherwise lets ARC_SED find the arc's midpoint.
 */
using System;
using System.Collections.Generic;

using RMA.OpenNURBS;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using CurveComponents.Properties;

namespace CurveComponents
{
    public class Component_PolyArc : EH_Component
    {
        /// <summary>
        /// Initializes a new instance of the Component_PolyArc class.
        /// </summary>
        public Component_PolyArc()
            : base("Poly Arc", "PArc",
              "Create a polycurve consisting of arc and line segments.",
              "Curve", "Spline")
        {
        }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_PointParam("Vertices", "V", "Polyarc vertex coordinates", true);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("PolyArc", "Crv", "Resulting polyarc curve");
        }

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        protected override void SolveInstance(EH_IndexList DA)
        {
            List<EH_Point> Points = new List<EH_Point>();
            if (!DA.GetDataList(0, Points)) { return; }

            if (Points.Count < 2)
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Not enough points for a polyarc");
                return;
            }

            // Two points need no arc, so a straight line is output; an invalid point here ends the
            // solve without a message.
            if (Points.Count == 2)
            {
                if (!Points[0].IsValid) { return; } 
                if (!Points[1].IsValid) { return; }
                DA.SetData(0, new OnLine(Points[0].Point, Points[1].Point));
                return;
            }

            List<On3dPoint> pts = new List<On3dPoint>(Points.Count);
            for (int i = 0; i < Points.Count; i++)
            {
                if (Points[i].IsValid)
                    pts.Add((On3dPoint)Points[i]);
            }

            // Counted after dropping invalid points, so three inputs with one invalid one stop
            // here.
            if (pts.Count <= 2)
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Insufficient points for a polyarc");
                return;
            }

            OnPolyCurve L = new OnPolyCurve();

            // The first three points share one segment and each further point adds one, so 5
            // points give 3 segments. Any null segment aborts the whole curve.
            OnCurve p = Curve3Pt(pts[0], pts[1], pts[2]);
            if (p == null) { return; }
            L.AppendAndMatch(p);
            for (int i = 3; i < pts.Count; i++)
            {
                // Starting each piece along the previous piece's end tangent keeps the chain
                // smooth at every joint.
                p = CurveSED(pts[i - 1], pts[i], p.TangentAt(p.Domain().Max()));
                if (p == null) { return; }
                L.AppendAndMatch(p);
            }

            DA.SetData(0, L);
        }

        public static OnCurve Curve3Pt(On3dPoint A, On3dPoint B, On3dPoint C)
        {
            On3dVector v1 = B - A;
            On3dVector v2 = C - A;

            // Fails only when A and C coincide.
            if (v2.Length() == 0)
            {
                return null;
            }
            v1.Unitize();
            v2.Unitize();
            // Exact equality: only when B lies exactly on the ray from A toward C is the line A–C
            // returned; nearly collinear points still go to the three-point arc.
            if (v1 == v2)
            {
                OnLine l = new OnLine(A, C);
                return new OnLineCurve(l);
            }
            OnArc arc = new OnArc(A, B, C);
            return new OnArcCurve(arc);
        }

        public static OnCurve CurveSED(On3dPoint S, On3dPoint E, On3dVector D)
        {
            On3dVector v1 = E - S;
            if (v1.Length() == 0)
            {
                return null;
            }
            v1.Unitize();
            D.Unitize();
            // The tolerance is one degree, and IsParallelTo reports both same and opposite
            // direction, so a tangent within one degree of the chord line gives a straight
            // segment.
            if (v1.IsParallelTo(D, OnUtil.On_DEGREES_TO_RADIANS) != 0)
            {
                OnLine l = new OnLine(S, E);
                return new OnLineCurve(l);
            }
            OnArc arc = ARC_SED(S, E, D);
            return new OnArcCurve(arc);
        }

        public static OnArc ARC_SED(On3dPoint S, On3dPoint E, On3dVector D)
        {
            On3dVector a = new On3dVector(D);
            On3dVector v1 = E - S;
            if (v1.Length() == 0)
            {
                return null;
            }
            v1.Unitize();
            a.Unitize();
            On3dVector v3 = v1 + a;
            v3.Unitize();
            // Scaling the bisector of chord and tangent to half the chord divided by the cosine of
            // their half angle puts S + v3 on the arc's midpoint. Example: S at the origin,
            // D=(1,0,0), E=(1,1,0) give v3 of about (0.707,0.293,0), which lies on the unit circle
            // centred at (0,1,0) that is tangent to D at S and passes through E.
            v3 *= 0.5 * S.DistanceTo(E) / (v3 * a);
            return new OnArc(S, S + v3, E);
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{A5E4F966-417E-465d-AFA9-F6607AFEA056}"); }
        }

        /// <summary>
        /// Gets the 24x24 components icon.
        /// </summary>
        public override System.Drawing.Bitmap Icon_24x24
        {
            get { return Resources.Custom_24x24_Polyarc; }
        }
    }
}
