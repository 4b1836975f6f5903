Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

Public Class MeshTests

  <Fact>
  Public Sub MeshSurfaceUVGrid()
    Dim m As OnMesh = Out(Solve("Component_MeshSurfaceUV", Rect(), 4, 3, True, False), 0)(0).Mesh
    ' Four by three spans on Rect give (4+1)·(3+1) = 20 vertices and 4·3 = 12 faces.
    Assert.Equal(20, m.VertexCount())
    Assert.Equal(12, m.FaceCount())
    ' Equalized spans need interpolation on the surface, which the stand-in kernel does not do.
    Assert.Contains("Equalized", Errors(Solve("Component_MeshSurfaceUV", Rect(), 4, 3, True, True)))
  End Sub

  <Fact>
  Public Sub MeshBRepWithDefaultAndWiredSettings()
    Dim box As New EH_Box(New OnBoundingBox(P(0, 0, 0), P(2, 4, 6)))
    ' Nothing leaves the settings input empty; each emitted settings component is unsolved here,
    ' and Solve adds it to the definition and wires its first output in.
    For Each settings As Object In {Nothing, Emit("Component_MeshSettingsJaggedAndFaster"), Emit("Component_MeshSettingsSmoothAndSlower"), Emit("Component_MeshSettingsCustom")}
      Dim m As OnMesh = Out(Solve("Component_MeshBRep", box.BRep, settings), 0)(0).Mesh
      ' Every box face yields at least one mesh face, and the mesh's bounding box must reach both
      ' box corners.
      Assert.True(m.FaceCount() >= 6)
      AssertPoint(0, 0, 0, m.BoundingBox().m_min)
      AssertPoint(2, 4, 6, m.BoundingBox().m_max)
    Next
  End Sub

  <Fact>
  Public Sub BakeKeepsTheGivenAttributes()
    Dim att As New RMA.Rhino.MRhinoObjectAttributes
    att.m_layer_index = 3
    Dim box As New EH_Box(New OnBoundingBox(P(0, 0, 0), P(2, 4, 6)))
    ' The brep bake and, below, the mesh bake each return the added object, whose layer index must
    ' still be the 3 set on the attributes.
    Assert.Equal(3, New EH_Brep(box.BRep).AddToDocument(RMA.Rhino.RhUtil.RhinoApp().ActiveDoc(), att).Attributes().m_layer_index)
    Dim mesh As EH_Mesh = Out(Solve("Component_MeshBRep", box.BRep, Nothing), 0)(0)
    Assert.Equal(3, mesh.AddToDocument(RMA.Rhino.RhUtil.RhinoApp().ActiveDoc(), att).Attributes().m_layer_index)
  End Sub

End Class
