/*
 * Deforms a copy of the input geometry so that a rectangular reference box is carried onto an
 * eight-cornered twisted box. SolveInstance gathers and validates the three inputs and rejects a
 * reference box whose volume is practically zero. It then passes an EH_BoxMorph to the geometry's
 * Morph call. EH_BoxMorph turns each point into three parameters by projecting it onto the
 * reference box edges that leave corner A, then evaluates the twisted box at those parameters. If
 * Morph yields null, the unmorphed duplicate is output instead.
 */
using System;
using System.Linq;

using Grasshopper.Kernel;
using Grasshopper;
using Grasshopper.Kernel.Specialized;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;

namespace SquishyXMorphs
{
    public class Component_BoxMorph : EH_Component
    {
        public Component_BoxMorph()
            : base("Box Morph", "Morph", "Morph an object into a twisted box.", "XForm", "Morph") { }


        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Base geometry", false);
            pManager.Register_BoxParam("Reference", "R", "Reference box", false);
            Parameter_TwistedBox tBox = new Parameter_TwistedBox();
            pManager.RegisterParam(tBox, "Target", "T", "Target box", false);
        }
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Translated geometry");
        }


        protected override void SolveInstance(EH_IndexList iData)
        {
            IEH_GeometricGoo base_geometry = null;
            EH_Box        reference_box = null;
            EH_TwistedBox target_box = null;

            if (!iData.GetData(0, out base_geometry)) { return; }
            if (!iData.GetData(1, out reference_box)) { return; }
            if (!iData.GetData(2, out target_box))    { return; }

            if (!base_geometry.IsValid) { return; }
            if (!reference_box.IsValid) { return; }
            if (!target_box.IsValid) { return; }

            // A near-zero volume means at least one reference edge has collapsed, so projecting
            // onto it gives no usable parameter. The test uses a 1e-16 tolerance rather than an
            // exact zero comparison.
            if (reference_box.Volume < 1e-16)
            {
                this.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Cannot morph from a degenerate box");
                return;
            }

            EH_BoxMorph morph = new EH_BoxMorph(reference_box, target_box);
            morph.SetPreserveStructure(false);
            morph.SetQuickPreview(true);

            // Morphing works on the duplicate, never on base_geometry itself.
            IEH_GeometricGoo output = base_geometry.DuplicateGeometry();
            IEH_GeometricGoo output_morph = output.Morph(morph);

            // A null result from Morph is not treated as an error; the plain duplicate is emitted
            // so the output still carries geometry.
            if (output_morph != null) { output = output_morph; }

            iData.SetData(0, output);
        }


        /// <summary>
        /// A space morph that maps the reference box into the twisted box through three edge
        /// parameters. The reference box corners are read only in the constructor and kept as edge
        /// lines from then on.
        /// </summary>
        public class EH_BoxMorph : OnSpaceMorph
        {
            protected IOnLine          ref_x;
            protected IOnLine          ref_y;
            protected IOnLine          ref_z;
            protected EH_TwistedBox target;

            public EH_BoxMorph(EH_Box reference_box, EH_TwistedBox target_box)
                : base()
            {
                if (reference_box == null) { throw new ArgumentNullException("Reference box cannot be null"); }
                if (target_box == null) { throw new ArgumentNullException("Target box cannot be null"); }

                // The three lines share corner A, so parameter 0 on each line is A and parameter 1
                // is the far corner B, D or E.
                ref_x = new OnLine(reference_box.A, reference_box.B);
                ref_y = new OnLine(reference_box.A, reference_box.D);
                ref_z = new OnLine(reference_box.A, reference_box.E);
                target = target_box;
            }

            public override On3dPoint MorphPoint(IOn3dPoint point)
            {
                double t0 = 0.0;
                double t1 = 0.0;
                double t2 = 0.0;
                // Each parameter comes from an independent projection onto one edge line. For a
                // rectangular reference box, a point halfway along edge AB gives t0 = 0.5, t1 = 0
                // and t2 = 0, and target.PointAt turns that into the matching position in the
                // twisted box. Points outside the box give parameters below 0 or above 1.
                ref_x.ClosestPointTo(point, ref t0);
                ref_y.ClosestPointTo(point, ref t1);
                ref_z.ClosestPointTo(point, ref t2);
                return target.PointAt(t0, t1, t2);
            }
        }

        public override System.Guid ComponentGuid
        {
            get { return new Guid("{D8940FF0-DD4A-4e74-9361-54DF537B50DB}"); }
        }

        public override System.Drawing.Bitmap Icon_24x24
        {
            get
            {
                return XformComponents.Properties.Resources.Default_24x24_BoxMorph;
            }
        }
    }
}
