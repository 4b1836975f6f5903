Imports Grasshopper.Kernel

''' <summary>How a component pairs the items of two inputs of different length.</summary>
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

End Class
