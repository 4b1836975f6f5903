/*
 * Interactive point picker for one corner of an eight-corner twisted box. Each instance is built
 * from the corners picked so far. Their count chooses the prompt, the base point and a set of
 * guide lines meant to help place the next corner, and the guide endpoints become snap points.
 * While the cursor moves, OnMouseMove stores the known corners plus the cursor position in m_pts.
 * DynamicDraw then shows the guides and every box edge whose two corners exist. A caller reads the
 * result through Points after GetPoint returns.
 */
using System;
using System.Collections.Generic;
using RMA.OpenNURBS;
using RMA.Rhino;

namespace SquishyXMorphs
{
	public class EH_TwistedBoxGetter : MRhinoGetPoint
	{
		#region members
		/// <summary>
		/// The caller's list, kept as given; it is only read, never added to.
		/// </summary>
		protected List<On3dPoint> m_original_pts;
		/// <summary>
		/// Known corners plus the cursor point, rebuilt on every mouse move; it is only assigned in
		/// OnMouseMove.
		/// </summary>
		protected List<On3dPoint> m_pts;

		/// <summary>
		/// A guide segment A–B, with L0 and L1 extending it by half its length at each end.
		/// </summary>
		protected class EH_TwistedBoxGetterGuide
		{
			public On3dPoint A, B;
			public On3dPoint L0, L1;

			public EH_TwistedBoxGetterGuide(IOn3dPoint pt_A, IOn3dPoint pt_B)
			{
				OnLine line = new OnLine(pt_A, pt_B);
				A = new On3dPoint(line.from);
				B = new On3dPoint(line.to);
				OnXform xform = new OnXform();
				// Scaling by 2 about the midpoint moves each end outward by half the segment. For
				// example, A=(0,0,0) and B=(2,0,0) give L0=(-1,0,0) and L1=(3,0,0).
				xform.Scale(line.PointAt(0.5), 2.0);
				line.Transform(xform);
				L0 = new On3dPoint(line.from);
				L1 = new On3dPoint(line.to);
			}

			/// <summary>
			/// Builds a guide through anchor along the normal of a plane fitted to the points. It
			/// returns null when the fit returns -1, so callers must tolerate null guides.
			/// </summary>
			public static EH_TwistedBoxGetterGuide PerpGuide(On3dPoint anchor, params On3dPoint[] points)
			{
				On3dPointArray pts = new On3dPointArray();
				foreach (On3dPoint pt in points) pts.Append(pt);
				OnPlane fitplane = new OnPlane();
				OnBoundingBox fit_bbox = new OnBoundingBox();
				if (RhUtil.RhinoFitPlaneToPoints(pts, ref fitplane, ref fit_bbox) == -1)
				{
					return null;
				}
				// The half-length is the largest coordinate of the fit's bounding-box diagonal.
				double modulus = fit_bbox.Diagonal().MaximumCoordinate();
				return new EH_TwistedBoxGetterGuide(
					anchor - fitplane.zaxis * modulus,
					anchor + fitplane.zaxis * modulus);
			}

			/// <summary>
			/// Builds a guide starting at seg1, perpendicular both to the segment seg0–seg1 and to
			/// a plane axis, with the same length as the segment.
			/// </summary>
			public static EH_TwistedBoxGetterGuide OrthoGuide(On3dPoint seg0, On3dPoint seg1, IOnPlane plane)
			{
				if (plane == null) plane = OnPlane.World_xy;
				On3dVector axedir = seg0 - seg1;
				IOn3dVector plnaxis = plane.zaxis;
				// When the segment lies along the plane normal, the cross product with it would be
				// degenerate, so the plane x axis is used instead.
				if (axedir.IsParallelTo(plnaxis, 0.0001) != 0) plnaxis = plane.xaxis;
				On3dVector tangent = OnUtil.ON_CrossProduct(axedir, plnaxis);
				tangent.Unitize();
				tangent = tangent * axedir.Length();
				return new EH_TwistedBoxGetterGuide(seg1, seg1 + tangent);
			}

			public static EH_TwistedBoxGetterGuide TangentGuide(On3dPoint anchor, On3dVector tangent)
			{
				return new EH_TwistedBoxGetterGuide(anchor, anchor + tangent);
			}
		}

		protected List<EH_TwistedBoxGetterGuide> m_guides = new List<EH_TwistedBoxGetterGuide>();
		#endregion

		public EH_TwistedBoxGetter(List<On3dPoint> corners)
		{
			m_original_pts = corners;

			// Falls back to world XY when the active view's construction plane cannot be read; any
			// exception from that lookup is ignored.
			OnPlane plane = new OnPlane(OnPlane.World_xy);
			try
			{ plane = new OnPlane(RhUtil.RhinoApp().ActiveView().ActiveViewport().ConstructionPlane().m_plane); }
			catch
			{ }

			switch (m_original_pts.Count)
			{
				#region set guides

				case 0:
					SetCommandPrompt("First corner of twisted box (-x, -y, -z)");
					break;

				case 1:
					SetCommandPrompt("Second corner of twisted box (+x, -y, -z)");
					SetBasePoint(m_original_pts[0]);
					// Three guides of length 20, centred on the first corner, along the plane's x,
					// y and z axes.
					m_guides.Add(EH_TwistedBoxGetterGuide.TangentGuide(corners[0] - plane.xaxis * 10.0, plane.xaxis * 20.0));
					m_guides.Add(EH_TwistedBoxGetterGuide.TangentGuide(corners[0] - plane.yaxis * 10.0, plane.yaxis * 20.0));
					m_guides.Add(EH_TwistedBoxGetterGuide.TangentGuide(corners[0] - plane.zaxis * 10.0, plane.zaxis * 20.0));
					break;

				case 2:
					SetCommandPrompt("Third corner of twisted box (+x, +y, -z)");
					SetBasePoint(m_original_pts[1]);
					// Offers a direction perpendicular to the first edge within the plane, for the
					// third corner.
					m_guides.Add(EH_TwistedBoxGetterGuide.OrthoGuide(corners[0], corners[1], plane));
					break;

				case 3:
					SetCommandPrompt("Fourth corner of twisted box (-x, +y, -z)");
					SetBasePoint(m_original_pts[2]);
					m_guides.Add(EH_TwistedBoxGetterGuide.OrthoGuide(corners[1], corners[2], plane));
					// A guide from corner 0 parallel to edge 1→2, pointing toward where corner 3
					// would close a parallelogram.
					m_guides.Add(EH_TwistedBoxGetterGuide.TangentGuide(corners[0], corners[2] - corners[1]));
					break;

				case 4:
					SetCommandPrompt("Fifth corner of twisted box (-x, -y, +z)");
					SetBasePoint(m_original_pts[0]);
					// Average of the two bottom edges at corner 0. For example, lengths 4 and 6
					// give 5, so the second guide runs from corner0-5z to corner0+5z.
					double planar_length =
						0.5 * ((corners[0].DistanceTo(corners[1]) + corners[0].DistanceTo(corners[3])));
					m_guides.Add(EH_TwistedBoxGetterGuide.PerpGuide(corners[0], corners[0], corners[1], corners[2], corners[3]));
					m_guides.Add(EH_TwistedBoxGetterGuide.TangentGuide(
						corners[0] - plane.zaxis * planar_length,
						plane.zaxis * (2.0 * planar_length)));
					break;

				case 5:
					SetCommandPrompt("Sixth corner of twisted box (+x, -y, +z)");
					SetBasePoint(m_original_pts[4]);
					// The two guides run parallel to bottom edge 0→1 from corner 4 and parallel to
					// vertical 0→4 from corner 1; they meet where a parallelogram would place
					// corner 5.
					m_guides.Add(EH_TwistedBoxGetterGuide.TangentGuide(corners[4], corners[1] - corners[0]));
					m_guides.Add(EH_TwistedBoxGetterGuide.TangentGuide(corners[1], corners[4] - corners[0]));
					break;

				case 6:
					SetCommandPrompt("Seventh corner of twisted box (+x, +y, +z)");
					SetBasePoint(m_original_pts[5]);
					m_guides.Add(EH_TwistedBoxGetterGuide.OrthoGuide(corners[4], corners[5], plane));
					m_guides.Add(EH_TwistedBoxGetterGuide.TangentGuide(corners[2], corners[5] - corners[1]));
					break;

				case 7:
					SetCommandPrompt("Last corner of twisted box (-x, +y, +z)");
					SetBasePoint(m_original_pts[6]);
					m_guides.Add(EH_TwistedBoxGetterGuide.OrthoGuide(corners[5], corners[6], plane));
					m_guides.Add(EH_TwistedBoxGetterGuide.TangentGuide(corners[3], corners[6] - corners[2]));
					m_guides.Add(EH_TwistedBoxGetterGuide.TangentGuide(corners[4], corners[3] - corners[0]));
					break;

				// Reached once all eight corners already exist.
				default:
					SetCommandPrompt("Invalid getter operation...");
					break;

				#endregion
			}
			// Lets the user press Enter without picking; the caller treats that result as a
			// request to stop.
			AcceptNothing(true);

			if (m_original_pts.Count > 0)
			{
				foreach (On3dPoint pt in m_original_pts) AddSnapPoint(pt);
			}

			foreach (EH_TwistedBoxGetterGuide guide in m_guides)
			{
				// Skips a guide whose PerpGuide fit failed.
				if (guide == null) continue;
				AddSnapPoint(guide.A);
				AddSnapPoint(guide.B);
			}
		}

		public List<On3dPoint> Points
		{ get { return m_pts; } }

		public override void OnMouseMove(MRhinoViewport vp, uint nFlags, IOn3dPoint point, System.Drawing.Point view_wnd_point)
		{
			// The new list is copied from the known corners, so the caller's list stays unchanged;
			// the cursor position becomes the candidate next corner.
			base.OnMouseMove(vp, nFlags, point, view_wnd_point);

			m_pts = new List<On3dPoint>();
			m_pts.AddRange(m_original_pts);
			m_pts.Add(new On3dPoint(point));
		}

		public override void DynamicDraw(IntPtr hdc, MRhinoViewport viewport, IOn3dPoint pt)
		{
			OnColor old_color = viewport.DrawColor();
			// Guides and picked corners are drawn in blue; the original colour is restored before
			// the box edges are drawn.
			viewport.SetDrawColor(new OnColor(0, 0, 200));
			foreach (EH_TwistedBoxGetterGuide guide in m_guides)
			{
				if (guide == null) continue;
				viewport.DrawLine(guide.L0, guide.A);
				viewport.DrawLine(guide.L1, guide.B);
				viewport.DrawDottedLine(guide.A, guide.B);
				viewport.DrawPoint(guide.A);
				viewport.DrawPoint(guide.B);
			}

			foreach (On3dPoint temp_pt in m_original_pts) viewport.DrawPoint(temp_pt);

			viewport.SetDrawColor(old_color);

			// Corners 0–3 form the bottom loop and 4–7 the top one, with i joined to i+4. Each
			// edge appears as soon as both of its corners exist, the cursor counting as the newest
			// corner.
			if (m_pts.Count >= 2) viewport.DrawLine(m_pts[0], m_pts[1]);
			if (m_pts.Count >= 3) viewport.DrawLine(m_pts[1], m_pts[2]);
			if (m_pts.Count >= 4) viewport.DrawLine(m_pts[2], m_pts[3]);
			if (m_pts.Count >= 4) viewport.DrawLine(m_pts[0], m_pts[3]);

			if (m_pts.Count >= 5) viewport.DrawLine(m_pts[0], m_pts[4]);
			if (m_pts.Count >= 6) viewport.DrawLine(m_pts[4], m_pts[5]);
			if (m_pts.Count >= 6) viewport.DrawLine(m_pts[1], m_pts[5]);
			if (m_pts.Count >= 7) viewport.DrawLine(m_pts[5], m_pts[6]);
			if (m_pts.Count >= 7) viewport.DrawLine(m_pts[2], m_pts[6]);
			if (m_pts.Count >= 8) viewport.DrawLine(m_pts[6], m_pts[7]);
			if (m_pts.Count >= 8) viewport.DrawLine(m_pts[3], m_pts[7]);
			if (m_pts.Count >= 8) viewport.DrawLine(m_pts[4], m_pts[7]);

			base.DynamicDraw(hdc, viewport, pt);
		}
	}
}
