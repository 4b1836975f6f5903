Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Specialized
Imports Grasshopper.Kernel.Graphs
Imports Grasshopper.Plugin
Imports GH_IO.Serialization

Public Class SpecialObjectTests

  <Fact> Public Sub Explore()
    Dim log As New System.Text.StringBuilder
    Dim cs = EH_InstanceServer.ComponentServer
    For Each p In cs.ObjectProxyCache.Where(Function(x) x.Category = "Params" OrElse x.Category = "Util" OrElse x.Name.StartsWith("Text Tag"))
      log.AppendLine(String.Format("{0} | {1} | {2}/{3} | {4} | {5}", p.Name, p.Abbreviation, p.Category, p.SubCategory, p.Guid, p.ExposeInUI))
    Next
    For Each g In cs.GraphProxyCache
      Dim gr = cs.EmitGraph(g.GUID)
      gr.PrepareForUse()
      Dim s = ""
      Try
        s = String.Join(" ", {0.0, 0.25, 0.5, 1.0}.Select(Function(t) gr.ValueAt(t).ToString("0.###")))
        Dim a As New GH_Archive
        a.AppendObject(New EH_GraphContainer(gr), "G")
        Dim xml = a.Serialize_Xml()
        Dim b As New GH_Archive
        b.Deserialize_Xml(xml)
        Dim c As New EH_GraphContainer(Nothing)
        b.ExtractObject(c, "G")
        s &= " || " & String.Join(" ", {0.0, 0.25, 0.5, 1.0}.Select(Function(t) c.ValueAt(t).ToString("0.###")))
        Dim d = gr.Duplicate()
        s &= " || dup " & String.Join(" ", {0.0, 0.25, 0.5, 1.0}.Select(Function(t) d.ValueAt(t).ToString("0.###")))
      Catch ex As Exception
        s &= " EX " & ex.ToString()
      End Try
      log.AppendLine(String.Format("graph {0} {1} {2}: {3}", g.Name, g.GUID, gr.GetType().Name, s))
    Next
    System.IO.File.WriteAllText("/tmp/objwork/explore.txt", log.ToString())
  End Sub

End Class
