/*
 * Extracts the part of a curve over a given parameter interval as a new NURBS curve. SolveInstance
 * copies the input interval and makes it increasing. It then clamps each end to the base curve's
 * domain and asks the curve for its NURBS form over that sub-domain. Missing or invalid inputs
 * produce no output. A failed conversion produces an error message.
 */
using System;
using System.Drawing;
using Grasshopper.Kernel;

using RMA.OpenNURBS;
using RMA.Rhino;

using Grasshopper.Kernel.Types;

namespace CurveComponents
{
    public class Component_SubCurve:EH_Component
    {
        public Component_SubCurve()
            : base("Sub Curve","SubCrv","Create a curve from the sub-domain of a base curve.","Curve","Spline")
        {
        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_CurveParam("Base curve", "C", "Base curve", false);
            pManager.Register_IntervalParam("Domain", "D", "Sub-domain to extract", false);
        }
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve","C", "Resulting sub curve");
        }
        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Curve curve=null;
            EH_Interval domain=null;

            if (!iData.GetData<EH_Curve>(0, out curve))
                return;
            if (!iData.GetData<EH_Interval>(1, out domain))
                return;

            if (!curve.IsValid)
                return;
            if (!domain.IsValid)
                return;

            // The interval is copied so that the input interval itself is not changed by
            // MakeIncreasing or clamping.
            EH_Interval dOut = domain.DuplicateInterval();
            // A reversed interval such as [5,2] becomes [2,5], so the input's orientation has no
            // effect on the result.
            dOut.MakeIncreasing();

            // The ends are clamped to the curve domain: with a domain of [0,10], an input of
            // [-3,4] becomes [0,4] and [6,14] becomes [6,10]. Index 0 is the lower end and index 1
            // the upper end, because the interval is already increasing.
            if (dOut.Min() < curve.Curve.Domain().Min())
                dOut.set_m_t(0,curve.Curve.Domain().Min());
            if (dOut.Max() > curve.Curve.Domain().Max())
                dOut.set_m_t(1,curve.Curve.Domain().Max());

            OnNurbsCurve nurbsCrv = new OnNurbsCurve();
            // GetNurbForm returns 0 on failure. The 0.00001 tolerance applies to the NURBS
            // approximation over dOut.
            if (curve.Curve.GetNurbForm(ref nurbsCrv, 0.00001, dOut) == 0)
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Failed to extract subcurve");
                return;
            }
            iData.SetData(0, new EH_Curve(nurbsCrv));
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{429CBBA9-55EE-4e84-98EA-876C44DB879A}"); }
        }

        public override Bitmap Icon_24x24
        {
            get { return Properties.Resources.Custom_24x24_SubCurve; }
        }
    }//End Component_SubCurve
}//End NameSpace CurveComponents
