Imports Grasshopper.Kernel

''' <summary>
''' Tests for expression components found by ribbon name; Make requires exactly one match among the
''' server's proxies.
''' </summary>
Public Class ExpressionTests

  <Fact> Public Sub ExpressionWithVariables()
    Dim c = Make("F2")
    ' With longest list, the single y value 4 is reused for both x values: 3*4+2 gives 14 and
    ' 5*4+2 gives 22.
    c.DataComparison = EH_DataComparison.LongestList
    Feed(c, 0, "x*y+2")
    Feed(c, 1, 3.0, 5.0)
    Feed(c, 2, 4.0)
    Solve(c)
    Assert.Equal({"14", "22"}, Out(c, 0).Select(Function(v) v.ToString()))
    ' A point fed to x comes back as the point itself, whose text form lists its three coordinates
    ' in braces.
    Assert.Equal("{1, 2, 3.5}", Goos(Run("F1", "x", New RMA.OpenNURBS.On3dPoint(1, 2, 3.5)), 0).Single().Value.VariantToString())
    ' The unbalanced parenthesis makes evaluation fail, so output 0 stays empty.
    Dim bad = Run("F2", "x*(y+", 1.0, 2.0)
    Assert.Empty(Out(bad, 0))
    Dim obj = DirectCast(bad, IEH_ActiveObject)
    ' Errors and warnings are joined before Single, so the test needs exactly one message in
    ' total, whichever list it lands in.
    Assert.Contains("Expression generated an error", obj.RuntimeErrors.Concat(obj.RuntimeWarnings).Single())
  End Sub

End Class

''' <summary>
''' These components are reached by id, because Make matches a name only for proxies exposed in the
''' UI.
''' </summary>
Public Class ObsoleteTests

  <Fact> Public Sub ObsoleteExpressions()
    ' Each expression takes its code from input 0 and its variables from the inputs after it: here
    ' 2^2+1 gives 5.
    Near({5}, Nums(Run("{D3E721B4-F5EA-4e40-85FC-B68616939E47}", "x^2+1", 2.0), 0))
    Near({-1}, Nums(Run("{D2B10B82-F612-4763-91CA-0CBDBE276171}", "x-y", 2.0, 3.0), 0))
    Near({10}, Nums(Run("{E1C4BCCC-4ECF-4f18-885D-DFD8983E572A}", "x*y+z", 2.0, 3.0, 4.0), 0))
    ' With a=2, b=5, c=3 and d=2 this gives 2*5+3-2 = 11.
    Near({11}, Nums(Run("{0F3A13D4-5BB7-499e-9B57-56BB6DCE93FD}", "a*b+c-d", 2.0, 5.0, 3.0, 2.0), 0))
    ' No variables are fed, so the constant expression alone gives 2*3+1 = 7.
    Near({7}, Nums(Run("{579C9F8C-6FB6-419b-8086-523A2DC99E8A}", "2*3+1"), 0))
    Near({7}, Nums(Run("{655C5F2F-1E40-42b8-A93A-F05032794449}", "a*x+b", 2.0, 1.0, 0.0, 3.0), 0))
    Dim bad = Run("{D3E721B4-F5EA-4e40-85FC-B68616939E47}", "x+(", 2.0)
    ' Unlike the F2 case, the message must be in RuntimeErrors itself.
    Assert.Contains("Equation generated an error", DirectCast(bad, IEH_ActiveObject).RuntimeErrors.Single())
  End Sub

  <Fact> Public Sub ObsoleteScriptsTakeCodeFromInput()
    ' Script source goes into input 0 and the values into inputs 1 and 2. The result is read from
    ' output 2: 3+4 = 7 and 3*4 = 12.
    Near({7}, Nums(Run("{98C1124A-D4ED-4b2b-848D-11FAE8551625}", "A = (double)x + (double)y;", 3.0, 4.0), 2))
    Near({12}, Nums(Run("{BB546C3A-71CA-41c7-A122-07EF017C0BDE}", "A = CDbl(x) * CDbl(y)", 3.0, 4.0), 2))
  End Sub

  <Fact> Public Sub ObsoleteListComponents()
    Assert.Equal({"a", "b", "a", "b"}, Out(Run("{E6E344AA-F45B-43d5-A2D9-9CF8E8E608DC}", {"a", "b"}, 2), 0).Select(Function(o) o.ToString()))
    ' With True fed to input 1, every item goes to output 1 and output 0 stays empty.
    Dim s = Run("{FBCF0D42-C9A5-4ca5-8D5B-567FB54ABC43}", {"a", "b"}, True)
    Assert.Empty(Out(s, 0))
    Assert.Equal({"a", "b"}, Out(s, 1).Select(Function(o) o.ToString()))
    Dim p = Make("{1D55B516-CEEC-4bf1-8864-08C895AB2A70}")
    Feed(p, 0, "a", "b", "c")
    ' Items paired with True go to output 0 and items paired with False go to output 1.
    Feed(p, 1, True, False, True)
    Solve(p)
    Assert.Equal({"a", "c"}, Out(p, 0).Select(Function(o) o.ToString()))
    Assert.Equal({"b"}, Out(p, 1).Select(Function(o) o.ToString()))
  End Sub

End Class
