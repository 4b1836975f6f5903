// Stand-in for the CAD host SDK's geometry library (RMA.OpenNURBS): boundary representations.
// Written from the plug-in's call sites. The breps made here are the simple ones the plug-in builds: untrimmed
// faces on whole surfaces (from a surface, from a box), with their edges (shared where faces meet), vertices,
// loops and trims, bounding box, grid meshes, area and volume by integration over the faces.
using System;
using System.Collections.Generic;

namespace RMA.OpenNURBS
{
  // ---------------------------------------------------------------- components
  public abstract partial class IOnBrepFace : OnSurface
  {
    internal OnBrep m_brep;
    internal int m_si;
    public int m_face_index = -1;
    public bool m_bRev;
    internal OnSurface S { get { return m_brep.m_S[m_si]; } }

    public IOnBrep Brep() { return m_brep; }
    internal override void Dom(int dir, out double t0, out double t1) { S.Dom(dir, out t0, out t1); }
    internal override GV[] Ev(double u, double v, int nd) { return S.Ev(u, v, nd); }
    internal override OnNurbsSurface ToNurbs() { return S.ToNurbs(); }
    internal override List<double> Breaks(int dir) { return S.Breaks(dir); }
    internal override IEnumerable<GV> Hull() { return S.Hull(); }
    public override bool IsValid() { return m_brep != null && m_si >= 0 && m_si < m_brep.m_S.Count() && S.IsValid(); }
    public override OnSurface DuplicateSurface() { return S.DuplicateSurface(); }
    public override OnCurve IsoCurve(int dir, double c) { return S.IsoCurve(dir, c); }
    internal override OnSurface Part(int dir, double t0, double t1) { return S.Part(dir, t0, t1); }
    public override bool Transform(IOnXform xform) { return S.Transform(xform); }
    internal override bool SetDomain(int dir, double t0, double t1)
    {
      if (!S.SetDomain(dir, t0, t1)) return false;
      m_brep.RebuildEdges((OnBrepFace)this, 0, true, true);
      return true;
    }
    public override bool IsDeformable() { return S.IsDeformable(); }
  }

  public partial class OnBrepFace : IOnBrepFace
  {
    internal OnBrepFace() { }
    /// <summary>A one-face brep copy of this face, returned as its face.</summary>
    public OnBrepFace Duplicate()
    {
      OnBrep b = m_brep == null ? null : m_brep.DuplicateFace(m_face_index, false);
      return b == null ? null : b.m_F[0];
    }
    public bool ChangeSurface(int si)
    {
      if (m_brep == null || si < 0 || si >= m_brep.m_S.Count()) return false;
      m_si = si;
      return true;
    }
  }

  public abstract partial class IOnBrepEdge : OnCurve
  {
    internal OnBrep m_brep;
    internal OnCurve C { get { return m_brep.m_C3[m_c3i]; } }
    public int m_edge_index = -1;
    public int m_c3i = -1;
    internal int[] m_vi = { -1, -1 };
    public OnTable<int> m_ti = new OnTable<int>();

    internal override void Dom(out double t0, out double t1) { C.Dom(out t0, out t1); }
    internal override GV[] Ev(double t, int nd) { return C.Ev(t, nd); }
    internal override OnNurbsCurve ToNurbs() { return C.ToNurbs(); }
    internal override List<double> Breaks(bool all) { return C.Breaks(all); }
    internal override IEnumerable<GV> Hull() { return C.Hull(); }
    public override bool IsValid() { return m_brep != null && m_c3i >= 0 && C.IsValid(); }
    public override int IsPolyline() { return C.IsPolyline(); }
    public override OnCurve DuplicateCurve() { return m_c3i < 0 ? null : C.DuplicateCurve(); }
    public override bool Transform(IOnXform xform) { return C.Transform(xform); }
    public override void Reverse() { C.Reverse(); }
    public override bool SetDomain(double t0, double t1) { return C.SetDomain(t0, t1); }
  }

  public partial class OnBrepEdge : IOnBrepEdge
  {
    internal OnBrepEdge() { }
  }

  public partial class OnBrepVertex
  {
    internal On3dPoint point = new On3dPoint();
    internal int m_vertex_index = -1;
    public On3dPoint Point() { return new On3dPoint(point); }
    public OnBrepVertex Duplicate() { OnBrepVertex v = new OnBrepVertex(); v.point = new On3dPoint(point); v.m_vertex_index = m_vertex_index; return v; }
  }

  public partial class OnBrepTrim
  {
    internal OnBrep m_brep;
    internal int m_trim_index, m_ei = -1, m_li = -1;
    public bool m_bRev3d;
    public OnBrepFace Face() { return m_brep.m_F[m_brep.m_L[m_li].m_fi]; }
  }

  public partial class OnBrepLoop
  {
    internal int m_loop_index, m_fi;
    internal OnTable<int> m_ti = new OnTable<int>();
  }

  // ---------------------------------------------------------------- brep
  public abstract partial class IOnBrep : IOnGeometry
  {
    public OnTable<OnSurface> m_S = new OnTable<OnSurface>();
    internal OnTable<OnCurve> m_C3 = new OnTable<OnCurve>();
    public OnTable<OnBrepFace> m_F = new OnTable<OnBrepFace>();
    public OnTable<OnBrepEdge> m_E = new OnTable<OnBrepEdge>();
    public OnTable<OnBrepVertex> m_V = new OnTable<OnBrepVertex>();
    public OnTable<OnBrepLoop> m_L = new OnTable<OnBrepLoop>();
    public OnTable<OnBrepTrim> m_T = new OnTable<OnBrepTrim>();

    public OnBrepFace Face(int face_index) { return face_index >= 0 && face_index < m_F.Count() ? m_F[face_index] : null; }
    /// <summary>
    /// Only the face count is checked in this stub; OpenNURBS also checks that the edges, trims,
    /// loops and vertices refer to one another consistently.
    /// </summary>
    public bool IsValidTopology() { return m_F.Count() > 0; }
    public bool IsValidGeometry() { foreach (OnBrepFace f in m_F) if (!f.IsValid()) return false; return m_F.Count() > 0; }
    public bool IsValid() { return IsValidTopology() && IsValidGeometry(); }
    public bool IsSurface() { return m_F.Count() == 1; }
    /// <summary>
    /// Only the index is checked in this stub; OpenNURBS also tests that the face is untrimmed.
    /// </summary>
    public bool FaceIsSurface(int face_index) { return face_index >= 0 && face_index < m_F.Count(); }
    public bool IsManifold() { foreach (OnBrepEdge e in m_E) if (e.m_ti.Count() > 2) return false; return true; }
    /// <summary>
    /// In this stub it is enough that every edge has exactly two trims; OpenNURBS also requires the
    /// faces to be consistently oriented.
    /// </summary>
    public bool IsSolid() { if (m_E.Count() == 0) return false; foreach (OnBrepEdge e in m_E) if (e.m_ti.Count() != 2) return false; return true; }

    /// <summary>
    /// The box holds only points sampled on each face, so a face that bulges between samples can
    /// stick out of it, and GetTightBoundingBox returns the same box; in OpenNURBS the bounding box
    /// contains the whole brep.
    /// </summary>
    public override OnBoundingBox BoundingBox()
    {
      List<GV> l = new List<GV>();
      foreach (OnBrepFace f in m_F) foreach (double a in f.Samples(0, 8)) foreach (double b in f.Samples(1, 8)) l.Add(f.Ev(a, b, 0)[0]);
      return G.Box(l);
    }
    public bool GetBoundingBox(OnBoundingBox bbox) { G.CopyBox(BoundingBox(), bbox); return m_F.Count() > 0; }
    public bool GetTightBoundingBox(OnBoundingBox bbox) { return GetBoundingBox(bbox); }
    public void ClearBoundingBox() { }
    /// <summary>
    /// A brep with one face reports surface_object in this stub, whereas OpenNURBS reports
    /// brep_object for any number of faces.
    /// </summary>
    public override IOn.object_type ObjectType() { return m_F.Count() == 1 ? IOn.object_type.surface_object : IOn.object_type.brep_object; }

    /// <summary>One grid mesh per face (the faces are untrimmed).</summary>
    public bool CreateMesh(IOnMeshParameters mp, ref OnMesh[] meshes)
    {
      List<OnMesh> list = new List<OnMesh>();
      // Of the mesh parameters, only m_grid_min_count is read. For example, a count of 10 gives
      // ceil(sqrt 10) = 4 samples per direction, and no count gives 4. OpenNURBS also applies the
      // tolerance, angle and edge-length settings.
      int n = mp != null && mp.m_grid_min_count > 0 ? Math.Max(2, (int)Math.Ceiling(Math.Sqrt(mp.m_grid_min_count))) : 4;
      foreach (OnBrepFace f in m_F)
      {
        List<double> us = f.Samples(0, n), vs = f.Samples(1, n);
        OnMesh m = new OnMesh();
        for (int i = 0; i < us.Count; i++) for (int j = 0; j < vs.Count; j++) m.SetVertex(i * vs.Count + j, f.PointAt(us[i], vs[j]));
        int k = 0;
        for (int i = 0; i + 1 < us.Count; i++)
          for (int j = 0; j + 1 < vs.Count; j++)
          {
            int a = i * vs.Count + j, b = (i + 1) * vs.Count + j;
            if (f.m_bRev) m.SetQuad(k++, a, a + 1, b + 1, b); else m.SetQuad(k++, a, b, b + 1, a + 1);
          }
        m.ComputeVertexNormals();
        list.Add(m);
      }
      meshes = list.Count > 0 ? list.ToArray() : null;
      return meshes != null;
    }

    /// <summary>Sum over faces of Gauss quadrature on each span pair of fn(P, Su x Sv oriented).</summary>
    internal void Integrate(Action<GV, GV, double> fn)
    {
      foreach (OnBrepFace f in m_F)
      {
        List<double> us = f.Samples(0, 2), vs = f.Samples(1, 2);
        for (int i = 0; i + 1 < us.Count; i++)
          for (int j = 0; j + 1 < vs.Count; j++)
          {
            double ru = 0.5 * (us[i + 1] - us[i]), cu = 0.5 * (us[i + 1] + us[i]), rv = 0.5 * (vs[j + 1] - vs[j]), cv = 0.5 * (vs[j + 1] + vs[j]);
            for (int a = 0; a < 8; a++)
              for (int b = 0; b < 8; b++)
              {
                GV[] e = f.Ev(cu + ru * G.GX[a], cv + rv * G.GX[b], 1);
                GV n = GV.Cross(e[1], e[2]);
                if (f.m_bRev) n = -n;
                fn(e[0], n, G.GW[a] * G.GW[b] * ru * rv);
              }
          }
      }
    }
  }

  public partial class OnBrep : IOnBrep
  {
    public OnBrep() { }
    public OnBrep(IOnBrep src) { if (src != null) CopyFrom(src); }

    internal void CopyFrom(IOnBrep src)
    {
      OnBrep b = new OnBrep();
      foreach (OnSurface s in src.m_S) b.m_S.Append(s.DuplicateSurface());
      foreach (OnBrepFace f in src.m_F) b.AddFace(f.m_si, f.m_bRev);
      m_S = b.m_S; m_C3 = b.m_C3; m_F = b.m_F; m_E = b.m_E; m_V = b.m_V; m_L = b.m_L; m_T = b.m_T;
      foreach (OnBrepFace f in m_F) f.m_brep = this;
      foreach (OnBrepEdge e in m_E) e.m_brep = this;
      foreach (OnBrepTrim t in m_T) t.m_brep = this;
    }

    public OnBrep Duplicate() { return new OnBrep(this); }

    internal static OnBrep FromSurface(OnSurface s)
    {
      OnBrep b = new OnBrep();
      b.AddFace(b.AddSurface(s), false);
      return b;
    }

    /// <summary>Box from 8 corners: bottom 0-3 counter-clockwise, top 4-7 above them. Faces are bilinear patches, normals outward.</summary>
    internal static OnBrep FromBox(On3dPoint[] c)
    {
      int[][] quads = { new[] { 0, 1, 2, 3 }, new[] { 4, 5, 6, 7 }, new[] { 0, 1, 5, 4 }, new[] { 1, 2, 6, 5 }, new[] { 2, 3, 7, 6 }, new[] { 3, 0, 4, 7 } };
      GV mid = new GV();
      for (int i = 0; i < 8; i++) mid = mid + GV.Of(c[i]) * 0.125;
      OnBrep b = new OnBrep();
      foreach (int[] q in quads)
      {
        OnNurbsSurface s = new OnNurbsSurface();
        s.Create(2, 2, 2, 2);
        s.SetCVPoint(0, 0, GV.Of(c[q[0]]), 1); s.SetCVPoint(1, 0, GV.Of(c[q[1]]), 1);
        s.SetCVPoint(0, 1, GV.Of(c[q[3]]), 1); s.SetCVPoint(1, 1, GV.Of(c[q[2]]), 1);
        s.m_knot[0] = new double[] { 0, 1 }; s.m_knot[1] = new double[] { 0, 1 };
        GV p = s.Ev(0.5, 0.5, 0)[0];
        bool rev = GV.Dot(s.Normal(0.5, 0.5), p - mid) < 0;
        b.AddFace(b.AddSurface(s), rev);
      }
      return b;
    }

    public int AddSurface(OnSurface surface)
    {
      if (surface == null) return -1;
      m_S.Append(surface);
      return m_S.Count() - 1;
    }

    /// <summary>A face on surface si with one loop of up to four trims; edges and vertices are shared with
    /// existing ones that match.</summary>
    internal OnBrepFace AddFace(int si, bool bRev)
    {
      OnBrepFace f = new OnBrepFace { m_brep = this, m_si = si, m_bRev = bRev, m_face_index = m_F.Count() };
      m_F.Append(f);
      OnBrepLoop loop = new OnBrepLoop { m_loop_index = m_L.Count(), m_fi = f.m_face_index };
      m_L.Append(loop);
      BuildLoop(f, loop);
      return f;
    }

    void BuildLoop(OnBrepFace f, OnBrepLoop loop)
    {
      OnSurface s = f.S;
      double u0 = s.Lo(0), u1 = s.Hi(0), v0 = s.Lo(1), v1 = s.Hi(1);
      // south, east, north, west; north and west run against their iso-curve direction
      object[][] sides = { new object[] { 0, v0, false }, new object[] { 1, u1, false }, new object[] { 0, v1, true }, new object[] { 1, u0, true } };
      for (int k = 0; k < 4; k++)
      {
        if (s.IsSingular(k)) continue;
        int dir = (int)sides[k][0];
        OnCurve c = s.IsoCurve(dir, (double)sides[k][1]);
        if (c == null) continue;
        bool rev3d;
        OnBrepEdge e = FindOrAddEdge(c, out rev3d);
        OnBrepTrim t = new OnBrepTrim { m_brep = this, m_trim_index = m_T.Count(), m_ei = e.m_edge_index, m_li = loop.m_loop_index, m_bRev3d = rev3d ^ (bool)sides[k][2] };
        m_T.Append(t);
        e.m_ti.Append(t.m_trim_index);
        loop.m_ti.Append(t.m_trim_index);
      }
    }

    OnBrepEdge FindOrAddEdge(OnCurve c, out bool reversed)
    {
      GV a = c.Ev(c.T0, 0)[0], b = c.Ev(c.T1, 0)[0], m = c.Ev(0.5 * (c.T0 + c.T1), 0)[0];
      double tol = 1e-9 * Math.Max(1.0, c.Scale());
      foreach (OnBrepEdge e in m_E)
      {
        GV ea = e.Ev(e.T0, 0)[0], eb = e.Ev(e.T1, 0)[0];
        double t = 0;
        bool same = GV.Dist(ea, a) < tol && GV.Dist(eb, b) < tol, rev = GV.Dist(ea, b) < tol && GV.Dist(eb, a) < tol;
        if ((same || rev) && e.GetClosestPoint(m.Pt(), ref t) && GV.Dist(e.Ev(t, 0)[0], m) < tol) { reversed = rev && !same; return e; }
      }
      m_C3.Append(c);
      OnBrepEdge ne = new OnBrepEdge { m_brep = this, m_c3i = m_C3.Count() - 1, m_edge_index = m_E.Count() };
      ne.m_vi[0] = Vertex(a); ne.m_vi[1] = Vertex(b);
      m_E.Append(ne);
      reversed = false;
      return ne;
    }

    int Vertex(GV p)
    {
      foreach (OnBrepVertex v in m_V) if (GV.Dist(GV.Of(v.point), p) < 1e-9 * Math.Max(1.0, p.Length)) return v.m_vertex_index;
      m_V.Append(new OnBrepVertex { point = p.Pt(), m_vertex_index = m_V.Count() });
      return m_V.Count() - 1;
    }

    /// <summary>Rebuilds every edge, trim, loop and vertex from the faces' surfaces.</summary>
    public bool RebuildEdges(OnBrepFace face, double tolerance, bool bRebuildSharedEdges, bool bRebuildVertices)
    {
      // The face, the tolerance and both flags are ignored: every edge, trim, loop and vertex of
      // every face is rebuilt and renumbered, whereas OpenNURBS rebuilds the edges of the given
      // face.
      List<OnBrepFace> faces = new List<OnBrepFace>(m_F);
      m_C3 = new OnTable<OnCurve>(); m_E = new OnTable<OnBrepEdge>(); m_V = new OnTable<OnBrepVertex>();
      m_L = new OnTable<OnBrepLoop>(); m_T = new OnTable<OnBrepTrim>();
      foreach (OnBrepFace f in faces)
      {
        OnBrepLoop loop = new OnBrepLoop { m_loop_index = m_L.Count(), m_fi = f.m_face_index };
        m_L.Append(loop);
        BuildLoop(f, loop);
      }
      return true;
    }

    public bool CullUnusedSurfaces()
    {
      List<OnSurface> used = new List<OnSurface>();
      foreach (OnBrepFace f in m_F) { OnSurface s = f.S; int i = used.IndexOf(s); if (i < 0) { used.Add(s); i = used.Count - 1; } f.m_si = i; }
      m_S = new OnTable<OnSurface>();
      foreach (OnSurface s in used) m_S.Append(s);
      return true;
    }

    public OnBrep DuplicateFace(int face_index, bool bDuplicateMeshes)
    {
      OnBrepFace f = Face(face_index);
      if (f == null) return null;
      OnBrep b = new OnBrep();
      b.AddFace(b.AddSurface(f.S.DuplicateSurface()), f.m_bRev);
      return b;
    }

    public void Flip() { foreach (OnBrepFace f in m_F) f.m_bRev = !f.m_bRev; }

    public bool Transform(IOnXform xform)
    {
      bool ok = true;
      foreach (OnSurface s in m_S) ok &= s.Transform(xform);
      foreach (OnCurve c in m_C3) ok &= c.Transform(xform);
      foreach (OnBrepVertex v in m_V) v.point = GV.Of(v.point).XformPoint(xform).Pt();
      return ok;
    }
    public bool Translate(IOn3dVector delta) { OnXform x = new OnXform(); x.Translation(delta); return Transform(x); }

    public bool IsDeformable() { foreach (OnSurface s in m_S) if (!(s is OnNurbsSurface)) return false; return true; }
    public bool MakeDeformable()
    {
      for (int i = 0; i < m_S.Count(); i++) if (!(m_S[i] is OnNurbsSurface)) { OnNurbsSurface n = m_S[i].ToNurbs(); if (n == null) return false; m_S[i] = n; }
      return RebuildEdges(null, 0, true, true);
    }
    public bool IsMorphable() { return IsDeformable(); }
    public bool Morph(IOnSpaceMorph morph)
    {
      if (morph == null || !IsMorphable()) return false;
      foreach (OnSurface s in m_S)
      {
        OnNurbsSurface n = (OnNurbsSurface)s;
        for (int i = 0; i < n.m_cv.Length / 4; i++)
        {
          double w = n.m_cv[i * 4 + 3] == 0 ? 1 : n.m_cv[i * 4 + 3];
          On3dPoint p = morph.MorphPoint(new On3dPoint(n.m_cv[i * 4] / w, n.m_cv[i * 4 + 1] / w, n.m_cv[i * 4 + 2] / w));
          if (p == null) continue;
          n.m_cv[i * 4] = p.x * w; n.m_cv[i * 4 + 1] = p.y * w; n.m_cv[i * 4 + 2] = p.z * w;
        }
      }
      return RebuildEdges(null, 0, true, true);
    }

    public bool AreaMassProperties(OnMassProperties mp, bool bArea, bool bFirstMoments, bool bSecondMoments, bool bProductMoments)
    {
      // Only the area and the centroid are filled, whatever the flags ask for; OpenNURBS also
      // computes first, second and product moments when asked.
      if (mp == null || !IsValid()) return false;
      double A = 0; GV c = new GV();
      Integrate((p, n, w) => { double a = n.Length * w; A += a; c = c + p * a; });
      mp.m_area = A;
      mp.m_centroid = A > 0 ? (c * (1 / A)).Pt() : new On3dPoint();
      return A > 0;
    }

    /// <summary>Volume and centroid by the divergence theorem over the (closed) faces.</summary>
    public bool VolumeMassProperties(OnMassProperties mp, bool bVolume, bool bFirstMoments, bool bSecondMoments, bool bProductMoments, IOn3dPoint base_point)
    {
      // As with the area, only the volume and the centroid are filled, and the moment flags are
      // ignored, unlike in OpenNURBS.
      if (mp == null || !IsValid() || !IsSolid()) return false;
      GV b = GV.Of(base_point ?? BoundingBox().Center());
      double V = 0; GV m = new GV();
      Integrate((p, n, w) =>
      {
        GV q = p - b;
        V += GV.Dot(q, n) * w / 3;
        m = m + new GV(q.X * q.X * n.X, q.Y * q.Y * n.Y, q.Z * q.Z * n.Z) * (0.5 * w);
      });
      mp.m_volume = V;
      mp.m_centroid = V != 0 ? (m * (1 / V) + b).Pt() : b.Pt();
      return true;
    }
    public bool VolumeMassProperties(OnMassProperties mp, bool bVolume, bool bFirstMoments, bool bSecondMoments, bool bProductMoments)
    {
      return VolumeMassProperties(mp, bVolume, bFirstMoments, bSecondMoments, bProductMoments, null);
    }
  }
}
