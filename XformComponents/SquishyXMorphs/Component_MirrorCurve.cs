/*
 * Reflects geometry through a freeform curve by sending each point to the closest point on the
 * curve and then the same distance beyond it. SolveInstance reads the geometry, the curve and the
 * tangent flag, and stops if any read fails or either item is invalid. It then builds a
 * CurveMirrorSpaceMorph and morphs a duplicate of the geometry. If Morph returns null, the
 * unmorphed duplicate is output instead.
 */
using System;
using System.Drawing;

// Rhino General
using RMA.OpenNURBS;

// GH API
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

namespace SquishyXMorphs
{
  public class Component_MirrorCurve : EH_Component
  {
    public Component_MirrorCurve()
      : base("Mirror Curve", 
      "Mirror", 
      "Mirror a shape in a freeform curve.",
      "XForm", "Morph")
    {
    }

    protected override void RegisterInputParams(EH_InputParamManager pManager)
    {
      pManager.Register_GeometryParam("Geometry", "G", "Geometry to mirror", false);
      pManager.Register_CurveParam("Curve", "C", "Mirror curve", false);
      pManager.Register_BooleanParam("Tangent", "T", "Mirror tangent (if true, mirror behaviour extends beyond curve ends)", true, false); 
    }

    protected override void RegisterOutputParams(EH_OutputParamManager pManager)
    {
      pManager.Register_GeometryParam("Geometry", "G", "Mirrored geometry");
    }

    protected override void SolveInstance(EH_IndexList iData)
    {
      IEH_GeometricGoo geometry;
      if (!iData.GetData(0, out geometry)) { return; }

      EH_Curve crv;
      if (!iData.GetData(1, out crv)) { return; }

      EH_Boolean tangent;
      if (!iData.GetData(2, out tangent)) { return; }

      if (!crv.IsValid)
        return;
      if (!geometry.IsValid)
        return;

      var morph = new CurveMirrorSpaceMorph(crv, tangent.Value);

      morph.SetPreserveStructure(false);
      morph.SetQuickPreview(false);

      // The morph is applied to the value returned by DuplicateGeometry, not to the input item
      // itself.
      IEH_GeometricGoo g = geometry.DuplicateGeometry();
      var morphed = g.Morph(morph);
      if (morphed != null)
        g = morphed;

      iData.SetData(0, g);
    }

    public class CurveMirrorSpaceMorph : OnSpaceMorph
    {
      protected EH_Curve m_mirror;
      protected bool m_tangent;

      public CurveMirrorSpaceMorph(EH_Curve mirror, bool tangent)
        : base()
      {
        if (null == mirror)
        {
          throw new ArgumentNullException("Mirror cannot be a null reference");
        }

        m_mirror = mirror;
        m_tangent = tangent;
      }

      /// <summary>
      /// Reflects the point through the closest curve point, or, with the tangent flag set, across
      /// the tangent line there. Example: the curve ends at the origin with tangent (1,0,0) and the
      /// point is (2,1,0), so the closest point is that end. Without the flag the result is
      /// (-2,-1,0); with it the projection is (2,0,0) and the result is (2,-1,0).
      /// </summary>
      public override On3dPoint MorphPoint(IOn3dPoint point)
      {
        double t = 0;

        if (!m_mirror.Curve.GetClosestPoint(point, ref t))
        {
          // If we can't return the corresponding pt, just return what you received 
          return new On3dPoint(point);
        }

        On3dPoint pt = m_mirror.Curve.PointAt(t);
        if (m_tangent)
        {
          On3dVector v = m_mirror.Curve.TangentAt(t);

          OnLine ln = new OnLine(pt, pt + v);
          pt = ln.ClosestPointTo(point);
          return pt + (pt - point);
        }
        else
        {
          return pt + (pt - point);
        }
      }
    }

    /// <summary>
    /// Returns the same fixed GUID on every call.
    /// </summary>
    public override Guid ComponentGuid
    {
      get { return new Guid("{9C9F8219-AE88-4d29-BA1B-3433ED713639}"); }
    }

    public override System.Drawing.Bitmap Icon_24x24
    {
      get { return XformComponents.Properties.Resources.Default_24x24_CurveMirror; }
    }
  }
}
