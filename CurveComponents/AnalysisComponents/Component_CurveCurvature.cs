using System;

using RMA.OpenNURBS;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using CurveComponents.Properties;

namespace AnalysisComponents
{
    /// <summary>
    /// Grasshopper component that reports the point, curvature vector and osculating circle of a
    /// curve at one parameter.
    /// </summary>
    public class Component_CurveCurvature : EH_Component
    {
        /// <summary>
        /// Initializes a new instance of the Component_CurveCurvature class.
        /// </summary>
        public Component_CurveCurvature()
            : base("Curvature", "Curvature",
              "Evaluate the curvature of a curve at a specified parameter.",
              "Curve", "Analysis")
        {
        }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Base curve", false);
            pManager.Register_DoubleParam("Parameter", "t", "Parameter for curvature evaluation", false);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_PointParam("Point", "P", "Point on curve at {t}");
            pManager.Register_VectorParam("Curvature", "K", "Curvature vector at {t}");
            pManager.Register_CurveParam("Curvature", "C", "Curvature circle at {t}");
        }

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        protected override void SolveInstance(EH_IndexList DA)
        {
            EH_Curve C = null; EH_Number T = null;

            if (!DA.GetData(0, out C)) { return; }
            if (C == null) { return; }
            if (!C.LoadGeometry()) { return; }
            if (!DA.GetData(1, out T)) { return; }
            if (!T.IsValid) { return; }

            double t = T.Value;

            // The parameter is passed on unchecked, so a value outside the curve domain is
            // evaluated as the curve library handles it.
            On3dPoint Pt = C.Curve.PointAt(t);
            On3dVector Tg = C.Curve.TangentAt(t);
            On3dVector Kr = C.Curve.CurvatureAt(t);
            double d = Kr.Length();

            DA.SetData(0, Pt);
            DA.SetData(1, Kr);

            // A curvature vector shorter than the square root of machine epsilon is treated as
            // zero curvature (a straight spot); output 2 then gets a tangent line 200 units long
            // centred on the point instead of a circle.
            if (d < OnUtil.On_SQRT_EPSILON)
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, string.Format("Curvature is infinite at: {0}", t));
                OnLine L = new OnLine(Pt - Tg * 100.0, Pt + Tg * 100.0);
                DA.SetData(2, L);
            }
            else
            {
                // Dividing twice by |K| gives K/|K|², a vector of length 1/|K| toward the centre;
                // for |K| = 0.5 it is 2 units long, and Pt + 2V is the point opposite Pt on the
                // circle.
                On3dVector V = Kr / d / d;
                OnCircle Cr = new OnCircle();
                // The circle passes through Pt tangent to Tg and through the diametrically
                // opposite point; on failure the error is reported but the circle is still
                // written.
                if (!Cr.Create(Pt, Tg, Pt + V * 2.0)) { AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Error occured during curvature calculation"); }
                DA.SetData(2, Cr);
            }
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{AAA665BD-FD6E-4ccb-8D2C-C5B33072125D}"); }
        }

        /// <summary>
        /// Gets the 24x24 components icon.
        /// </summary>
        public override System.Drawing.Bitmap Icon_24x24
        {
            get { return Resources.Custom_24x24_CurveCurvature; }
        }
    }
}
