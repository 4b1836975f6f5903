/*
 * Reorients geometry so that a reference point and direction line up with a target point and
 * direction. SolveInstance reads five inputs and stops with no output if any is missing or
 * invalid. It then applies three transforms in turn to one working value: a uniform scale about
 * point A by the ratio of the direction lengths, a rotation about point A turning direction A onto
 * direction B, and a translation from A to B. Both pivots are A, so A stays fixed until the last
 * step carries it onto B.
 */
using System;
using System.Drawing;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;

namespace LinearXForms
{
    public class Component_OrientDir : EH_Component
    {
        public Component_OrientDir()
            : base
            (
                "Orient Direction", // Name
                "Orient", // NickName
                "Orient an object using directional constraints only.", // Description
                "XForm", // SubCategory
                "Affine" // Category
            )
        {
        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Base geometry", false);
            pManager.Register_PointParam("Point A", "pA", "Reference point", new On3dPoint(0, 0, 0), false);
            pManager.Register_VectorParam("Direction A", "dA", "Reference direction", new On3dVector(0, 0, 1), false);
            pManager.Register_PointParam("Point B", "pB", "Target point", new On3dPoint(0, 0, 0), false);
            pManager.Register_VectorParam("Direction B", "dB", "Target direction", new On3dVector(0, 0, 1), false);
        }

        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Reoriented geometry");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            IEH_GeometricGoo geometry = null;
            EH_Point ptA = null;
            EH_Vector vA = null;
            EH_Point ptB = null;
            EH_Vector vB = null;

            if (!iData.GetData(0, out geometry))
                return;

            if (!iData.GetData(1, out ptA))
                return;

            if (!iData.GetData(2, out vA))
                return;

            if (!iData.GetData(3, out ptB))
                return;

            if (!iData.GetData(4, out vB))
                return;

            if (!geometry.IsValid)
                return;

            if (!ptA.IsValid)
                return;

            if (!vA.IsValid)
                return;

            if (!ptB.IsValid)
                return;

            if (!vB.IsValid)
                return;

            // Both lengths must be nonzero. vA's length is the divisor of the scale factor below,
            // and a zero vector gives the rotation nothing to turn from or to.
            if (vA.IsZero() || vB.IsZero())
            {
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Direction vector is zero-length. No orientation possible.");
                return;
            }

            IEH_GeometricGoo workingCopy = geometry.DuplicateGeometry();
            IEH_GeometricGoo touch = null;

            OnXform scale = new OnXform();
            // The factor is |dB| / |dA|. For example, dA = (0,0,2) and dB = (3,0,0) give 3 / 2 =
            // 1.5, so the geometry grows by half about point A while A itself stays put.
            scale.Scale(ptA.Point, vB.Length() / vA.Length());

            touch = workingCopy.Transform(scale);

            // If Transform returns null this step is skipped and the previous value carries on to
            // the next transform.
            if (touch != null)
                workingCopy = touch;

            OnXform rot = new OnXform();
            rot.Rotation(vA, vB, ptA.Point);

            touch = workingCopy.Transform(rot);

            if (touch != null)
                workingCopy = touch;

            OnXform move = new OnXform();
            // This step runs last because the scale and the rotation both pivot on A; translating
            // first would leave A off that pivot and shift the result.
            move.Translation(ptB.Point - ptA.Point);

            touch = workingCopy.Transform(move);

            if (touch != null)
                workingCopy = touch;

            iData.SetData(0, workingCopy);
        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{4041BE93-6746-4cdb-AA95-929BFF544FB0}"); }
        }
        public override Bitmap Icon_24x24
        {
            get { return XformComponents.Properties.Resources.Default_24x24_OrientDir; }
        }
    }
}
