Imports System.IO
Imports Grasshopper.Kernel

''' <summary>What the editor's File ▸ Open takes back from a file besides the objects.</summary>
Public Class EditorJobTests

  <Theory, InlineData(".ghx"), InlineData(".gh")>
  Public Sub OpenRestoresViewNamedViewsAndProperties(ByVal ext As String)
    Dim def = EH_Definition.EmitNewDefinition()
    With def.Properties
      .Target = New Drawing.Point(-120, 45)
      .ZoomFactor = 0.5F
      .Description = "about"
      .CopyRight = "me"
      .Revisions.Add(New EH_DefinitionRevision With {.Description = "first"})
      .ViewList.Add(New Grasshopper.GUI.Canvas.EH_NamedView("corner", New Drawing.PointF(300, 200), 2.0F, False))
    End With

    Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "gh_ed_test_" & Guid.NewGuid().ToString("N") & ext)
    Try
      Dim save As New EH_DefinitionIOWrapper(False)
      save.Definition = def
      def.FilePath = path
      Assert.True(save.SaveToFile())
      Dim open As New EH_DefinitionIOWrapper(False)
      Assert.True(open.ReadFromFile(path))
      Dim p = open.Definition.Properties
      Assert.Equal(New Drawing.Point(-120, 45), p.Target)
      Assert.Equal(0.5F, p.ZoomFactor)
      Assert.Equal({"about", "me", "first"}, {p.Description, p.CopyRight, p.Revisions.Single().Description})
      Dim v = p.ViewList.Single()
      Assert.Equal({"corner", "2", "300", "False"}, {v.Name, v.Zoom.ToString(), v.Anchor.X.ToString(), v.IsTargetAnchor.ToString()})
    Finally
      File.Delete(path)
    End Try
  End Sub

End Class
