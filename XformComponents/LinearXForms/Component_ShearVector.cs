/*
 * Shears geometry so that the direction from the base plane's origin to a grip point is carried
 * toward a target point. The rotation taking the grip vector onto the target vector is applied to
 * the plane's z axis, and the result is scaled by the length ratio of the two vectors. The shear
 * keeps the plane's x and y axes and sends z to that vector. With the defaults (world XY, grip and
 * target both at (0,0,1)), the transform leaves points unchanged.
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
    public class Component_ShearVector : EH_Component
    {
        public Component_ShearVector()
          : base("Shear", "Shear", "Shear an object based on a shearing vector.", "XForm", "Affine")
        {

        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Base geometry", false);
            pManager.Register_PlaneParam("Base", "P", "Base plane", new OnPlane(OnPlane.World_xy), false);
            pManager.Register_PointParam("Grip", "G", "Reference point", new On3dPoint(0, 0, 1), false);
            pManager.Register_PointParam("Target", "T", "Target point", new On3dPoint(0, 0, 1), false);
        }

        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Sheared geometry");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            IEH_GeometricGoo pGeometry = null;
            EH_Plane pPlane = null;
            EH_Point pGrip = null;
            EH_Point pTarget = null;

            if (!iData.GetData<IEH_GeometricGoo>(0, out pGeometry)) return;
            if (!iData.GetData<EH_Plane>(1, out pPlane)) return;
            if (!iData.GetData<EH_Point>(2, out pGrip)) return;
            if (!iData.GetData<EH_Point>(3, out pTarget)) return;

            if (!pGeometry.IsValid) return;
            if (!pPlane.IsValid) return;
            if (!pGrip.IsValid) return;
            if (!pTarget.IsValid) return;

            // Both vectors are measured from the plane origin, not from each other.
            On3dVector pA = pGrip.Point - pPlane.origin;
            On3dVector pB = pTarget.Point - pPlane.origin;

            // A grip at the plane origin gives a zero grip vector, which would cause a division by
            // zero in the length ratio and leave the rotation undefined.
            if (pA.IsZero())
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Shear vector is zero-length. Transform is infinite.");
                return;
            }

            Double dALen = pA.Length();
            Double dBLen = pB.Length();
            // Example: grip (0,0,1) and target (0,0,2) give dScale = 2. The rotation is then the
            // identity, pShear becomes (0,0,2), and the geometry is stretched to double height.
            Double dScale = dBLen / dALen;

            OnXform pRotate = new OnXform();
            pRotate.Rotation(pA, pB, pPlane.origin);

            // The plane's z axis is rotated, not the grip vector. It is unitized after rotation so
            // that its length comes only from dScale.
            On3dVector pShear = new On3dVector(pPlane.zaxis);
            pShear.Transform(pRotate);
            pShear.Unitize();
            pShear *= dScale;

            OnXform pShearT = new OnXform();
            pShearT.Shear(pPlane, pPlane.xaxis, pPlane.yaxis, pShear);

            IEH_GeometricGoo pDuplicate = pGeometry.DuplicateGeometry();
            // A duplicate is transformed so the input geometry is not changed. A null return from
            // Transform falls back to outputting that duplicate.
            IEH_GeometricGoo pRes = pDuplicate.Transform(pShearT);

            if (pRes == null) iData.SetData(0, pDuplicate);
            else iData.SetData(0, pRes);
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{3AE3A462-38FB-4d49-9F86-7558DFED7C3E}"); }
        }

        public override Bitmap Icon_24x24
        {
            get { return XformComponents.Properties.Resources.Default_24x24_ShearVector; }
        }
    }
}
