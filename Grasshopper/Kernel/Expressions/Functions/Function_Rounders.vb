Option Explicit On
Option Strict On

Namespace Kernel.Expressions.Functions

  ''' <summary>
  ''' All seven classes here pass a name, call signature and description to the base constructor and
  ''' override Run. Run checks the argument count, rejects non-numeric arguments, then reads the
  ''' value through VariantToDouble before applying one rounding rule.
  ''' </summary>
  Public Class Function_Absolute
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Abs", "Abs(x)", "Returns the absolute value of a specified number", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        ' The Return of VAR_Null after this call covers the path where the exception call returns
        ' instead of throwing, so Run still hands back a variant.
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      ' The result is a double even for whole inputs: Abs(-3) gives 3.0 as a VAR_Double.
      Return New VAR_Double(Math.Abs(args(0).VariantToDouble))
    End Function
  End Class

  Public Class Function_Floor
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Floor", "Floor(x)", "Returns the largest integer less than or equal to the specified number", Nothing)
    End Sub
    ''' <summary>
    ''' Convert.ToInt32 throws OverflowException for NaN or for values outside the Int32 range, so
    ''' Floor(3e9) fails instead of returning a value; Ceiling, CInt, Int and Fix convert the same
    ''' way.
    ''' </summary>
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      ' The floored value is already integral, so Convert.ToInt32 adds no further rounding.
      ' Floor(-1.5) gives -2.
      Return New VAR_Integer(Convert.ToInt32(Math.Floor(args(0).VariantToDouble)))
    End Function
  End Class

  Public Class Function_Ceiling
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New(("Ceiling"), "Ceiling(x)", "Returns the smallest integer greater than or equal to the specified number", Nothing)
    End Sub
    ''' <summary>
    ''' An input that is already integral passes through unchanged, so Ceiling(2.0) gives 2.
    ''' </summary>
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      ' Ceiling(-1.5) gives -1. The result is an integer variant, not a double.
      Return New VAR_Integer(Convert.ToInt32(Math.Ceiling(args(0).VariantToDouble)))
    End Function
  End Class

  Public Class Function_Round
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Round", "Round(x[, d])", "Rounds a floating point number to the specific decimal places", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      ' One or two arguments are accepted; the second is the optional digit count.
      If Me.ParameterCount_SyntaxCheck(args, 1, 2) = False Then Return New VAR_Null
      If args(0).IsNumeric = False OrElse
         (args.Count = 2 AndAlso args(1).IsNumeric = False) Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If

      If args.Count = 1 Then
        ' Math.Round without a mode rounds halves to even: Round(2.5) gives 2. The result stays a
        ' double, unlike Floor, Ceiling and CInt.
        Return New VAR_Double(Math.Round(args(0).VariantToDouble))
      Else
        Dim x As Double = args(0).VariantToDouble
        ' The digit count is itself rounded half to even, so 2.5 digits becomes 2.
        Dim d As Integer = Convert.ToInt32(args(1).VariantToDouble)
        ' Math.Round(Double, Int32) throws ArgumentOutOfRangeException for digit counts above 15
        ' or below 0, so clamping into 0..15 keeps the call valid: Round(1.5, 20) runs with 15
        ' digits. A count beyond the Int32 range still throws in the conversion above, before any
        ' clamping.
        d = Math.Min(d, 15)
        ' A negative digit count is treated as 0. Round(123.4, -1) gives 123, not 120.
        d = Math.Max(d, 0)
        ' Rounding to digits also takes halves to even: Round(1.25, 1) gives 1.2, because 1.25 is
        ' stored exactly and sits on the midpoint.
        Return New VAR_Double(Math.Round(x, d))
      End If
    End Function
  End Class

  Public Class Function_CInt
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("CInt", "CInt(x)", "Converts a number to the nearest integer", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      ' Round(2.5) and CInt(2.5) both give 2, but Round yields a double variant and CInt an
      ' integer variant.
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      ' Convert.ToInt32 rounds halves to even: CInt(2.5) gives 2 and CInt(3.5) gives 4.
      Return New VAR_Integer(Convert.ToInt32(args(0).VariantToDouble))
    End Function
  End Class

  Public Class Function_Int
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Int", "Int(x)", "Returns the integer portion of a number", Nothing)
    End Sub
    ''' <summary>
    ''' Int returns an already floored Double, so Convert.ToInt32 only changes the type. For
    ''' non-negative inputs Int and Fix agree: Int(2.7) and Fix(2.7) both give 2.
    ''' </summary>
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      ' VB Int rounds toward negative infinity: Int(-2.5) gives -3, while Fix(-2.5) gives -2.
      Return New VAR_Integer(Convert.ToInt32(Int(args(0).VariantToDouble)))
    End Function
  End Class

  Public Class Function_Fix
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Fix", "Fix(x)", "Returns the integer portion of a number", Nothing)
    End Sub
    ''' <summary>
    ''' Int and Fix differ only for negative non-integers: Fix(-0.5) gives 0 while Int(-0.5) gives
    ''' -1.
    ''' </summary>
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      ' VB Fix truncates toward zero: Fix(2.7) gives 2 and Fix(-2.7) gives -2.
      Return New VAR_Integer(Convert.ToInt32(Fix(args(0).VariantToDouble)))
    End Function
  End Class

End Namespace
