/*
 * Maps geometry from a reference box into a region of space attached to a surface, with U and V
 * running along the surface and W along its normal. SolveInstance validates the inputs and rejects
 * zero-length intervals and a zero-volume reference box. It then morphs a duplicate of the
 * geometry with a SurfaceUVWSpaceMorph. The morph reads a point's normalized position along three
 * reference box edges and rescales each value into the U, V or W interval. It then evaluates the
 * surface point and normal at (U, V) and offsets by W along the normal.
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
    public class Component_MorphToSurfaceSpace : EH_Component
    {
        public Component_MorphToSurfaceSpace()
            : base("Surface Morph", "SrfMorph", "Morph geometry into surface UVW coordinates", "XForm", "Morph")
        {
        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Geometry to deform", false);
            pManager.Register_BoxParam("Reference", "R", "Reference box to map from", false);
            pManager.Register_SurfaceParam("Surface", "S", "Surface to map onto", false);
            pManager.Register_IntervalParam("U Domain", "U", "Surface space U extents", false);
            pManager.Register_IntervalParam("V Domain", "V", "Surface space V extents", false);
            pManager.Register_IntervalParam("W Domain", "W", "Surface space W extents", false);
        }
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Deformed geometry");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            IEH_GeometricGoo base_geometry;
            EH_Box reference;
            EH_Surface surface;
            EH_Interval surface_U, surface_V, surface_W;

            if (!iData.GetData(0, out base_geometry)) { return; }
            if (!iData.GetData(1, out reference)) { return; }
            if (!iData.GetData(2, out surface)) { return; }
            if (!iData.GetData(3, out surface_U)) { return; }
            if (!iData.GetData(4, out surface_V)) { return; }
            if (!iData.GetData(5, out surface_W)) { return; }

            if (!base_geometry.IsValid) { return; }
            if (!reference.IsValid) { return; }
            if (!surface.IsValid) { return; }
            if (!surface_U.IsValid) { return; }
            if (!surface_V.IsValid) { return; }
            if (!surface_W.IsValid) { return; }

            // A zero-length interval would send every point to the same U, V or W value and
            // flatten that direction. The test is an exact comparison with zero, so very short
            // intervals still pass.
            if (surface_U.Length() == 0)
            {
                this.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Surface space U extents cannot be zero");
                return;
            }
            if (surface_V.Length() == 0)
            {
                this.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Surface space V extents cannot be zero");
                return;
            }
            if (surface_W.Length() == 0)
            {
                this.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Surface space W extents cannot be zero");
                return;
            }

            // A zero volume means a collapsed reference edge, along which no usable normalized
            // parameter exists. Unlike Box Morph, this checks for exactly zero rather than using a
            // tolerance.
            if (reference.Volume == 0)
            {
                this.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Reference space volume cannot be zero");
                return;
            }

            SurfaceUVWSpaceMorph morph = new SurfaceUVWSpaceMorph(surface, reference, surface_U, surface_V, surface_W);
            morph.SetPreserveStructure(false);
            morph.SetQuickPreview(false);

            // As in the other morph components, Morph runs on a duplicate, and the duplicate is
            // kept when Morph returns null.
            IEH_GeometricGoo output = base_geometry.DuplicateGeometry();
            IEH_GeometricGoo output_morph = output.Morph(morph);

            if (output_morph != null) { output = output_morph; }
            iData.SetData(0, output);
        }

        /// <summary>
        /// Keeps the reference box only as three edge lines from corner A. It also holds the
        /// surface and the three target intervals, which every MorphPoint call reads and none
        /// changes.
        /// </summary>
        public class SurfaceUVWSpaceMorph : OnSpaceMorph 
        {
            protected IOnLine m_x;
            protected IOnLine m_y;
            protected IOnLine m_z;
            protected EH_Surface m_srf;
            protected EH_Interval m_u;
            protected EH_Interval m_v;
            protected EH_Interval m_w;

            public SurfaceUVWSpaceMorph(EH_Surface surface, EH_Box reference, EH_Interval u, EH_Interval v, EH_Interval w)
                : base()
            {
                // Each line starts at corner A, so a projected parameter of 0 means level with A.
                // A parameter of 1 means level with B, D or E respectively.
                m_x = new OnLine(reference.A, reference.B);
                m_y = new OnLine(reference.A, reference.D);
                m_z = new OnLine(reference.A, reference.E);
                m_srf = surface;
                m_u = u;
                m_v = v;
                m_w = w;
            }
            
            public override On3dPoint MorphPoint(IOn3dPoint point)
            {
                double U = 0.0;
                // Projecting onto the edge line gives a normalized coordinate. It stays within 0
                // to 1 for points inside a rectangular reference box and falls outside that range
                // for points beyond it.
                m_x.ClosestPointTo(point, ref U);

                double V = 0.0;
                m_y.ClosestPointTo(point, ref V);

                double W = 0.0;
                m_z.ClosestPointTo(point, ref W);

                // The normalized coordinate is mapped into each interval. For a U domain of 2 to
                // 6, a normalized value of 0.25 gives U = 3. W becomes a multiplier on the normal,
                // so a W domain of 0 to 5 places the box's top face at five normal lengths from
                // the surface.
                U = m_u.ParameterAt(U);
                V = m_v.ParameterAt(V);
                W = m_w.ParameterAt(W);

                // The point and the normal are both evaluated on m_srf.Surface at the same (U, V),
                // so the offset starts from the point it belongs to.
                On3dPoint bpoint = m_srf.Surface.PointAt(U, V);
                On3dVector bnormal = m_srf.Surface.NormalAt(U, V);

                // The offset is the normal scaled by W, so the distance from the surface equals W
                // only where the normal has unit length. A negative W places the point on the
                // opposite side of the surface.
                return bpoint + bnormal * W;
            }
        }

        public override System.Guid ComponentGuid
        {
            get { return new Guid("{5889B68F-FD88-4032-860F-869FB69654DD}"); }
        }

        public override System.Drawing.Bitmap Icon_24x24
        {
            get
            {
                return XformComponents.Properties.Resources.Default_24x24_SurfacUVMorph;
            }
        }
    }
}
