/*
 * Shears geometry by tilting the base plane's z direction through two angles given in radians. The
 * shear vector starts as the plane's z axis, is rotated by Angle X about the plane's x axis, and
 * then by Angle Y about its y axis. The transform keeps the plane's x and y axes and sends z to
 * that tilted vector, applied to a duplicate of the input. With both angles at their default of 0,
 * the transform leaves points unchanged.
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
    public class Component_ShearAngle : EH_Component
    {
        public Component_ShearAngle()
          : base("Shear Angle", "Shear", "Shear an object based on tilt angles.", "XForm", "Affine")
        {

        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Base geometry", false);
            pManager.Register_PlaneParam("Base", "P", "Base plane", new OnPlane(OnPlane.World_xy), false);
            pManager.Register_DoubleParam("Angle X", "Ax", "Rotation around {x} axis in radians", 0, false);
            pManager.Register_DoubleParam("Angle Y", "Ay", "Rotation around {y} axis in radians", 0, false);
        }

        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Sheared geometry");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            IEH_GeometricGoo pGeometry = null;
            EH_Plane pPlane = null;
            EH_Number pAngleX = null;
            EH_Number pAngleY = null;

            if (!iData.GetData<IEH_GeometricGoo>(0, out pGeometry)) return;
            if (!iData.GetData<EH_Plane>(1, out pPlane)) return;
            if (!iData.GetData<EH_Number>(2, out pAngleX)) return;
            if (!iData.GetData<EH_Number>(3, out pAngleY)) return;

            if (!pGeometry.IsValid) return;
            if (!pPlane.IsValid) return;
            if (!pAngleX.IsValid) return;
            if (!pAngleY.IsValid) return;

            IEH_GeometricGoo pDuplicate = pGeometry.DuplicateGeometry();

            OnXform pXForm = new OnXform();

            // The second rotation acts on the result of the first, so the order of the two calls
            // matters. Rotation keeps the vector at unit length.
            On3dVector pShear = new On3dVector(pPlane.zaxis);
            pShear.Rotate(pAngleX.Value, pPlane.xaxis);
            pShear.Rotate(pAngleY.Value, pPlane.yaxis);

            // Points in the base plane stay fixed, and a point one unit up the z axis moves to
            // origin + pShear. Example: world XY, Ax = 0, Ay = π/4 gives pShear ≈ (0.707, 0,
            // 0.707), so (0,0,1) maps there and its height drops as well as shifting sideways.
            pXForm.Shear(pPlane, pPlane.xaxis, pPlane.yaxis, pShear);

            IEH_GeometricGoo pRes = pDuplicate.Transform(pXForm);

            // If Transform returns null, the duplicate itself is output; otherwise the returned
            // geometry is output.
            if (pRes == null) iData.SetData(0, pDuplicate);
            else iData.SetData(0, pRes);
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{77BFB6A1-0305-4645-B309-CD6DBF1205D7}"); }
        }

        public override Bitmap Icon_24x24
        {
            get { return XformComponents.Properties.Resources.Default_24x24_ShearAngle; }
        }
    }
}
