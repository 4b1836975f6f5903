using System;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

namespace CurveComponents
{
    /// <summary>
    /// Component that projects a curve onto a BRep surface.
    /// </summary>
    public class Component_ProjectCurves : EH_Component
    {
        #region EH_Component implementation

        /// <summary>
        /// Initializes a new instance of the Component_ProjectCurves class.
        /// </summary>
        public Component_ProjectCurves()
            : base("Project", "Project", "Project a curve onto a BRep.",
                "Curve", "Util")
        { }

        /// <summary>
        /// Registers all the input parameters for this component.
        /// </summary>
        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Curve to project", false);
            pManager.Register_BRepParam("BRep", "B", "BRep to project onto", false);
            // The default projects along world Z, so a curve is dropped straight down onto the
            // BRep when nothing is wired in.
            pManager.Register_VectorParam("Direction", "D", "Projection direction", new RMA.OpenNURBS.On3dVector(0, 0, 1), false);
        }

        /// <summary>
        /// Registers all the output parameters for this component.
        /// </summary>
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Projected curves");
        }

        /// <summary>
        /// This is the method that actually does the work.
        /// </summary>
        /// <param name="iData">Access object that can be used to retrieve data from input parameters and 
        /// store data in output parameters.</param>
        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Curve c = null;
            EH_Brep b = null;
            EH_Vector d = null;

            if (!iData.GetData(0, out c)) { return; }
            if (!iData.GetData(1, out b)) { return; }
            if (!iData.GetData(2, out d)) { return; }

            if (!c.IsValid) { return; }
            if (!b.IsValid) { return; }
            if (!d.IsValid) { return; }

            // A zero vector gives no projection direction; it is caught here so a warning is shown
            // instead of a failure from the core call. Only an exact zero length is rejected.
            if (d.Length() == 0) {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Projection vector is zero-length");
                return;
            }

            // The core routine takes arrays of breps and curves, so the single inputs are wrapped
            // as one-element arrays.
            RMA.OpenNURBS.IOnBrep[] breps = new RMA.OpenNURBS.IOnBrep[] { b.BRep };
            RMA.OpenNURBS.IOnCurve[] crvs = new RMA.OpenNURBS.IOnCurve[] { c.Curve };
            RMA.OpenNURBS.OnCurve[] pcrvs;
            RMA.OpenNURBS.Arrayint faceIds = new RMA.OpenNURBS.Arrayint();
            RMA.OpenNURBS.Arrayint idx = new RMA.OpenNURBS.Arrayint();

            // The tolerance comes from the active Rhino document, which means a document must be
            // open.
            if (RMA.Rhino.RhUtil.RhinoProjectCurvesToBreps(breps, crvs, d, out pcrvs, out faceIds, out idx, RMA.Rhino.RhUtil.RhinoApp().ActiveDoc().AbsoluteTolerance())) {
                // Success can still yield no curve array; in that case nothing is output and no
                // message is raised.
                if (pcrvs == null)
                    return;

                // One curve can project into several pieces, for example across several faces.
                // Each piece is written to the same output, so the output is a list. The face and
                // index arrays are not used.
                for (int i = 0; i < pcrvs.Length; i++)
                    iData.SetData(0, pcrvs[i]);

            } else {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Curve project failed inside Rhino core");
            }
        }

        /// <summary>
        /// Component guid is "{D7EE52FF-89B8-4d1a-8662-3E0DD391D0AF}".
        /// </summary>
        public override Guid ComponentGuid
        {
            get { return new Guid("{D7EE52FF-89B8-4d1a-8662-3E0DD391D0AF}"); }
        }

        /// <summary>
        /// Gets the icon for this component.
        /// </summary>
        public override System.Drawing.Bitmap Icon_24x24
        {
            get { return Properties.Resources.Custom_24x24_Project; }
        }
        #endregion
    }
}
