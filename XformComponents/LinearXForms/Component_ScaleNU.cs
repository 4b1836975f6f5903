/*
 * Scales geometry by separate factors along the x, y and z axes of a base plane, acting on a
 * duplicate of the input. The plane defaults to world XY and each factor defaults to 1, so an axis
 * left at its default keeps its size. If any input is missing or invalid, the solve returns with
 * no output. Unlike the uniform scale, zero factors are not rejected here.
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
    public class Component_ScaleNU : EH_Component
    {
        public Component_ScaleNU()
          : base("Scale NU", "Scale NU", "Scale an object with non-uniform factors.", "XForm", "Affine")
        {

        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Base geometry", false);
            pManager.Register_PlaneParam("Plane", "P", "Base plane", new OnPlane(OnPlane.World_xy), false);
            pManager.Register_DoubleParam("X", "X", "Scaling factor in {x} direction", 1, false);
            pManager.Register_DoubleParam("Y", "Y", "Scaling factor in {y} direction", 1, false);
            pManager.Register_DoubleParam("Z", "Z", "Scaling factor in {z} direction", 1, false);
        }

        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Scaled geometry");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            IEH_GeometricGoo pGeometry = null;
            EH_Plane pPlane = null;
            EH_Number pX = null;
            EH_Number pY = null;
            EH_Number pZ = null;

            if (!iData.GetData<IEH_GeometricGoo>(0, out pGeometry)) return;
            if (!iData.GetData<EH_Plane>(1, out pPlane)) return;
            if (!iData.GetData<EH_Number>(2, out pX)) return;
            if (!iData.GetData<EH_Number>(3, out pY)) return;
            if (!iData.GetData<EH_Number>(4, out pZ)) return;

            if (!pGeometry.IsValid) return;
            if (!pPlane.IsValid) return;
            if (!pX.IsValid) return;
            if (!pY.IsValid) return;
            if (!pZ.IsValid) return;

            IEH_GeometricGoo pDuplicate = pGeometry.DuplicateGeometry();

            OnXform pXForm = new OnXform();
            // Scaling is about the plane origin along the plane's axes. With world XY and factors
            // (2,1,0), the point (1,1,1) maps to (2,1,0). A zero factor flattens geometry onto the
            // plane spanned by the other two axes.
            pXForm.Scale(pPlane, pX.Value, pY.Value, pZ.Value);

            IEH_GeometricGoo pRes = pDuplicate.Transform(pXForm);

            // If Transform returns null, the duplicate itself is output; otherwise the returned
            // geometry is output.
            if (pRes == null) iData.SetData(0, pDuplicate);
            else iData.SetData(0, pRes);
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{7753FB03-C1F1-4dbe-8557-F01E23AA3B20}"); }
        }

        public override Bitmap Icon_24x24
        {
            get { return XformComponents.Properties.Resources.Default_24x24_ScaleNU; }
        }
    }
}
