/*
 * Grasshopper parameter that stores twisted boxes, with interactive input for its persistent data.
 * Prompt_Singular collects eight corners by running a fresh getter for each pick. Prompt_Plural
 * repeats that until the user presses Enter and keeps the edges of finished boxes visible as
 * temporary curves meanwhile. The preview turns each stored box into a BRep.
 */
using System;
using System.Collections.Generic;

using Grasshopper.Kernel;
using Grasshopper.GUI.HTML;

using RMA.OpenNURBS;
using RMA.Rhino;

namespace SquishyXMorphs
{
	public class Parameter_TwistedBox : EH_PersistentGeometryParam<EH_TwistedBox>
	{
		public Parameter_TwistedBox()
			: base(new EH_InstanceDescription("Twisted Box", "TBox", "Represents a list of twisted box shapes", "Params", "Geometry"), false)
		{
		}

		#region icon
		public override System.Drawing.Bitmap Icon_24x24
		{
			get { return XformComponents.Properties.Resources.Default_24x24_TwistedBoxParam; }
		}
		#endregion
		/// <summary>
		/// Builds a new getter for each corner, passing the corners picked so far, and stops once
		/// eight exist.
		/// </summary>
		protected override IRhinoCommand.result Prompt_Singular(ref EH_TwistedBox value)
		{
			List<On3dPoint> pts = new List<On3dPoint>();
			do
			{
				EH_TwistedBoxGetter getter = new EH_TwistedBoxGetter(pts);
				IRhinoGet.result res = getter.GetPoint();
				switch (res)
				{
					case IRhinoGet.result.point:
						// Points holds the previous corners plus the picked one, so the list grows
						// by one per pass.
						pts = getter.Points;
						break;
					case IRhinoGet.result.nothing:
						// Enter at any stage abandons a partly picked box without changing value.
						return IRhinoCommand.result.nothing;
					default:
						return IRhinoCommand.result.cancel;
				}
			} while (pts.Count < 8);
			// Reuses an existing box when one was passed in, otherwise creates one.
			if (value == null) value = new EH_TwistedBox(pts);
			else value.Set(pts);
			return IRhinoCommand.result.success;
		}

		/// <summary>
		/// Leaves values untouched on cancel or when no box was completed; otherwise replaces its
		/// whole contents.
		/// </summary>
		protected override IRhinoCommand.result Prompt_Plural(List<EH_TwistedBox> values)
		{
			List<EH_TwistedBox> prompt_values = new List<EH_TwistedBox>();
			bool done = false;

			do
			{
				EH_TwistedBox value = null;
				switch (this.Prompt_Singular(ref value))
				{
					case IRhinoCommand.result.cancel:
						// Cancel discards every box picked in this session and removes their
						// temporary curves.
						if (Grasshopper.Plugin.EH_InstanceServer.ActiveConduit != null)
						{
							Grasshopper.Plugin.EH_InstanceServer.ActiveConduit.ClearTemporaryGeometry();
							Grasshopper.Plugin.EH_InstanceServer.RegenAll(true);
						}
						return IRhinoCommand.result.cancel;

					case IRhinoCommand.result.success:
						if (Grasshopper.Plugin.EH_InstanceServer.ActiveConduit != null)
						{
							// Adds the edges of each finished box as temporary curves, so earlier
							// boxes stay visible while later ones are picked.
							OnBrep brep = value.ToBRep();
							if (brep != null)
							{
								for (int i = 0; i < brep.m_E.Count(); i++)
									Grasshopper.Plugin.EH_InstanceServer.ActiveConduit.AddTempCurve(brep.m_E[i]);
								Grasshopper.Plugin.EH_InstanceServer.RegenAll(true);
							}
						}
						prompt_values.Add(value);
						break;

					// Enter, even partway through a box, ends the session.
					case IRhinoCommand.result.nothing:
						done = true;
						break;
				}
			} while (!done);

			if (Grasshopper.Plugin.EH_InstanceServer.ActiveConduit != null)
			{
				Grasshopper.Plugin.EH_InstanceServer.ActiveConduit.ClearTemporaryGeometry();
				Grasshopper.Plugin.EH_InstanceServer.RegenAll(true);
			}

			if (prompt_values.Count == 0)
				return IRhinoCommand.result.nothing;

			values.Clear();
			values.AddRange(prompt_values);
			return IRhinoCommand.result.success;
		}

		#region documentation
		protected override string HtmlHelp_Source()
		{
			EH_HtmlFormatter H = new EH_HtmlFormatter(this);
			H.Title = "Twisted Box Parameter";
			H.Description =
				"Represents a list of twisted boxes. Twisted boxes are primarily used in " +
				"deformation (morph) components where they define non-euclidian spaces. <BR><BR>" + Environment.NewLine +

				"Twisted Box parameters are capable of storing persistent data. You can set " +
				"the persistent records through the parameter menu.";
			H.ContactURI = "contact@xform-tools.example";
			H.AddRemark("A twisted box is defined by eight corner coordinates. When two or more of these " +
				"corners are (nearly) coincident, the box becomes degenerate, and the topology will lose " +
				"a number of vertices, edges and sometimes even faces. <BR>" + System.Environment.NewLine +
				"There is nothing intrinsically invalid about degerate boxes, but bear in mind that most " +
				"deformation specifications cannot properly deal with them.");
			H.AddRemark("When twisted boxes are transformed or deformed, the operation only affects the corner " +
				"coordinates. If you want to deform the actual geometry of the box (the edges and faces), " +
				"you have to convert the box to a BRep or Mesh first.");

			H.AddRemark("Twisted Box parameters accept data in multiple formats. When confronted " +
				"with any kind of non-box geometry, the world boundingbox of that geometry will be " +
				"used to instantiate a new Twisted Box. ");

			H.AddRemark("If confronted with uncastable data, the parameter will contain an error message " +
				"for each failed conversion");

			return H.HtmlFormat();
		}
		#endregion

		protected override Grasshopper.Display.IEH_ConduitBucket CreatePreviewBucket()
		{
			// Without data there is no preview; otherwise one BRep is produced per stored box.
			if (this.VolatileDataCount == 0) return null;
			List<OnBrep> breps = new List<OnBrep>();
			foreach (EH_TwistedBox box in m_VolatileData) breps.Add(box.ToBRep());
			return new Grasshopper.Display.EH_BRepBucket(this, breps);
		}

		public override Guid ComponentGuid
		{
			get { return new Guid("{6DB039C4-CAD1-4549-BD45-E31CB0F71692}"); }
		}
	}
}
