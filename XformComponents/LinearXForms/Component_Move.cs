/*
 * Moves geometry along a vector as a Grasshopper component: it registers a geometry input and a
 * vector input plus one geometry output, and SolveInstance reads both inputs by index, stops on
 * any missing or invalid one, then translates a duplicate and sets it as the output.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper.GUI.HTML;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;

namespace LinearXForms
{
	public class Component_Move : EH_Component
	{
		public Component_Move()
			: base("Move", "Move", "Translate (move) an object along a vector.", "XForm", "Euclidian")
		{ }

		#region inputs + outputs

		protected override void RegisterInputParams(EH_Component.EH_InputParamManager pManager)
		{
			pManager.Register_GeometryParam("Geometry", "G", "Base geometry", false);
			pManager.Register_VectorParam("Translation", "T", "Translation vector", false);
		}

		protected override void RegisterOutputParams(EH_Component.EH_OutputParamManager pManager)
		{
			pManager.Register_GeometryParam("Geometry", "G", "Translated geometry");
		}
		#endregion

		/// <summary>
		/// Output is a translated duplicate, so the input geometry is not altered. Invalid or
		/// missing inputs leave no output.
		/// </summary>
		protected override void SolveInstance(EH_Component.EH_IndexList iData)
		{
			IEH_GeometricGoo gmain = null;
			// Input indices 0 and 1 follow the order in which RegisterInputParams registers the
			// geometry and translation inputs.
			EH_Vector trans = null;
			if (!iData.GetData<IEH_GeometricGoo>(0, out gmain)) return;
			if (!iData.GetData<EH_Vector>(1, out trans)) return;

			if (!gmain.IsValid) return;
			if (!trans.IsValid) return;

			// Translate is applied to the duplicate itself.
			IEH_GeometricGoo m = gmain.DuplicateGeometry();
			m.Translate(trans);
			iData.SetData(0, m);
		}

		#region ID
		/// <summary>
		/// A fixed value; each get builds the same Guid from the constant string.
		/// </summary>
		public override Guid ComponentGuid
		{ get { return new Guid("{B40F28A2-BA30-4ac2-AFE5-A6ECE7F985FC}"); } }
		#endregion

		#region icon
		public override System.Drawing.Bitmap Icon_24x24
		{
			// The icon comes from the project's resource bitmaps.
			get { return XformComponents.Properties.Resources.Default_24x24_Move; }
		}
		#endregion
	}
}
