/*
 * Reflects one input point through a curve and outputs the mirrored point together with its
 * distance from the original. SolveInstance reads the point, the curve and a tangent flag, and
 * finds the curve parameter closest to the point. It then reflects the point either through that
 * closest curve point or through the foot of the perpendicular on the infinite tangent line at
 * that parameter. ExposeInUI reports false for this component.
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
    public class Component_MirrorCurve_OBSOLETE : EH_Component
    {
        public Component_MirrorCurve_OBSOLETE()
          : base("Mirror Curve", "Mirror", "Mirror a point in a curve.", "XForm", "Morph")
        {

        }

        public override Boolean ExposeInUI
        {
            get { return false; }
        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_PointParam("Point", "P", "Points to mirror", false);
            pManager.Register_CurveParam("Curve", "C", "Mirror curve", false);
            pManager.Register_BooleanParam("Tangent", "T", "Mirror tangent (if true, mirror behaviour extends beyond curve ends)", true, false);
        }

        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_PointParam("Point", "P", "Mirrored point");
            pManager.Register_DoubleParam("Distance", "D", "Mirror distance");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Point pPoint = null;
            EH_Curve pCurve = null;
            EH_Boolean pTangent = null;
            // If any input fails to arrive, the solve stops with no output and no message.
            if (!iData.GetData<EH_Point>(0, out pPoint)) return;
            if (!iData.GetData<EH_Curve>(1, out pCurve)) return;
            if (!iData.GetData<EH_Boolean>(2, out pTangent)) return;

            if (!pCurve.IsValid) return;
            if (!pPoint.IsValid) return;

            Double dT = 0.0;

            // dT is filled with the parameter of the closest curve point. A failed query is
            // reported as an error and nothing is output.
            if (!pCurve.Curve.GetClosestPoint(pPoint.Point, ref dT))
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Curve closest point operation failed");
                return;
            }

            On3dPoint pTest = pCurve.Curve.PointAt(dT);

            // With the flag set, the reflection centre is the closest point on the infinite
            // tangent line through pTest. A point lying beyond an open curve end is then mirrored
            // across the extended tangent rather than through the end point itself.
            if (pTangent.Value)
            {
                On3dVector pTangentAt = pCurve.Curve.TangentAt(dT);
                OnLine pInf = new OnLine(pTest, pTest + pTangentAt);

                pTest = pInf.ClosestPointTo(pPoint.Point);

                // Point reflection R = T + (T - P). With P = (0,2,0) and T = (0,0,0), R = (0,-2,0)
                // and the reported distance is 4, twice the point-to-curve distance.
                On3dPoint pR = pTest + (pTest - pPoint.Point);

                iData.SetData(0, pR);
                iData.SetData(1, pPoint.Point.DistanceTo(pR));
            }
            else
            {
                // Without the flag, the point is reflected through the closest curve point itself.
                // Past an open end this is a point reflection about that end point.
                On3dPoint pR = pTest + (pTest - pPoint.Point);

                iData.SetData(0, pR);
                iData.SetData(1, pPoint.Point.DistanceTo(pR));
            }
        }

        /// <summary>
        /// Builds the Guid from the same constant string on each call, so every call returns the
        /// same value.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{F8452DC8-AEA6-4654-A72F-C0FD62626D36}"); }
        }

        public override Bitmap Icon_24x24
        {
            get { return XformComponents.Properties.Resources.Default_24x24_CurveMirror; }
        }
    }
}
