/*
 * Remaps geometry from the axis system of plane A onto that of plane B. SolveInstance builds two
 * change-of-basis transforms, one pairing world XY with A and one pairing B with world XY, and
 * applies them in that order to a duplicate of the input, leaving the input itself untouched.
 * Plane A defaults to world XY. If any input is missing or invalid, the solve returns with no
 * output.
 */
using System;
using System.Linq;
using System.Drawing;

using RMA.OpenNURBS;
using RMA.Rhino;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Specialized;
using Grasshopper.Kernel.Types;

namespace LinearXForms
{
    public class Component_Orient : EH_Component
    {
        public Component_Orient()
            : base("Orient", "Orient", "Orient an object. Orientation is sometimes called a 'ChangeBasis tranformation'. It allows for remapping of geometry from one axis-system to another.", "XForm", "Euclidian")
        {

        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Base geometry", false);
            pManager.Register_PlaneParam("Initial", "A", "Reference plane", new OnPlane(OnPlane.World_xy), false);
            pManager.Register_PlaneParam("Final", "B", "Target plane", false);
        }

        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Reoriented geometry");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            IEH_GeometricGoo pGeometry = null;
            EH_Plane pA = null;
            EH_Plane pB = null;

            if (!iData.GetData<IEH_GeometricGoo>(0, out pGeometry)) return;
            if (!iData.GetData<EH_Plane>(1, out pA)) return;
            if (!iData.GetData<EH_Plane>(2, out pB)) return;

            if (!pGeometry.IsValid) return;
            if (!pA.IsValid) return;
            if (!pB.IsValid) return;

            // The two steps run in sequence rather than as one combined matrix. The first relates
            // plane A to world XY and the second relates world XY to B; swapping the order would
            // not give the A-to-B remap.
            OnXform pX0 = new OnXform();
            pX0.ChangeBasis(OnPlane.World_xy, pA);

            OnXform pX1 = new OnXform();
            pX1.ChangeBasis(pB, OnPlane.World_xy);

            IEH_GeometricGoo pDuplicate = pGeometry.DuplicateGeometry();
            // A non-null return replaces pDuplicate, so the second transform acts on whatever the
            // first produced. On a null return the previous object is carried forward.
            IEH_GeometricGoo pRes = pDuplicate.Transform(pX0);

            if (pRes != null) pDuplicate = pRes;

            pRes = pDuplicate.Transform(pX1);

            if (pRes != null) pDuplicate = pRes;

            // Whatever object the two steps leave in pDuplicate is output.
            iData.SetData(0, pDuplicate);
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{A35811BC-1034-4491-ACB8-608A8CFA27B1}"); }
        }

        public override Bitmap Icon_24x24
        {
            get { return XformComponents.Properties.Resources.Default_24x24_Orient; }
        }
    }
}
