Imports Grasshopper.Kernel

''' <summary>How a component pairs the items of two inputs of different length, and how a data tree flattens.</summary>
Public Class DataMatchingTests

  <Fact> Public Sub ShortestLongestAndCrossReference()
    Dim def = EH_Definition.EmitNewDefinition()
    Dim c = Make("Addition", def)
    c.InputParams(0).AddSource(Num(def, 1, 2, 3))
    c.InputParams(1).AddSource(Num(def, 10, 20))
    Dim run = Function(mode As EH_DataComparison) As Double()
                c.DataComparison = mode
                Solve(def)
                Return Values(c.OutputParams(0))
              End Function
    Assert.Equal({11.0, 22.0}, run(EH_DataComparison.ShortestList))
    Assert.Equal({11.0, 22.0, 23.0}, run(EH_DataComparison.LongestList))
    Assert.Equal({11.0, 12.0, 13.0, 21.0, 22.0, 23.0}, run(EH_DataComparison.CrossReference))
  End Sub

  <Fact> Public Sub FlattenMovesBranchItemsToTheTopLevel()
    Dim tree As New EH_DataStructure(Of Types.EH_String)
    ' An item appended at an occupied slot branches the level: branch 0 = [a, b], branch 1 = [c].
    For Each item In {"a", "b", "c"}
      tree.AppendData(New Types.EH_String(item), If(item = "c", 1, 0))
    Next
    tree.Flatten()
    tree.AppendData(New Types.EH_String("d"), 3)
    Assert.Equal(0, tree.BranchCount)
    Assert.Equal({"a", "b", "c", "d"}, tree.DataIList.Cast(Of Types.EH_String).Select(Function(s) s.Value))
  End Sub

End Class
