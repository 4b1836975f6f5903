/*
 * Rotates geometry by an angle about the normal of a plane, through the plane's origin.
 * SolveInstance stops with no output if any input is missing or invalid, builds one rotation
 * transform and applies it to the value returned by DuplicateGeometry.
 */
using System;
using System.Drawing;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;

namespace LinearXForms
{
    public class Component_Rotate : EH_Component
    {
        public Component_Rotate()
            : base
            (
                "Rotate", // Name
                "Rotate", // NickName
                "Rotate an object in a plane.", // Description
                "XForm", // SubCategory
                "Euclidian" // Category
            )
        {
        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Base geometry", false);
            pManager.Register_DoubleParam("Angle", "A", "Rotation angle in radians", false);
            // With the default World XY plane the axis is +Z through (0,0,0), so an angle of π/2
            // takes the point (1,0,0) to (0,1,0).
            pManager.Register_PlaneParam("Plane", "P", "Rotation plane", new OnPlane(OnPlane.World_xy), false);
        }

        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Rotated geometry");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            IEH_GeometricGoo geometry = null;
            EH_Number rad = null;
            EH_Plane plane = null;

            if (!iData.GetData(0, out geometry))
                return;

            if (!iData.GetData(1, out rad))
                return;

            if (!iData.GetData(2, out plane))
                return;

            if (!geometry.IsValid)
                return;

            if (!rad.IsValid)
                return;

            if (!plane.IsValid)
                return;

            OnXform xform = new OnXform();
            // The angle is used as given, in radians. A positive angle turns counterclockwise when
            // viewed from the positive side of the plane's normal.
            xform.Rotation((double)rad, plane.zaxis, plane.origin);

            IEH_GeometricGoo workingCopy = geometry.DuplicateGeometry();
            IEH_GeometricGoo touch = workingCopy.Transform(xform);

            // A null result from Transform leaves the duplicate unchanged, and that unchanged
            // value is what gets output.
            if (touch != null)
                workingCopy = touch;

            iData.SetData(0, workingCopy);            
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{B661519D-43FD-4e5a-B244-D54D9FAE2BDE}"); }
        }
        public override Bitmap Icon_24x24
        {
            get { return XformComponents.Properties.Resources.Default_24x24_Rotate; }
        }
    }
}
