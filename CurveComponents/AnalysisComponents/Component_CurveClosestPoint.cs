using System;

using RMA.OpenNURBS;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using CurveComponents.Properties;

namespace AnalysisComponents
{
    /// <summary>
    /// Grasshopper component that projects a sample point onto a curve and reports the foot point,
    /// its parameter and the distance.
    /// </summary>
    public class Component_CurveClosestPoint : EH_Component
    {
        /// <summary>
        /// Initializes a new instance of the Component_CurveClosestPoint class.
        /// </summary>
        public Component_CurveClosestPoint()
            : base("Curve CP", "Crv CP",
              "Find the closest point on a curve.",
              "Curve", "Analysis")
        {
        }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_PointParam("Point", "P", "Sample point", false);
            pManager.Register_CurveParam("Curve", "C", "Base curve", false);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_PointParam("Point", "P", "Closest point on curve");
            pManager.Register_DoubleParam("Parameter", "t", "Parameter of closest point");
            pManager.Register_DoubleParam("Distance", "D", "Distance between sample point and curve");
        }

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        protected override void SolveInstance(EH_IndexList DA)
        {
            EH_Point P = null;
            EH_Curve C = null;

            if (!DA.GetData(0, out P)) { return; }
            if (!DA.GetData(1, out C)) { return; }
            // Null checks follow the GetData calls because a successful fetch can still yield a
            // null item.
            if (P == null) { return; }
            if (C == null) { return; }
            if (!P.LoadGeometry()) { return; }
            if (!C.LoadGeometry()) { return; }

            // NaN start value; it is only read after GetClosestPoint reports success.
            double t = double.NaN;
            if (!C.Curve.GetClosestPoint(P.Point, ref t)) { AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Curve projection failed"); return; }
            
            // The point is re-evaluated from the parameter so that outputs 0 and 1 always agree.
            On3dPoint Q = C.Curve.PointAt(t);

            DA.SetData(0, Q);
            DA.SetData(1, t);
            DA.SetData(2, P.Point.DistanceTo(Q));
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{2DC44B22-B1DD-460a-A704-6462D6E91096}"); }
        }

        /// <summary>
        /// Gets the 24x24 components icon.
        /// </summary>
        public override System.Drawing.Bitmap Icon_24x24
        {
            get { return Resources.Custom_24x24_CurveClosestPoint; }
        }
    }
}
