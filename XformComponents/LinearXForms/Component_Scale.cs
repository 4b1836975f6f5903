/*
 * Scales geometry uniformly about a center point by one factor, applied to a duplicate of the
 * input. The center defaults to the origin and the factor to 0.5. If any input is missing or
 * invalid, the solve returns with no output. A factor of exactly zero is rejected with an error,
 * because it would collapse the geometry onto the center.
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
    public class Component_Scale : EH_Component
    {
        public Component_Scale()
          : base("Scale", "Scale", "Scale an object uniformly in all directions.", "XForm", "Affine")
        {

        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Base geometry", false);
            pManager.Register_PointParam("Center", "C", "Center of scaling", new On3dPoint(0, 0, 0), false);
            pManager.Register_DoubleParam("Factor", "F", "Scaling factor", 0.5, false);
        }

        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Scaled geometry");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            IEH_GeometricGoo pGeometry = null;
            EH_Point pPoint = null;
            EH_Number pFactor = null;

            if (!iData.GetData<IEH_GeometricGoo>(0, out pGeometry)) return;
            if (!iData.GetData<EH_Point>(1, out pPoint)) return;
            if (!iData.GetData<EH_Number>(2, out pFactor)) return;

            if (!pGeometry.IsValid) return;
            if (!pPoint.IsValid) return;            
            if (!pFactor.IsValid) return;

            // The comparison is exact, so only zero itself is rejected. Tiny factors pass, and
            // negative factors pass as well, which also flips the geometry through the center.
            if (pFactor.Value == 0)
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Cannot scale with factor zero");
                return;
            }

            IEH_GeometricGoo pDuplicate = pGeometry.DuplicateGeometry();

            OnXform pXForm = new OnXform();
            // Each point P maps to C + f(P - C). With C = (1,0,0), f = 0.5 and P = (3,0,0), the
            // result is (2,0,0).
            pXForm.Scale(pPoint.Point, pFactor.Value);

            IEH_GeometricGoo pRes = pDuplicate.Transform(pXForm);

            // If Transform returns null, the duplicate itself is output; otherwise the returned
            // geometry is output.
            if (pRes == null) iData.SetData(0, pDuplicate);
            else iData.SetData(0, pRes);
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{4F0DFAC8-6C61-40ef-AD41-AAD84533F382}"); }
        }

        public override Bitmap Icon_24x24
        {
            get { return XformComponents.Properties.Resources.Default_24x24_Scale; }
        }
    }
}
