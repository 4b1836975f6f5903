Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters

''' <summary>Wired objects solved in a definition, and the rules the solver enforces.</summary>
Public Class SolutionTests

  <Fact> Public Sub WireCarriesDataAndAnEditResolvesDownstream()
    Dim def = EH_Definition.EmitNewDefinition()
    Dim a = Num(def, 1.0, 2.5)
    Dim b = Num(def)
    b.AddSource(a)
    Solve(def)
    Assert.Equal({1.0, 2.5}, Values(b))
    Assert.Same(b, a.Recipients.Single())

    ' A value typed into the upstream parameter expires it and solves again (as its menu does).
    a.ClearPersistentData()
    a.AddPersistentData(CObj(7.0))
    a.OnSolutionExpired(True)
    Assert.Equal({7.0}, Values(b))

    ' Text is converted across a wire; what doesn't convert is dropped with an error.
    Dim s As New Param_String
    def.AddObject(s, False, False)
    s.AddPersistentData(CObj("4.5"))
    s.AddPersistentData(CObj("abc"))
    b.RemoveSource(a)
    b.AddSource(s)
    Solve(def)
    Assert.Equal({4.5}, Values(b))
    Assert.Contains(b.RuntimeErrors, Function(m) m.StartsWith("Data conversion failed"))

    ' The id of a document polysurface (a box) converts to that Brep.
    Dim c = Enumerable.Range(0, 8).Select(Function(i) New RMA.OpenNURBS.On3dPoint((i + 1) \ 2 Mod 2, i \ 2 Mod 2 * 2, i \ 4 * 3)).ToArray()
    Dim box = RMA.Rhino.RhUtil.RhinoApp().ActiveDoc().AddBrepObject(RMA.OpenNURBS.OnUtil.ON_BrepBox(c))
    Assert.IsType(Of Types.EH_Brep)(EH_DataConverter.ToGeometry(box.Attributes().m_uuid))
  End Sub

  <Fact> Public Sub CyclesAndMissingInputsGiveRuntimeMessages()
    Dim def = EH_Definition.EmitNewDefinition()
    Dim a = Num(def, 1.0)
    Dim b = Num(def)
    b.AddSource(a)
    a.AddSource(b)
    a.AddSource(a)
    Assert.Same(b, a.Sources.Single())
    Solve(def)
    Assert.Contains(a.RuntimeErrors, Function(m) m.StartsWith("Cyclical data stream detected"))
    Assert.Empty(b.VolatileData)

    ' A component whose input is wired to an empty parameter computes nothing and warns.
    Dim c = Make("Addition", def)
    c.InputParams(0).AddSource(Num(def))
    c.InputParams(1).AddSource(Num(def, 5.0))
    Solve(def)
    Assert.Empty(c.OutputParams(0).VolatileData)
    Assert.Contains(c.InputParams(0).RuntimeWarnings, Function(m) m.Contains("failed to collect data"))
    Assert.Equal(EH_RuntimeMessageLevel.Warning, c.RuntimeMessageLevel)
  End Sub

End Class
