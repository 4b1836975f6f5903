using System;
using System.Collections.Generic;

using RMA.OpenNURBS;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using CurveComponents.Properties;

namespace CurveComponents
{
    /// <summary>
    /// Grasshopper component that joins a list of points into a polyline, optionally closed.
    /// </summary>
    public class Component_Polyline : EH_Component
    {
        /// <summary>
        /// Initializes a new instance of the Component_Polyline class.
        /// </summary>
        public Component_Polyline()
            : base("Poly Line", "PLine",
              "Create a polyline connecting a number of points.",
              "Curve", "Spline")
        {
        }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_PointParam("Vertices", "V", "Polyline vertex points", true);
            pManager.Register_BooleanParam("Closed", "C", "Close polyline", false, false);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("Polyline", "Pl", "Resulting polyline");
        }

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        protected override void SolveInstance(EH_IndexList DA)
        {
            bool Closed = false;
            // The Closed flag is read before the points; a failure on either input ends the solve
            // without output.
            if (!DA.GetData(1, out Closed)) { return; }

            List<EH_Point> Points = new List<EH_Point>();
            if (!DA.GetDataList(0, Points)) { return; }

            if (Points.Count < 2)
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Not enough points for a polyline");
                return;
            }

            OnPolyline P = new OnPolyline();

            foreach (EH_Point Pt in Points)
            {
                P.Append(Pt.Point);
            }
            // A point list that already ends on its first point is not closed a second time, so
            // Closed never doubles the seam vertex.
            if (!P.IsClosed())
            {
                if (Closed)
                {
                    // Closing appends a copy of the first vertex, so n open points become n + 1
                    // vertices.
                    P.Append(P.First());
                }
            }

            DA.SetData(0, P);
        }

        /// <summary>
        /// Gets the unique ID for this component. Do not change this ID after release.
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{71B5B089-500A-4ea6-81C5-2F960441A0E8}"); }
        }

        /// <summary>
        /// Gets the 24x24 components icon.
        /// </summary>
        public override System.Drawing.Bitmap Icon_24x24
        {
            get { return Resources.Custom_24x24_Polyline; }
        }
    }
}
