using System;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

namespace CurveComponents
{
    /// <summary>
    /// Component that determines the intersection of a line with a plane.
    /// </summary>
    public class Component_LinePlaneIntersection : EH_Component
    {
        #region EH_Component implementation

        /// <summary>
        /// Initializes a new instance of the Component_LinePlaneIntersection class.
        /// </summary>
        public Component_LinePlaneIntersection()
            : base("Line | Plane", "PLX", "Solve intersection event for a line and a plane.",
                "Intersect", "Mathematical")
        { }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            // Both inputs are single items; the solve runs once per line and plane pair that
            // Grasshopper matches up.
            pManager.Register_LineParam("Line", "L", "Base line", false);
            pManager.Register_PlaneParam("Plane", "P", "Intersection plane", false);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_PointParam("Point", "P", "Intersection event");
            pManager.Register_DoubleParam("Param L", "t", "Parameter {t} on infinite line");
            // The plane parameter is packed into a point as (u, v, 0) so it can travel through a
            // point output; preview is switched off below because those coordinates are not a
            // location in model space.
            pManager.Register_PointParam("Param P", "uv", "Parameter {uv} on plane");
            OutputParams[2].PreviewGeometry = false;
        }

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        /// <param name="iData">Access object that can be used to retrieve data from input parameters and 
        /// store data in output parameters.</param>
        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Line l = null;
            EH_Plane p = null;

            // A failed fetch leaves the outputs empty for this iteration instead of raising an
            // error.
            if (!iData.GetData(0, out l)) { return; }
            if (!iData.GetData(1, out p)) { return; }

            if (!l.IsValid) { return; }
            if (!p.IsValid) { return; }

            double t = 0.0;
            double u = 0.0, v = 0.0;
            // A false result, as for a line parallel to the plane, sets no outputs at all, so all
            // three outputs stay empty together. The t value is on the infinite line, so it can
            // fall outside 0 to 1 when the hit lies beyond the line's end points.
            if (RMA.OpenNURBS.OnUtil.ON_Intersect(l, p, ref t)) {
                // The point is evaluated from t and then projected back onto the plane to get u
                // and v in the plane's own frame.
                var pt = l.PointAt(t);
                p.ClosestPointTo(pt, ref u, ref v);

                iData.SetData(0, pt);
                iData.SetData(1, t);
                iData.SetData(2, new RMA.OpenNURBS.On3dPoint(u, v, 0));
            }
        }

        /// <summary>
        /// Component guid is "{75D0442C-1AA3-47cf-BD94-457B42C16E9F}".
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{75D0442C-1AA3-47cf-BD94-457B42C16E9F}"); }
        }

        /// <summary>
        /// Gets the icon for this component.
        /// </summary>
        public override System.Drawing.Bitmap Icon_24x24
        {
            get { return Properties.Resources.Custom_24x24_LinePlaneIntersection; }
        }
        #endregion
    }
}
