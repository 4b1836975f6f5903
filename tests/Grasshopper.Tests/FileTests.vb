Imports System.IO
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters

''' <summary>A definition saved and opened again the way the File menu does it.</summary>
Public Class FileTests

  ''' <summary>
  ''' Runs once for the XML .ghx format and once for the binary .gh format.
  ''' </summary>
  <Theory, InlineData(".ghx"), InlineData(".gh")>
  Public Sub SaveAndOpenKeepObjectsWiresAndValues(ByVal ext As String)
    Dim def = EH_Definition.EmitNewDefinition()
    Dim a = Num(def, 1.0, 2.5)
    a.NickName = "x"
    a.Attributes.Pivot = New Drawing.PointF(40, 60)
    Dim c = Make("Addition", def)
    ' Cross-referencing two lists of two gives four sums, so the result below also shows the mode
    ' was restored.
    c.DataComparison = EH_DataComparison.CrossReference
    c.InputParams(0).AddSource(a)
    c.InputParams(1).AddSource(Num(def, 10, 20))

    Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "gh_k_test_" & Guid.NewGuid().ToString("N") & ext)
    Try
      Dim save As New EH_DefinitionIOWrapper(False)
      save.Definition = def
      def.FilePath = path
      Assert.True(save.SaveToFile())
      Assert.Equal(ext = ".ghx", File.ReadAllText(path).StartsWith("<"))

      Dim open As New EH_DefinitionIOWrapper(False)
      ' A path that doesn't exist makes ReadFromFile return False rather than throw.
      Assert.False(open.ReadFromFile(path & ".missing"))
      Assert.True(open.ReadFromFile(path))
      Dim back = open.Definition
      ' The three objects are a, the Addition and the second number parameter.
      Assert.Equal(3, back.ObjectCount)
      ' Instance Guids are kept across save and open, so they find the copies of a and c.
      Dim a2 As Param_Number = back.FindObject(a.InstanceGuid, True)
      Dim c2 As IEH_Component = back.FindObject(c.InstanceGuid, True)
      Assert.Equal("x", a2.NickName)
      Assert.Equal(New Drawing.PointF(40, 60), a2.Attributes.Pivot)
      Assert.Equal({1.0, 2.5}, a2.PersistentData.Select(Function(n) n.Value).ToArray())
      Assert.Same(a2, c2.InputParams(0).Sources.Single())
      Assert.Equal(EH_DataComparison.CrossReference, c2.DataComparison)
      back.NewSolution(True, EH_SolutionCause.ForceUpdate)
      ' Cross-referencing a's values {1.0, 2.5} with {10, 20} gives 1 + 10, 2.5 + 10, 1 + 20 and
      ' 2.5 + 20, with a's items varying fastest.
      Assert.Equal({11.0, 12.5, 21.0, 22.5}, Values(c2.OutputParams(0)))
    Finally
      File.Delete(path)
    End Try
  End Sub

End Class
