/*
 * Builds a curve through a list of points that keeps sharp corners. Wherever the turn between
 * consecutive segments reaches the angle threshold, the point sequence is split into runs. Each
 * run is interpolated with RhinoInterpCurve at the given degree, and the pieces are chained into
 * one polycurve with AppendAndMatch. The kink vertex is shared by the run that ends there and the
 * run that starts there. The polycurve, its length (0 if that cannot be computed) and its domain
 * are output. The degree must be 1 to 11, the angle must not be NaN, and at least two points are
 * required.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Grasshopper.Kernel;

using RMA.OpenNURBS;
using RMA.Rhino;

using Grasshopper.Kernel.Types;

namespace CurveComponents
{
    public class Component_KinkyCurve:EH_Component
    {
        public Component_KinkyCurve():base("Kinky Curve","KinkCrv","Create an interpolated curve through a set of points with a kink angle threshold.","Curve","Spline") 
        {
        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_PointParam("Vertices", "V", "Interpolation points", true);
            pManager.Register_IntegerParam("Degree", "D", "Curve degree", 3, false);
            // The default is 10 degrees in radians, π × 10 / 180 ≈ 0.1745.
            pManager.Register_DoubleParam("Angle", "A", "Kink angle threshold (in radians)", Math.PI * 10 / 180, false);
        }
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Resulting nurbs curve");
            pManager.Register_DoubleParam("Length", "L", "Curve length");
            pManager.Register_IntervalParam("Domain", "D", "Curve domain");
        }
        protected override void SolveInstance(EH_IndexList iData)
        {
            // These sentinel values are overwritten by GetData. A failed read returns before they
            // are used.
            int iDegree = int.MinValue;
            if (!iData.GetData<int>(1, out iDegree))
                return;
            double dTheta = double.NaN;
            if (!iData.GetData<double>(2, out dTheta))
                return;

            if (iDegree < 1 || iDegree > 11)
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, string.Format("Invalid curve degree ({0})", iDegree));
                return;
            }

            if (double.IsNaN(dTheta))
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Kink angle threshold not a valid number");
                return;
            }

            List<EH_Point> aPoints = new List<EH_Point>();
            if (!iData.GetDataList<EH_Point>(0, aPoints))
                return;

            if (aPoints.Count < 2)
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Insufficient vertices for a curve");
                return;
            }

            // State of the scan: points == null means a new run starts at the current point, and
            // vec == null means the run has only one point so far. Otherwise vec is the unit
            // direction of the run's last segment.
            On3dPointArray points=null;
            On3dVector vec = null;

            OnPolyCurve pl = new OnPolyCurve();

            for (int i = 0; i < aPoints.Count; i++)
            {
                if (points == null)
                {
                    points = new On3dPointArray();
                    points.Append(aPoints[i].Point);
                    continue;
                }
                if (vec == null)
                {
                    points.Append(aPoints[i].Point);
                    vec = aPoints[i].Point - aPoints[i - 1].Point;
                    vec.Unitize();
                    continue;
                }

                On3dVector vec2 = aPoints[i].Point - aPoints[i - 1].Point;
                vec2.Unitize();

                // For unit vectors, the dot product is the cosine of the turn angle. Rounding can
                // push it slightly past ±1, and Math.Acos would then return NaN, so it is clamped.
                double dot = vec2 * vec;
                if (dot < -1.0)
                    dot = -1.0;
                if (dot > 1.0)
                    dot = 1.0;

                double theta = Math.Acos(dot);

                // With the default of about 0.1745 rad, a 5° turn (about 0.087) extends the run. A
                // 90° turn (about 1.571) ends the run at the previous point.
                if (theta < dTheta)
                {
                    vec = vec2;
                    points.Append(aPoints[i].Point);

                    continue;
                }

                // The run ends at aPoints[i-1], the kink vertex. If interpolation returns null,
                // that piece is dropped without a message.
                OnNurbsCurve crv = RhUtil.RhinoInterpCurve(iDegree, points, null, null, 1);
                if (crv != null)
                    pl.AppendAndMatch(crv);

                vec = null;
                points = null;
                // After i - 2, the loop's i++ lands on the old i-1. The kink vertex therefore
                // starts the new run, and the current point is added again as its second point.
                // For example, a kink found at i = 3 interpolates P0..P2 and restarts with P2, P3.
                // A kink needs at least two points in the run, so each restart begins later than
                // the previous one and the loop ends.
                i = i - 2;
                continue;
            }

            // The last run still has to be interpolated after the loop. Runs always receive a
            // second point before a kink can be found, so this normally has at least two points.
            if (points != null&&points.Count()>1)
            {
                OnNurbsCurve crv = RhUtil.RhinoInterpCurve(iDegree, points, null, null, 1);
                if (crv != null)
                    pl.AppendAndMatch(crv);
            }

            // No outputs are written when no run produced a curve (the interpolation failed).
            if (pl.Count() == 0) { AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Curve interpolation failed"); return; }
            iData.SetData(0, pl);
            double dLength=0.0;
            // On a length failure, 0.0 is written so that the length output is never left empty.
            if (pl.GetLength(ref dLength))
                iData.SetData(1, dLength);
            else
                iData.SetData(1,0.0);
            iData.SetData(2, pl.Domain());
        }
        public override Guid ComponentGuid
        {
            get { return new Guid("{6F0993E8-5F2F-4fc0-BD73-B84BC240E78E}"); }
        }

        public override Bitmap Icon_24x24
        {
            get { return Properties.Resources.Custom_24x24_KinkyCurve; }
        }
    }//End Class Component_KinkyCurve
}//End NameSpace CurveComponents
