Imports Grasshopper.Kernel.Expressions

''' <summary>The expression parser as the parameters use it: rewrite, cache, bind variables, evaluate.</summary>
Public Class ExpressionTests

  ''' <summary>
  ''' A fresh parser per call rewrites the text for the evaluator, caches its symbols, then binds x
  ''' and y, so no variables carry over between calls.
  ''' </summary>
  Private Shared Function Eval(ByVal expression As String, ByVal x As Double, ByVal y As Double) As IEH_ParserVariant
    Dim parser As New EH_ExpressionParser
    parser.CacheSymbols(EH_ExpressionSyntaxWriter.RewriteForEvaluator(expression))
    parser.AddVariable("x", x)
    parser.AddVariable("y", y)
    Return parser.Evaluate()
  End Function

  <Fact> Public Sub EvaluatesVariablesOperatorsAndFunctions()
    ' With x = 3 and y = 4: sqrt(9 + 16) = 5, plus 2 * max = 8, gives 13.
    Assert.Equal(13.0, Eval("sqrt(x^2 + y^2) + 2*max(x, y)", 3, 4).VariantToDouble, 9)
    ' With x = 3 and y = 1: -(4) * 2 / 2 = -4, min(3, 1, 1) = 1, 2 % 2 = 0, so -4 + 1 - 1 + 0 =
    ' -4.
    Assert.Equal(-4.0, Eval("-(x + y) * 2 / 2 + min(x, y, 1) - 1 + 2 % 2", 3, 1).VariantToDouble, 9)
    Assert.Equal(1.0, Eval("sin(x)^2 + cos(x)^2", 0.7, 0).VariantToDouble, 9)
    ' 0! = 1 and 3! = 6, summing to 7.
    Assert.Equal(7.0, Eval("x! + y!", 0, 3).VariantToDouble, 9)
  End Sub

  <Fact> Public Sub NumbersReadWithADotInAnyCulture()
    Dim culture = Threading.Thread.CurrentThread.CurrentCulture
    ' de-DE uses a comma as its decimal separator, yet "2.5" must still read as two and a half;
    ' Finally restores the thread's culture for later tests.
    Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
    Try
      Assert.Equal(3.5, Eval("x + 2.5", 1, 0).VariantToDouble, 9)
    Finally
      Threading.Thread.CurrentThread.CurrentCulture = culture
    End Try
  End Sub

  <Fact> Public Sub ReportsSyntaxErrors()
    Dim parser As New EH_ExpressionParser(True)
    Assert.Throws(Of EH_SyntaxException)(Function() parser.Evaluate("2 3"))
    Assert.ThrowsAny(Of Exception)(Function() parser.Evaluate("(1 + 2"))
    Assert.ThrowsAny(Of Exception)(Function() parser.Evaluate("nosuchfunction(1)"))
  End Sub

  ''' <summary>A numeric box whose typed text is committed as Enter or leaving the box commits it.</summary>
  Private Class TypedNumberBox : Inherits Grasshopper.GUI.EH_NumericTextBox
    Public Sub Commit(ByVal text As String)
      ' Single() requires the numeric box to hold exactly one inner TextBox.
      Controls.OfType(Of Windows.Forms.TextBox)().Single().Text = text
      ParseTextBox()
    End Sub
  End Class

  <Fact> Public Sub NumericBoxKeepsItsValueForAnExpressionThatIsNoNumber()
    Using box As New TypedNumberBox()
      box.Commit("2*3")
      Assert.Equal(6.0, box.Value)
      ' "unitx" gives no number, so the box keeps the earlier 6.
      box.Commit("unitx")
      Assert.Equal(6.0, box.Value)
    End Using
  End Sub

End Class
