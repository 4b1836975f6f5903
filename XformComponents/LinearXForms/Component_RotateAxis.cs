/*
 * Two components rotate geometry by an angle about an axis in space. The first takes the axis as
 * two points, rejects a zero-length axis with an error and is kept out of the UI. The second takes
 * the axis as a line and checks each input's IsValid instead. Both build a single rotation about
 * the axis direction through its start point. They output the transformed result of
 * DuplicateGeometry, keeping the duplicate when Transform returns null.
 */
using System;
using System.Drawing;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;

namespace LinearXForms
{
    /// <summary>
    /// Hidden through ExposeInUI and given no icon; its description directs users to the newer
    /// Rotate Axis component.
    /// </summary>
    public class Component_RotateAxis_OBSOLETE : EH_Component
    {
        public Component_RotateAxis_OBSOLETE()
            : base
            (
                "Rotate Axis [OBSOLETE]", // Name
                "RotAx", // NickName
                "This component is obsolete. It has been replaced by another Rotate Axis component", // Description
                "XForm", // SubCategory
                "Euclidian" // Category
            )
        {
        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Geometry to move", false);
            pManager.Register_DoubleParam("Angle", "A", "Rotation angle in radians", false);
            pManager.Register_PointParam("Start", "S", "Start of axis", new On3dPoint(0, 0, 0), false);
            pManager.Register_PointParam("End", "E", "End of axis", new On3dPoint(0, 0, 1), false);
        }

        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Translated geometry");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            IEH_GeometricGoo geometry = null;
            On3dPoint start = null;
            On3dPoint end = null;
            // The angle is read straight into a plain double, with no IsValid check like the one
            // in the newer component.
            double rads = double.NaN;

            if (!iData.GetData(0, out geometry))
                return;

            if (!iData.GetData(1, out rads))
                return;

            if (!iData.GetData(2, out start))
                return;

            if (!iData.GetData(3, out end))
                return;

            // The comparison with zero is exact, so only coincident points are rejected; a nearly
            // coincident pair still passes.
            if (start.DistanceTo(end) == 0)
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Cannot rotate around zero-length axis");
                return;
            }

            OnXform xform = new OnXform();
            // The axis direction is end minus start and the pivot is start. With start (0,0,0),
            // end (0,0,1) and angle π/2, the point (1,0,0) goes to (0,1,0); swapping start and end
            // sends it to (0,-1,0) instead.
            xform.Rotation(rads, (end - start), start);

            IEH_GeometricGoo workingCopy = geometry.DuplicateGeometry();
            IEH_GeometricGoo touch = workingCopy.Transform(xform);

            if (touch != null)
                workingCopy = touch;

            iData.SetData(0, workingCopy);
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{BEF50D22-E6B3-45fd-B7BE-1C501502186B}"); }
        }
        public override Bitmap Icon_24x24
        {
            get { return null; }
        }
        /// <summary>
        /// Returning false keeps this component out of the UI.
        /// </summary>
        public override bool ExposeInUI
        {
            get { return false; }
        }
    }

    public class Component_RotateAxis : EH_Component
    {
        public Component_RotateAxis()
            : base
            (
                "Rotate Axis", // Name
                "RotAx", // NickName
                "Rotate an object around an axis.", // Description
                "XForm", // SubCategory
                "Euclidian" // Category
            )
        {
        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Base geometry", false);
            pManager.Register_DoubleParam("Angle", "A", "Rotation angle in radians", false);
            pManager.Register_LineParam("Axis", "X", "Rotation axis", false);
        }

        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Rotated geometry");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            IEH_GeometricGoo geometry = null;
            EH_Number rad = null;
            EH_Line axis = null;

            if (!iData.GetData(0, out geometry))
                return;

            if (!iData.GetData(1, out rad))
                return;

            if (!iData.GetData(2, out axis))
                return;

            if (!geometry.IsValid)
                return;

            if (!rad.IsValid)
                return;

            if (!axis.IsValid)
                return;            

            OnXform xform = new OnXform();
            // axis.Tangent() points from `from` toward the line's end, and `from` is the pivot. A
            // line from (1,1,0) to (1,1,5) therefore spins the geometry about a vertical axis
            // through (1,1,0).
            xform.Rotation((double)rad, axis.Tangent(), axis.from);

            IEH_GeometricGoo workingCopy = geometry.DuplicateGeometry();
            IEH_GeometricGoo touch = workingCopy.Transform(xform);

            if (touch != null)
                workingCopy = touch;

            iData.SetData(0, workingCopy);            
        }

        public override Guid ComponentGuid
        {
            // This fixed GUID differs from the obsolete component's, so the two components are
            // identified separately.
            get { return new Guid("{55959599-0B44-4333-8427-A73564EA7FFB}"); }
        }
        public override Bitmap Icon_24x24
        {
            get { return XformComponents.Properties.Resources.Default_24x24_RotateAxis; }
        }
    }
}
