/*
 * Flattens geometry onto a plane by applying a planar projection transform to a duplicate of the
 * input. SolveInstance reads the geometry and the plane and returns with no output if either is
 * missing or invalid. It then builds the projection from the plane and outputs the transformed
 * copy.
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
    public class Component_Project : EH_Component
    {
        public Component_Project()
          : base("Project", "Project", "Project an object onto a plane.", "XForm", "Affine")
        {

        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Base geometry", false);
            pManager.Register_PlaneParam("Plane", "P", "Projection plane", false);
        }

        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Projected geometry");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            IEH_GeometricGoo pGeometry = null;

            EH_Plane pPlane = null;

            if (!iData.GetData<IEH_GeometricGoo>(0, out pGeometry)) return;
            if (!iData.GetData<EH_Plane>(1, out pPlane)) return;

            if (!pGeometry.IsValid) return;
            if (!pPlane.IsValid) return;

            // Working on a duplicate leaves the input geometry untouched.
            IEH_GeometricGoo pDuplicate = pGeometry.DuplicateGeometry();

            OnXform pXForm = new OnXform();
            // Each point is mapped to its closest point on the plane, moving along the plane
            // normal. For world XY, (2,3,5) becomes (2,3,0).
            pXForm.PlanarProjection(pPlane);

            IEH_GeometricGoo pRes = pDuplicate.Transform(pXForm);

            // If Transform returns null, the duplicate itself is output; otherwise the returned
            // geometry is output.
            if (pRes == null) iData.SetData(0, pDuplicate);
            else iData.SetData(0, pRes);
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{24E913C9-7530-436d-B81D-BC3AA27296A4}"); }
        }

        public override Bitmap Icon_24x24
        {
            get { return XformComponents.Properties.Resources.Default_24x24_Project; }
        }
    }
}
