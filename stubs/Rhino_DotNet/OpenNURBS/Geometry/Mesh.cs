// Stand-in for the CAD host SDK's geometry library (RMA.OpenNURBS): meshes (vertices, faces, normals,
// topology edges, bounding box, transform, area and volume) and the meshing parameters.
// Written from the plug-in's call sites and computed for real.
using System;
using System.Collections.Generic;

namespace RMA.OpenNURBS
{
  public abstract partial class IOnMeshFace
  {
    /// <summary>Vertex indices; a triangle repeats its third index in vi[3].</summary>
    public int[] vi = new int[4];
    internal bool IsTriangle() { return vi[2] == vi[3]; }
    internal bool IsQuad() { return vi[2] != vi[3]; }
  }

  public partial class OnMeshFace : IOnMeshFace
  {
    public OnMeshFace() { }
  }

  public partial class OnMeshTopology
  {
    /// <summary>Topological edges as vertex index pairs.</summary>
    public OnTable<int[]> m_tope = new OnTable<int[]>();
  }

  public abstract partial class IOnMesh : IOnGeometry
  {
    public OnTable<On3fPoint> m_V = new OnTable<On3fPoint>();
    public OnTable<OnMeshFace> m_F = new OnTable<OnMeshFace>();
    public OnTable<On3fVector> m_N = new OnTable<On3fVector>();
    internal OnTable<On3fVector> m_FN = new OnTable<On3fVector>();

    internal GV V(int i) { On3fPoint p = m_V[i]; return new GV(p.x, p.y, p.z); }
    public int VertexCount() { return m_V.Count(); }
    public int FaceCount() { return m_F.Count(); }
    internal bool HasVertexNormals() { return m_N.Count() == m_V.Count() && m_V.Count() > 0; }

    public bool IsValid()
    {
      if (m_V.Count() < 3 || m_F.Count() < 1) return false;
      foreach (OnMeshFace f in m_F) foreach (int i in f.vi) if (i < 0 || i >= m_V.Count()) return false;
      return true;
    }

    public override OnBoundingBox BoundingBox() { List<GV> l = new List<GV>(); for (int i = 0; i < m_V.Count(); i++) l.Add(V(i)); return G.Box(l); }
    public override IOn.object_type ObjectType() { return IOn.object_type.mesh_object; }

    internal Dictionary<long, int> EdgeUse()
    {
      Dictionary<long, int> d = new Dictionary<long, int>();
      foreach (OnMeshFace f in m_F)
      {
        int n = f.IsTriangle() ? 3 : 4;
        for (int k = 0; k < n; k++)
        {
          int a = f.vi[k], b = f.vi[(k + 1) % n];
          long key = (long)Math.Min(a, b) << 32 | (uint)Math.Max(a, b);
          int c; d.TryGetValue(key, out c); d[key] = c + 1;
        }
      }
      return d;
    }
    /// <summary>
    /// Edges here are pairs of mesh vertex indices, so vertices at the same location are not
    /// merged; this differs from the SDK, whose topology groups coincident vertices into
    /// topological vertices and builds its edges from those.
    /// </summary>
    public OnMeshTopology Topology()
    {
      OnMeshTopology t = new OnMeshTopology();
      foreach (long k in EdgeUse().Keys) t.m_tope.Append(new[] { (int)(k >> 32), (int)(k & 0xFFFFFFFF) });
      return t;
    }
    /// <summary>
    /// Edge use is counted on mesh vertex indices rather than on topological vertices, so a mesh
    /// whose seam repeats vertices at the same location reads as open here, where the SDK would
    /// count it as closed.
    /// </summary>
    public bool IsClosed() { Dictionary<long, int> d = EdgeUse(); if (d.Count == 0) return false; foreach (int c in d.Values) if (c != 2) return false; return true; }
    /// <summary>
    /// bTopologicalTest is ignored in this stub, and only edges shared by more than two faces make
    /// the result false.
    /// </summary>
    public bool IsManifold(bool bTopologicalTest) { foreach (int c in EdgeUse().Values) if (c > 2) return false; return true; }

    /// <summary>Triangles of the faces (quads split 0-1-2, 0-2-3).</summary>
    internal IEnumerable<GV[]> Triangles()
    {
      foreach (OnMeshFace f in m_F)
      {
        yield return new[] { V(f.vi[0]), V(f.vi[1]), V(f.vi[2]) };
        if (f.IsQuad()) yield return new[] { V(f.vi[0]), V(f.vi[2]), V(f.vi[3]) };
      }
    }

    /// <summary>
    /// The moment flags are ignored: only m_area and m_centroid are filled, unlike the SDK, which
    /// also computes the first, second and product moments that are requested.
    /// </summary>
    public bool AreaMassProperties(OnMassProperties mp, bool bArea, bool bFirstMoments, bool bSecondMoments, bool bProductMoments)
    {
      if (mp == null || !IsValid()) return false;
      double A = 0; GV c = new GV();
      foreach (GV[] t in Triangles())
      {
        double a = 0.5 * GV.Cross(t[1] - t[0], t[2] - t[0]).Length;
        A += a; c = c + (t[0] + t[1] + t[2]) * (a / 3);
      }
      mp.m_area = A;
      mp.m_centroid = A > 0 ? (c * (1 / A)).Pt() : new On3dPoint();
      return true;
    }

    /// <summary>
    /// The moment flags are ignored here too: only m_volume and m_centroid are filled, whereas the
    /// SDK also fills the requested moments.
    /// </summary>
    public bool VolumeMassProperties(OnMassProperties mp, bool bVolume, bool bFirstMoments, bool bSecondMoments, bool bProductMoments, IOn3dPoint base_point)
    {
      if (mp == null || !IsValid()) return false;
      GV b = base_point == null ? new GV() : GV.Of(base_point);
      double Vt = 0; GV c = new GV();
      foreach (GV[] t in Triangles())
      {
        GV p0 = t[0] - b, p1 = t[1] - b, p2 = t[2] - b;
        double v = GV.Dot(p0, GV.Cross(p1, p2)) / 6;
        Vt += v; c = c + (p0 + p1 + p2) * (v / 4);
      }
      mp.m_volume = Vt;
      mp.m_centroid = Vt != 0 ? (c * (1 / Vt) + b).Pt() : b.Pt();
      return true;
    }
    public bool VolumeMassProperties(OnMassProperties mp, bool bVolume, bool bFirstMoments, bool bSecondMoments, bool bProductMoments)
    {
      return VolumeMassProperties(mp, bVolume, bFirstMoments, bSecondMoments, bProductMoments, null);
    }
  }

  public partial class OnMesh : IOnMesh
  {
    public OnMesh() { }
    public OnMesh(int initial_face_array_capacity, int initial_vertex_array_capacity, bool has_vertex_normals, bool has_texture_coordinates) { }
    public OnMesh(IOnMesh src) { if (src != null) Append(src); }

    public OnMesh Duplicate() { return new OnMesh(this); }

    public bool SetVertex(int vertex_index, IOn3dPoint point)
    {
      if (vertex_index < 0 || point == null) return false;
      On3fPoint p = new On3fPoint((float)point.x, (float)point.y, (float)point.z);
      while (m_V.Count() <= vertex_index) m_V.Append(new On3fPoint());
      m_V[vertex_index] = p;
      return true;
    }

    public bool SetQuad(int face_index, int a, int b, int c, int d)
    {
      if (face_index < 0) return false;
      while (m_F.Count() <= face_index) m_F.Append(new OnMeshFace());
      m_F[face_index].vi = new[] { a, b, c, d };
      return true;
    }

    public void Append(IOnMesh mesh)
    {
      if (mesh == null) return;
      int off = m_V.Count();
      bool normals = HasVertexNormals() || off == 0;
      for (int i = 0; i < mesh.m_V.Count(); i++) { On3fPoint p = mesh.m_V[i]; m_V.Append(new On3fPoint(p.x, p.y, p.z)); }
      foreach (OnMeshFace f in mesh.m_F) { OnMeshFace g = new OnMeshFace(); for (int k = 0; k < 4; k++) g.vi[k] = f.vi[k] + off; m_F.Append(g); }
      if (normals && mesh.HasVertexNormals()) foreach (On3fVector n in mesh.m_N) m_N.Append(new On3fVector(n.x, n.y, n.z));
      else m_N.m_items.Clear();
      m_FN.m_items.Clear();
    }

    public bool ComputeFaceNormals()
    {
      m_FN.m_items.Clear();
      foreach (OnMeshFace f in m_F)
      {
        GV n = GV.Cross(V(f.vi[2]) - V(f.vi[0]), V(f.vi[3]) - V(f.vi[1])).Unit();
        m_FN.Append(new On3fVector((float)n.X, (float)n.Y, (float)n.Z));
      }
      return m_F.Count() > 0;
    }

    public bool ComputeVertexNormals()
    {
      GV[] acc = new GV[m_V.Count()];
      foreach (OnMeshFace f in m_F)
      {
        GV n = GV.Cross(V(f.vi[2]) - V(f.vi[0]), V(f.vi[3]) - V(f.vi[1]));
        foreach (int i in f.IsTriangle() ? new[] { f.vi[0], f.vi[1], f.vi[2] } : f.vi) acc[i] = acc[i] + n;
      }
      m_N.m_items.Clear();
      foreach (GV a in acc) { GV u = a.Unit(); m_N.Append(new On3fVector((float)u.X, (float)u.Y, (float)u.Z)); }
      return m_V.Count() > 0;
    }

    public bool CullUnusedVertices()
    {
      int[] map = new int[m_V.Count()];
      for (int i = 0; i < map.Length; i++) map[i] = -1;
      foreach (OnMeshFace f in m_F) foreach (int i in f.vi) map[i] = 0;
      List<On3fPoint> v = new List<On3fPoint>(); List<On3fVector> n = new List<On3fVector>();
      bool hasN = HasVertexNormals();
      for (int i = 0; i < map.Length; i++)
        if (map[i] == 0) { map[i] = v.Count; v.Add(m_V[i]); if (hasN) n.Add(m_N[i]); }
      foreach (OnMeshFace f in m_F) for (int k = 0; k < 4; k++) f.vi[k] = map[f.vi[k]];
      m_V.m_items.Clear(); m_V.m_items.AddRange(v);
      m_N.m_items.Clear(); m_N.m_items.AddRange(n);
      return true;
    }

    /// <summary>
    /// These bodies are empty because this stub caches nothing: BoundingBox and Topology are
    /// rebuilt on every call, so there is nothing to clear.
    /// </summary>
    public void ClearBoundingBox() { }
    public void DestroyTopology() { }

    /// <summary>Reverses every face's orientation and the normals.</summary>
    public void Flip()
    {
      foreach (OnMeshFace f in m_F) f.vi = f.IsTriangle() ? new[] { f.vi[0], f.vi[2], f.vi[1], f.vi[1] } : new[] { f.vi[0], f.vi[3], f.vi[2], f.vi[1] };
      foreach (On3fVector n in m_N) { n.x = -n.x; n.y = -n.y; n.z = -n.z; }
      foreach (On3fVector n in m_FN) { n.x = -n.x; n.y = -n.y; n.z = -n.z; }
    }

    public bool Morph(IOnSpaceMorph morph)
    {
      if (morph == null) return false;
      for (int i = 0; i < m_V.Count(); i++)
      {
        On3dPoint p = morph.MorphPoint(V(i).Pt());
        if (p != null) m_V[i] = new On3fPoint((float)p.x, (float)p.y, (float)p.z);
      }
      if (HasVertexNormals()) ComputeVertexNormals();
      if (m_FN.Count() > 0) ComputeFaceNormals();
      return true;
    }

    public bool Translate(IOn3dVector delta) { OnXform x = new OnXform(); x.Translation(delta); return Transform(x); }

    public bool Transform(IOnXform xform)
    {
      for (int i = 0; i < m_V.Count(); i++) { GV p = V(i).XformPoint(xform); m_V[i] = new On3fPoint((float)p.X, (float)p.Y, (float)p.Z); }
      if (HasVertexNormals()) ComputeVertexNormals();
      if (m_FN.Count() > 0) ComputeFaceNormals();
      return true;
    }
  }

  public abstract partial class IOnMeshParameters
  {
    public bool m_bComputeCurvature;
    public bool m_bCustomSettings;
    public bool m_bJaggedSeams;
    public bool m_bRefine = true;
    public bool m_bSimplePlanes;
    public int m_grid_min_count = 16;
    public int m_grid_max_count;
    public double m_grid_aspect_ratio = 6;
    public double m_max_edge_length;
    public double m_min_edge_length = 0.0001;
    public double m_min_tolerance;
    public double m_refine_angle = 20 * Math.PI / 180;
    public double m_relative_tolerance;
    public double m_tolerance;
  }

  public partial class OnMeshParameters : IOnMeshParameters
  {
    public OnMeshParameters() { }
  }
}
