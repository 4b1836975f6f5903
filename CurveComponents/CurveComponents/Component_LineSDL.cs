using System;

using RMA.OpenNURBS;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using CurveComponents.Properties;

namespace CurveComponents
{
    /// <summary>
    /// Grasshopper component that builds a line from a start point, a direction vector and a
    /// length. The direction defaults to world Z and the length to 1.
    /// </summary>
    public class Component_LineSDL : EH_Component
    {
        /// <summary>
        /// Initializes a new instance of the Component_LineSDL class.
        /// </summary>
        public Component_LineSDL()
            : base("Line SDL", "Line",
              "Create a line segment defined by start point, tangent and length.}",
              "Curve", "Primitive")
        {
        }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_PointParam("Start", "S", "Line start point", false);
            pManager.Register_VectorParam("Direction", "D", "Line tangent (direction)", new On3dVector(0.0, 0.0, 1.0), false);
            pManager.Register_DoubleParam("Length", "L", "Line length", 1.0, false);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_LineParam("Line", "L", "Line segment");
        }

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        protected override void SolveInstance(EH_IndexList DA)
        {
            EH_Point S = null;
            EH_Vector D = null;
            EH_Number L = null;

            if (!DA.GetData(0, out S)) { return; }
            if (!DA.GetData(1, out D)) { return; }
            if (!DA.GetData(2, out L)) { return; }

            if (!S.IsValid) { return; }
            if (!D.IsValid) { return; }
            if (!L.IsValid) { return; }

            // The direction is copied before unitizing so the input vector is left unchanged.
            On3dVector U = new On3dVector(D);
            U.Unitize();
            // After unitizing, only the length input decides the size: direction (0,0,5) with
            // length 2 ends 2 units up. A negative length reverses the line.
            U *= (double)L;

            DA.SetData(0, new OnLine(S.Point, S.Point + U));
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{4C619BC9-39FD-4717-82A6-1E07EA237BBE}"); }
        }

        /// <summary>
        /// Gets the 24x24 components icon.
        /// </summary>
        public override System.Drawing.Bitmap Icon_24x24
        {
            get { return Resources.Custom_24x24_LineSDL; }
        }
    }
}
