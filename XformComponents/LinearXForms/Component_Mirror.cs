/*
 * Reflects a copy of one piece of geometry across a plane. SolveInstance reads the geometry and
 * the plane, and returns with no output if either is missing or invalid. It then builds a
 * reflection matrix from the plane and applies it to a duplicate of the input.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper.GUI.HTML;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;


namespace LinearXForms
{
	public class Component_Mirror : EH_Component
	{
		public Component_Mirror()
			: base("Mirror", "Mirror", "Mirror an object.", "XForm", "Euclidian")
		{ }

		#region inputs + outputs

		protected override void RegisterInputParams(EH_Component.EH_InputParamManager pManager)
		{
			pManager.Register_GeometryParam("Geometry", "G", "Base geometry", false);
			pManager.Register_PlaneParam("Plane", "P", "Mirror plane", false);
		}

		protected override void RegisterOutputParams(EH_Component.EH_OutputParamManager pManager)
		{
			pManager.Register_GeometryParam("Geometry", "G", "Mirrored geometry");
		}
		#endregion

		protected override void SolveInstance(EH_Component.EH_IndexList iData)
		{
			IEH_GeometricGoo gmain = null;
			EH_Plane plane = null;
			if (!iData.GetData<IEH_GeometricGoo>(0, out gmain)) return;
			if (!iData.GetData<EH_Plane>(1, out plane)) return;

			if (!gmain.IsValid) return;
			if (!plane.IsValid) return;

			IEH_GeometricGoo m = gmain.DuplicateGeometry();
			OnXform xform = new OnXform();
			OnPlane pln = (OnPlane)plane;
			// The plane's origin and z axis serve as the point on the mirror plane and its normal,
			// so the plane's x and y axes play no part.
			xform.Mirror(pln.origin, pln.zaxis);
			IEH_GeometricGoo m2 = m.Transform(xform);
			// When Transform returns null, the untransformed duplicate is output.
			if (m2 == null) iData.SetData(0, m);
			else iData.SetData(0, m2);
		}

		#region ID
		public override Guid ComponentGuid
		{ get { return new Guid("{A70BDAC1-1ED2-40d3-B687-3437BC150AF0}"); } }
		#endregion

		#region icon
		public override System.Drawing.Bitmap Icon_24x24
		{
			get { return XformComponents.Properties.Resources.Default_24x24_Mirror; }
		}
		#endregion
	}
}
