/*
 * Applies a point reflection through a chosen point, combined with uniform scaling, to a copy of
 * one piece of geometry. SolveInstance reads the geometry, the mirror point and the factor, and
 * stops with no output if any of them is missing or invalid. It then builds one affine matrix and
 * applies it to a duplicate of the input, so the incoming goo is not passed to Transform itself.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper.GUI.HTML;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;
using Grasshopper.Display;

namespace LinearXForms
{
	public class Component_CameraObscura : Grasshopper.Kernel.EH_Component
	{
		public Component_CameraObscura()
			: base("Camera Obscura", "CO", "Camera Obscura (point mirror) transformation.", "XForm", "Morph")
		{ }

		#region inputs + outputs

		protected override void RegisterInputParams(EH_InputParamManager pManager)
		{
			pManager.Register_GeometryParam("Geometry", "G", "Base geometry", false);
			// Defaults to the world origin, so with no point supplied the reflection is through
			// the origin.
			pManager.Register_PointParam("Point", "P", "Mirror point", new On3dPoint(0.0, 0.0, 0.0), false);
			// A factor of 1.0 gives a pure point mirror; other values also scale distances from
			// the mirror point by that factor.
			pManager.Register_DoubleParam("Factor", "F", "Scaling factor", 1.0, false);
		}

		protected override void RegisterOutputParams(EH_OutputParamManager pManager)
		{
			pManager.Register_GeometryParam("Geometry", "G", "Mirrored geometry");
		}
		#endregion

		protected override void SolveInstance(EH_Component.EH_IndexList iData)
		{
			IEH_GeometricGoo gmain = null;
			EH_Point pt = null;
			EH_Number numscale = null;
			if (!iData.GetData<IEH_GeometricGoo>(0, out gmain)) return;
			if (!iData.GetData<EH_Point>(1, out pt)) return;
			if (!iData.GetData<EH_Number>(2, out numscale)) return;

			if (!gmain.IsValid) return;
			if (!pt.IsValid) return;
			if (!numscale.IsValid) return;

			IEH_GeometricGoo m = gmain.DuplicateGeometry();

			double scale = numscale.Value;
			IOn3dPoint pt_eval = pt.Point;
			// Maps x to -scale*x + (1+scale)*p, which keeps p fixed and flips and scales every
			// offset from it. For example, with scale 1, p=(1,0,0) and x=(3,0,0): -3 + 2*1 = -1,
			// so an offset of +2 becomes -2.
			OnXform xform = new OnXform(new double[16]{
				-scale,        0.0,   0.0,  (1.0 + scale) * pt_eval.x,             
				   0.0,  -scale,      0.0,  (1.0 + scale) * pt_eval.y,             
				   0.0,       0.0,  -scale,  (1.0 + scale) * pt_eval.z,             
				   0.0,       0.0,    0.0,                           1.0});

			// When Transform returns null, the duplicate m is output instead of a transformed
			// result.
			IEH_GeometricGoo m2 = m.Transform(xform);
			if (m2 == null) iData.SetData(0, m);
			else iData.SetData(0, m2);
		}

		#region ID
		public override Guid ComponentGuid
		{ get { return new Guid("{7EE33EDE-4CE1-482c-AB1A-EB7F9151FBC5}"); } }
		#endregion

		#region icon
		public override System.Drawing.Bitmap Icon_24x24
		{
			get { return XformComponents.Properties.Resources.Default_24x24_CameraObscura; }
		}
		#endregion
	}
}
