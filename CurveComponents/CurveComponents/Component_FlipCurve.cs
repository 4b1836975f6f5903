/*
 * Reverses a copy of a curve, either always or only when a guide curve runs mostly the other way,
 * and outputs the copy together with a flag telling whether it was reversed. With no guide, the
 * duplicate is reversed and the flag is true. With a guide, tangents of both curves are compared
 * at matching normalized parameters, and the votes are summed. A negative sum reverses the
 * duplicate. The input curve object itself is not reversed.
 */
using System;
using System.Drawing;

using Grasshopper.Kernel;

using RMA.OpenNURBS;
using RMA.Rhino;

using Grasshopper.Kernel.Types;

namespace CurveComponents
{
    public class Component_FlipCurve:EH_Component
    {
        public Component_FlipCurve() : base("Flip","Flip","Flip a curve using an optional guide curve.","Curve","Util") {}

        protected override string HelpDescription
        {
            get
            {
                return "Flip a curve using an optional guide curve. " +
                    "If more than 50% of the base curve orientation is anti-parallel to the guide curve, " +
                    "the base curve is flipped and the 'flip action' is set to True." +
                    "If no guide is provided, the curve is always flipped.";
            }
        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Curve to offset", false);
            pManager.Register_CurveParam("Guide", "G", "Optional guide curve", false);
            // Making the guide optional lets SolveInstance run without it. The unchecked read
            // below then leaves guide null, which selects the unconditional flip.
            m_InputParams[1].OptionalParameter = true;
        }
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Flipped curve");
            pManager.Register_BooleanParam("Flag", "F", "Flip action");
        }
        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Curve curve = null;
            EH_Curve guide = null;

            if (!iData.GetData<EH_Curve>(0, out curve))
                return;
            iData.GetData<EH_Curve>(1, out guide);
            if (!curve.IsValid)
                return;
            if (guide == null)
            {
                OnCurve crv = curve.Curve.DuplicateCurve();
                crv.Reverse();

                iData.SetData(0, crv);
                iData.SetData(1, true);
                return;
            }
            if (!guide.IsValid)
                return;

            OnCurve c = curve.Curve.DuplicateCurve();
            OnCurve g = guide.Curve;

            int num_flip=0;
            // Samples at normalized parameters 0, 0.05, 0.10 and so on up to 1, giving about
            // twenty-one samples per curve.
            for (double t = 0.0; t <= 1.0; t = t + 0.05)
            {
                // ParameterAt maps a fraction into the domain, so a domain of [2,6] at t = 0.25
                // gives 3. The curves are paired by relative parameter, not by arc length.
                double c_param = c.Domain().ParameterAt(t);
                double g_param = g.Domain().ParameterAt(t);

                On3dVector c_tan = c.TangentAt(c_param);
                On3dVector g_tan = g.TangentAt(g_param);

                // IsParallelTo returns 1 for parallel, -1 for anti-parallel and 0 otherwise. The
                // wide π/2 tolerance makes most samples vote one way or the other.
                num_flip += c_tan.IsParallelTo(g_tan, Math.PI / 2);
            }
            // A negative sum means more anti-parallel votes than parallel ones. For example, 12
            // against 9 gives -3 and a flip. A tie at 0 keeps the direction.
            if (num_flip < 0)
            {
                c.Reverse();
                iData.SetData(0, c);
                iData.SetData(1, true);
                return;
            }
            iData.SetData(0, c);
            iData.SetData(1, false);
        }
      
        public override Guid ComponentGuid
        {
            get { return new Guid("{22990B1F-9BE6-477c-AD89-F775CD347105}");}
        }

        public override Bitmap Icon_24x24
        {
            get { return Properties.Resources.Custom_24x24_CurveFlip; }
        }
    }//End Component_FlipCurve
}//End NameSpace CurveComponents
