using System;
using System.Collections.Generic;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;
using RMA.Rhino;

namespace SquishyXMorphs
{
	/// <summary>
	/// A box given by eight free corners: the bottom face A (0,0,0), B (1,0,0), C (1,1,0),
	/// D (0,1,0), then the top face E (0,0,1), F (1,0,1), G (1,1,1), H (0,1,1). Box coordinates
	/// (u,v,w) map trilinearly between the corners. Transforms and morphs move only the corners.
	/// </summary>
	public class EH_TwistedBox : EH_GeometricGoo
	{
		#region members
		/// <summary>
		/// The eight corners in box order; a null entry leaves the box invalid.
		/// </summary>
		protected On3dPoint[] m_corners = new On3dPoint[8];
		#endregion

		#region constructors
		public EH_TwistedBox() { }
		public EH_TwistedBox(List<On3dPoint> corners) { Set(corners); }
		public EH_TwistedBox(EH_TwistedBox other)
		{
			if (other == null) return;
			for (int i = 0; i < 8; i++)
				if (other.m_corners[i] != null) m_corners[i] = new On3dPoint(other.m_corners[i]);
		}
		#endregion

		#region corners
		/// <summary>
		/// Sets the corners from the first (at most eight) points of the list.
		/// </summary>
		public void Set(List<On3dPoint> corners)
		{
			if (corners == null) return;
			for (int i = 0; i < 8 && i < corners.Count; i++)
				m_corners[i] = corners[i] == null ? null : new On3dPoint(corners[i]);
			ClearCaches();
		}
		/// <summary>
		/// Sets corner index (0..7, box order) to the given point.
		/// </summary>
		public void Corner(int index, On3dPoint pt)
		{
			m_corners[index] = pt;
			ClearCaches();
		}
		/// <summary>
		/// The point at box coordinates (u,v,w): bilinear on the bottom and top faces at (u,v), then
		/// linear between them at w. Coordinates outside 0..1 extrapolate.
		/// </summary>
		public On3dPoint PointAt(double u, double v, double w)
		{
			if (!IsValid) return null;
			double[] f = new double[8];
			f[0] = (1 - u) * (1 - v) * (1 - w);
			f[1] = u * (1 - v) * (1 - w);
			f[2] = u * v * (1 - w);
			f[3] = (1 - u) * v * (1 - w);
			f[4] = (1 - u) * (1 - v) * w;
			f[5] = u * (1 - v) * w;
			f[6] = u * v * w;
			f[7] = (1 - u) * v * w;
			double x = 0.0, y = 0.0, z = 0.0;
			for (int i = 0; i < 8; i++)
			{
				x += f[i] * m_corners[i].x;
				y += f[i] * m_corners[i].y;
				z += f[i] * m_corners[i].z;
			}
			return new On3dPoint(x, y, z);
		}
		/// <summary>
		/// A brep through the eight corners (bilinear faces), or null when the box is invalid.
		/// </summary>
		public OnBrep ToBRep()
		{
			if (!IsValid) return null;
			On3dPoint[] corners = new On3dPoint[8];
			for (int i = 0; i < 8; i++) corners[i] = new On3dPoint(m_corners[i]);
			return OnUtil.ON_BrepBox(corners);
		}
		#endregion

		#region IEH_Goo
		public override string TypeName
		{
			get { return "Twisted Box"; }
		}
		public override string TypeDescription
		{
			get { return "A box with eight free corners"; }
		}
		public override bool IsValid
		{
			get
			{
				foreach (On3dPoint pt in m_corners)
				{
					if (pt == null) return false;
					if (double.IsNaN(pt.x) || double.IsNaN(pt.y) || double.IsNaN(pt.z)) return false;
					if (double.IsInfinity(pt.x) || double.IsInfinity(pt.y) || double.IsInfinity(pt.z)) return false;
				}
				return true;
			}
		}
		public override bool IsGeometryLoaded
		{
			get { return IsValid; }
		}
		/// <summary>
		/// A twisted box is never referenced: it is loaded when valid (parameters drop what fails to load).
		/// </summary>
		public override bool LoadGeometry()
		{
			return IsValid;
		}
		public override IEH_GeometricGoo DuplicateGeometry()
		{
			return new EH_TwistedBox(this);
		}
		public override string ToString()
		{
			if (!IsValid) return "Invalid twisted box";
			return string.Format("Twisted Box ({0:0.###},{1:0.###},{2:0.###}) to ({3:0.###},{4:0.###},{5:0.###})",
				m_corners[0].x, m_corners[0].y, m_corners[0].z, m_corners[6].x, m_corners[6].y, m_corners[6].z);
		}
		#endregion

		#region geometry
		public override OnBoundingBox CalculateBoundingBox()
		{
			if (!IsValid) return null;
			On3dPoint min = new On3dPoint(m_corners[0]);
			On3dPoint max = new On3dPoint(m_corners[0]);
			foreach (On3dPoint pt in m_corners)
			{
				min = new On3dPoint(Math.Min(min.x, pt.x), Math.Min(min.y, pt.y), Math.Min(min.z, pt.z));
				max = new On3dPoint(Math.Max(max.x, pt.x), Math.Max(max.y, pt.y), Math.Max(max.z, pt.z));
			}
			return new OnBoundingBox(min, max);
		}
		public override IEH_GeometricGoo Transform(IOnXform xForm)
		{
			if (!IsValid) return null;
			foreach (On3dPoint pt in m_corners) pt.Transform(xForm);
			m_UUID = Guid.Empty;
			ClearCaches();
			return this;
		}
		public override IEH_GeometricGoo Morph(IOnSpaceMorph xMorph)
		{
			if (!IsValid) return null;
			for (int i = 0; i < 8; i++) m_corners[i] = xMorph.MorphPoint(m_corners[i]);
			m_UUID = Guid.Empty;
			ClearCaches();
			return this;
		}
		/// <summary>
		/// Bakes the box as a brep.
		/// </summary>
		public override IRhinoObject AddToDocument(MRhinoDoc iDoc, IRhinoObjectAttributes obj_att = null)
		{
			OnBrep brep = ToBRep();
			if (brep == null) return null;
			if (obj_att == null) obj_att = EH_ActiveObject.BakeGeometryDefaultAttributes();
			return iDoc.AddBrepObject(brep, obj_att);
		}
		#endregion

		#region casting
		/// <summary>
		/// Twisted boxes are copied, boxes give their corners, and any other geometry gives the
		/// corners of its world bounding box.
		/// </summary>
		public override bool CastFrom(object source)
		{
			if (source == null) return false;
			if (source is EH_TwistedBox)
			{
				EH_TwistedBox other = (EH_TwistedBox)source;
				if (!other.IsValid) return false;
				for (int i = 0; i < 8; i++) m_corners[i] = new On3dPoint(other.m_corners[i]);
				ClearCaches();
				return true;
			}
			if (source is EH_Box)
			{
				EH_Box box = (EH_Box)source;
				if (!box.LoadGeometry()) return false;
				Set(new List<On3dPoint> { box.A, box.B, box.C, box.D, box.E, box.F, box.G, box.H });
				return true;
			}
			IEH_GeometricGoo geometry = EH_DataConverter.ToGeometry(source);
			if (geometry == null) return false;
			OnBoundingBox bbox = geometry.Boundingbox;
			if (bbox == null) return false;
			double x0 = bbox.m_min.x, y0 = bbox.m_min.y, z0 = bbox.m_min.z;
			double x1 = bbox.m_max.x, y1 = bbox.m_max.y, z1 = bbox.m_max.z;
			Set(new List<On3dPoint> {
				new On3dPoint(x0, y0, z0), new On3dPoint(x1, y0, z0), new On3dPoint(x1, y1, z0), new On3dPoint(x0, y1, z0),
				new On3dPoint(x0, y0, z1), new On3dPoint(x1, y0, z1), new On3dPoint(x1, y1, z1), new On3dPoint(x0, y1, z1) });
			return true;
		}
		public override bool CastTo<T>(ref T target)
		{
			if (typeof(T).IsAssignableFrom(typeof(OnBrep)))
			{
				object brep = ToBRep();
				if (brep == null) return false;
				target = (T)brep;
				return true;
			}
			// Brep parameters take the box as brep goo (the parameter's help: convert to a BRep to
			// deform the box itself).
			if (typeof(T).IsAssignableFrom(typeof(EH_Brep)))
			{
				OnBrep brep = ToBRep();
				if (brep == null) return false;
				target = (T)(object)new EH_Brep(brep);
				return true;
			}
			return false;
		}
		#endregion

		#region IO
		/// <summary>
		/// A validity flag, then (for a valid box) the eight corners in box order.
		/// </summary>
		public override bool Write_WRM(Grasshopper.Archive.IEH_ArchiveWriter iWriter)
		{
			iWriter.WriteBoolean(IsValid);
			if (IsValid)
				foreach (On3dPoint pt in m_corners) iWriter.WriteOn3dPoint(pt);
			return true;
		}
		public override bool Read_WRM(Grasshopper.Archive.IEH_ArchiveReader iReader)
		{
			m_corners = new On3dPoint[8];
			ClearCaches();
			if (iReader.ReadBoolean())
				for (int i = 0; i < 8; i++) m_corners[i] = iReader.ReadOn3dPoint();
			return true;
		}
		public override bool Write(GH_IO.Serialization.GH_IWriter writer)
		{
			for (int i = 0; i < 8; i++)
				if (m_corners[i] != null)
					writer.SetPoint3D("Corner" + i, new GH_IO.Types.GH_Point3D(m_corners[i].x, m_corners[i].y, m_corners[i].z));
			return true;
		}
		public override bool Read(GH_IO.Serialization.GH_IReader reader)
		{
			m_corners = new On3dPoint[8];
			ClearCaches();
			for (int i = 0; i < 8; i++)
			{
				if (!reader.ItemExists("Corner" + i)) continue;
				GH_IO.Types.GH_Point3D pt = reader.GetPoint3D("Corner" + i);
				m_corners[i] = new On3dPoint(pt.x, pt.y, pt.z);
			}
			return true;
		}
		#endregion
	}
}
