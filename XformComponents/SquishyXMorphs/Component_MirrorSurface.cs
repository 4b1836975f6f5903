/*
 * Reflects a copy of the input geometry in a freeform surface used as a curved mirror. For each
 * point, SurfaceMirrorSpaceMorph finds the closest point on the surface's brep. When the frame
 * flag is off, the point is reflected through that closest point. When the flag is set, the point
 * is reflected across the surface's tangent plane at that closest point. Points whose
 * closest-point search fails pass through unchanged, and if Morph returns null the unmorphed
 * duplicate is output.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper;
using Grasshopper.Kernel.Specialized;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;
using RMA.Rhino;

namespace SquishyXMorphs
{
    public class Component_MirrorSurface : EH_Component
    {
        public Component_MirrorSurface() :
            base("Mirror Surface", "Mirror", "Mirror geometry in a freeform surface.", "XForm", "Morph")
        { }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Geometry to mirror", false);
            pManager.Register_SurfaceParam("Surface", "S", "Mirror surface", false);
            // The default is true, so the tangent-plane mirror is used unless this input is set to
            // false.
            pManager.Register_BooleanParam("Frame", "F", "Mirror frame (if true, mirror behaviour extends beyond surface edge)", true, false);
        }
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_GeometryParam("Geometry", "G", "Mirrored geometry");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            IEH_GeometricGoo base_geometry = null;
            EH_Surface mirror = null;
            EH_Boolean frame = null;

            if (!iData.GetData(0, out base_geometry)) { return; }
            if (!iData.GetData(1, out mirror)) { return; }
            if (!iData.GetData(2, out frame)) { return; }

            if (!base_geometry.IsValid) { return; }
            if (!mirror.IsValid) { return; }

            IEH_GeometricGoo output = base_geometry.DuplicateGeometry();

            // frame.Value is passed in here without a validity check, unlike the geometry and
            // surface inputs.
            SurfaceMirrorSpaceMorph morph = new SurfaceMirrorSpaceMorph(mirror, frame.Value);
            morph.SetPreserveStructure(false);
            morph.SetQuickPreview(false);
            IEH_GeometricGoo output_morph = output.Morph(morph);

            if (output_morph != null) { output = output_morph; }

            iData.SetData(0, output);
        }

        /// <summary>
        /// Holds the mirror surface and the mode flag, both fixed at construction. Every point is
        /// handled on its own, so no state changes between MorphPoint calls.
        /// </summary>
        public class SurfaceMirrorSpaceMorph : OnSpaceMorph
        {
            protected EH_Surface m_mirror;
            protected bool       m_frame;

            public SurfaceMirrorSpaceMorph(EH_Surface mirror, bool frame)
                : base()
            {
                if (mirror == null) { throw new ArgumentNullException("Mirror cannot be a null reference"); }
                m_mirror = mirror;
                m_frame = frame;
            }

            public override On3dPoint MorphPoint(IOn3dPoint point)
            {
                OnCOMPONENT_INDEX index = new OnCOMPONENT_INDEX();
                On3dPoint p = new On3dPoint();
                double u = 0.0;
                double v = 0.0;
                // The brep query fills p with the closest point and also reports u and v. If the
                // query fails, the point is returned where it is.
                if (!RMA.Rhino.RhUtil.RhinoBrepClosestPoint(m_mirror.BRep, point, index, ref u, ref v, p))
                {
                    return new On3dPoint(point);
                }

                if (m_frame)
                {
                    // u and v are recomputed against m_mirror.Surface, so that FrameAt receives
                    // parameters from that surface and not the ones reported with the brep
                    // component.
                    if (!m_mirror.Surface.GetClosestPoint(p, ref u, ref v))
                    {
                        return new On3dPoint(point);
                    }

                    // The frame's z axis serves as the mirror plane normal, so the reflection is
                    // across the plane tangent at the closest point. For a point beyond the
                    // surface edge, the closest point sits on the border. The tangent plane there
                    // still gives a continuous mirror, which is the behaviour the Frame input
                    // describes.
                    OnPlane plane = m_mirror.FrameAt(u, v);

                    OnXform m = new OnXform();
                    m.Mirror(plane.origin, plane.zaxis);

                    On3dPoint mirror = new On3dPoint(point);
                    mirror.Transform(m);
                    return mirror;
                }
                else
                {
                    // This is a point reflection through the closest point. For point (0,0,5) with
                    // closest point (0,0,1), p - point is (0,0,-4) and the result is (0,0,-3).
                    // Beyond the surface edge, this reflects through the edge point rather than
                    // across a plane.
                    return p + (p - point);
                }
            }
        }

        public override System.Guid ComponentGuid
        {
            get { return new Guid("{6CE1AA3C-626B-4db7-8B5B-BF74C78F8C5E}"); }
        }

        public override System.Drawing.Bitmap Icon_24x24
        {
            get
            {
                return XformComponents.Properties.Resources.Default_24x24_SurfaceMirror;
            }
        }
    }
}
