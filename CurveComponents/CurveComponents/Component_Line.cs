using System;

using RMA.OpenNURBS;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using CurveComponents.Properties;

namespace CurveComponents
{
    /// <summary>
    /// Grasshopper component that builds a straight line segment from point A to point B.
    /// </summary>
    public class Component_Line : EH_Component
    {
        /// <summary>
        /// Initializes a new instance of the Component_Line class.
        /// </summary>
        public Component_Line()
            : base("Line", "Ln",
              "Create a line between two points.",
              "Curve", "Primitive")
        {
        }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_PointParam("Point A", "A", "Line start point", false);
            pManager.Register_PointParam("Point B", "B", "Line end point", false);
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
            EH_Point A = null;
            EH_Point B = null;

            if (!DA.GetData(0, out A)) { return; }
            if (!DA.GetData(1, out B)) { return; }
            // Invalid points produce no output rather than an error; coincident valid points still
            // give a zero-length line.
            if (!A.IsValid) { return; }
            if (!B.IsValid) { return; }

            DA.SetData(0, new OnLine(A.Point, B.Point));
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{4C4E56EB-2F04-43f9-95A3-CC46A14F495A}"); }
        }

        /// <summary>
        /// Gets the 24x24 components icon.
        /// </summary>
        public override System.Drawing.Bitmap Icon_24x24
        {
            get { return Resources.Custom_24x24_LineAB; }
        }
    }
}
