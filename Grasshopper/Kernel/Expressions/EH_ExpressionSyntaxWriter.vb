' Converts expression text between two forms. RewriteForGraphicInterface turns ASCII operator
' spellings and angle-bracket words into single Unicode symbols. RewriteForEvaluator turns keyword
' operators, component suffixes, brackets and some of those symbols into the text the evaluator
' reads. RewriteAll runs both passes on one EH_CodeString, so symbols made by the first pass
' become function names in the second. The String overloads wrap the text in an EH_CodeString and
' flatten it back.
Imports Grasshopper.Kernel.Expressions

Namespace Kernel.Expressions

  ''' <summary>
  ''' Provides static access to common EH_ExpressionString functionality.
  ''' </summary>
  ''' <remarks></remarks>
  Public NotInheritable Class EH_ExpressionSyntaxWriter

    ''' <summary>
    ''' Private constructor: the class exposes only shared members and cannot be instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Rewrite an expression for maximum clarity and minimum disambiguity.
    ''' Such an expression can easily be parsed by the Graphic User Interface.
    ''' </summary>
    ''' <param name="Expression"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function RewriteAll(ByVal Expression As String) As String
      ' Null and empty input both return an empty string without building a code string.
      If Expression Is Nothing Then Return String.Empty
      If Expression.Length = 0 Then Return String.Empty

      Dim eh_code As New EH_CodeString(Expression)

      ' The interface pass must run first. For example, "<sum>(x)" becomes "∑(x)" and then "
      ' Sum(x)"; in the reverse order the ∑ would never be converted.
      RewriteForGraphicInterface(eh_code)
      RewriteForEvaluator(eh_code)

      Return eh_code.Flatten
    End Function

    ''' <summary>
    ''' Rewrite an expression for maximum clarity and minimum disambiguity.
    ''' </summary>
    ''' <param name="Expression"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function RewriteForGraphicInterface(ByVal Expression As String) As String
      If Expression Is Nothing Then Return String.Empty
      If Expression.Length = 0 Then Return String.Empty

      Dim eh_code As New EH_CodeString(Expression)
      RewriteForGraphicInterface(eh_code)
      Return eh_code.Flatten
    End Function
    ''' <summary>
    ''' Each call rewrites the whole code in turn, so later patterns see the output of earlier ones.
    ''' Several spellings map to one symbol; for example, "a ** b" and "a &lt;cross&gt; b" both
    ''' become "a ┴ b".
    ''' </summary>
    Public Shared Sub RewriteForGraphicInterface(ByVal sCode As EH_CodeString)
      sCode.Replace("**", "┴", True, True)
      sCode.Replace("<cross>", "┴", True, True)
      sCode.Replace("<crossproduct>", "┴", True, True)
      sCode.Replace("<outer>", "┴", True, True)

      sCode.Replace("<d>", "°", True, True)
      sCode.Replace("<deg>", "°", True, True)
      sCode.Replace("<degrees>", "°", True, True)

      sCode.Replace("<2>", "²", True, True)
      sCode.Replace("<square>", "²", True, True)

      sCode.Replace("<3>", "³", True, True)
      sCode.Replace("<cube>", "³", True, True)

      sCode.Replace("<project>", "↓", True, True)
      sCode.Replace("<pull>", "↓", True, True)

      sCode.Replace("<push>", "↑", True, True)

      sCode.Replace("<dist>", "↔", True, True)
      sCode.Replace("<distance>", "↔", True, True)

      ' The evaluator pass also maps the xor keyword to ≠, so after RewriteAll, xor and not-equal
      ' share this symbol.
      sCode.Replace("!=", "≠", True, True)
      sCode.Replace("<>", "≠", True, True)

      sCode.Replace("<almost>", "≈", True, True)
      sCode.Replace("<almostequal>", "≈", True, True)
      sCode.Replace("<approx>", "≈", True, True)
      sCode.Replace("<approximately>", "≈", True, True)
      sCode.Replace("<similar>", "≈", True, True)
      sCode.Replace("~", "≈", True, True)

      sCode.Replace("<sum>", "∑", True, True)
      sCode.Replace("<sumtotal>", "∑", True, True)
      sCode.Replace("<summate>", "∑", True, True)

      sCode.Replace("<prod>", "∏", True, True)
      sCode.Replace("<product>", "∏", True, True)

      sCode.Replace("<average>", "Ā", True, True)
      sCode.Replace("<mean>", "Ā", True, True)

      sCode.Replace("<hmean>", "Ū", True, True)
      sCode.Replace("<harmonic>", "Ū", True, True)
      sCode.Replace("<harmonicmean>", "Ū", True, True)

      sCode.Replace("<gmean>", "Ġ", True, True)
      sCode.Replace("<geometric>", "Ġ", True, True)
      sCode.Replace("<geometricmean>", "Ġ", True, True)

      sCode.Replace("<pi>", "π", True, True)
      sCode.Replace("<phi>", "φ", True, True)

      sCode.Replace("<inf>", "∞", True, True)
      sCode.Replace("<infinity>", "∞", True, True)

      sCode.Replace("<1/2>", "½", True, True)
      sCode.Replace("<0.5>", "½", True, True)
      sCode.Replace("<half>", "½", True, True)

      sCode.Replace("<1/4>", "¼", True, True)
      sCode.Replace("<0.25>", "¼", True, True)
      sCode.Replace("<quarter>", "¼", True, True)

      sCode.Replace("<3/4>", "¾", True, True)
      sCode.Replace("<0.75>", "¾", True, True)
      sCode.Replace("<threequarters>", "¾", True, True)

      sCode.Replace("<1/3>", "⅓", True, True)
      sCode.Replace("<third>", "⅓", True, True)

      sCode.Replace("<2/3>", "⅔", True, True)
      sCode.Replace("<twothirds>", "⅔", True, True)

      ' Both operand orders are accepted, so "a => b" and "a >= b" both become "a ≥ b".
      sCode.Replace("<=", "≤", True, True)
      sCode.Replace("=<", "≤", True, True)

      sCode.Replace(">=", "≥", True, True)
      sCode.Replace("=>", "≥", True, True)
    End Sub

    ''' <summary>
    ''' Rewrites an expression code so it can be evaluated by the Core evaluator.
    ''' </summary>
    ''' <param name="Expression"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function RewriteForEvaluator(ByVal Expression As String) As String
      If Expression Is Nothing Then Return String.Empty
      If Expression.Length = 0 Then Return String.Empty

      Dim eh_code As New EH_CodeString(Expression)
      RewriteForEvaluator(eh_code)
      Return eh_code.Flatten
    End Function
    ''' <summary>
    ''' Keyword operators go through ReplaceToken, while suffixes, brackets and symbols go through
    ''' Replace.
    ''' </summary>
    Public Shared Sub RewriteForEvaluator(ByVal sCode As EH_CodeString)
      sCode.ReplaceToken("mod", "%", True, True)
      sCode.ReplaceToken("or", "|", True, True)
      sCode.ReplaceToken("and", "Λ", True, True)
      sCode.ReplaceToken("xor", "≠", True, True)
      sCode.ReplaceToken("not", "¬", True, True)

      ' Paired suffixes collapse to one symbol, so ".x" and ".u" both end up as α.
      sCode.Replace(".x", "α", True, True)
      sCode.Replace(".u", "α", True, True)

      sCode.Replace(".y", "β", True, True)
      sCode.Replace(".v", "β", True, True)

      sCode.Replace(".z", "γ", True, True)
      sCode.Replace(".w", "γ", True, True)

      sCode.Replace(".o", "ο", True, True)

      ' Brackets become calls with a leading space: "{a,b}" gives " Define(a,b)" and "[v]" gives "
      ' Unitize(v)".
      sCode.Replace("{", " Define(", True, True)
      sCode.Replace("}", ")", True, True)

      sCode.Replace("[", " Unitize(", True, True)
      sCode.Replace("]", ")", True, True)

      ' Only the symbols are matched here, so calling this pass alone on "<sum>" leaves the tag
      ' unchanged; RewriteAll converts it first.
      sCode.Replace("∑", " Sum", True, True)
      sCode.Replace("∏", " Prod", True, True)

      sCode.Replace("Ā", " Mean", True, True)
      sCode.Replace("Ū", " HMean", True, True)
      sCode.Replace("Ġ", " GMean", True, True)
    End Sub

  End Class

End Namespace
