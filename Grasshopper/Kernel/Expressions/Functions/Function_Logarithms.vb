' Implements numeric expression functions of one or two arguments: angle conversion, logarithms,
' exponentials, powers, square root and hypotenuse. Each Run first checks the argument count,
' returning VAR_Null when that check fails, and then requires numeric arguments; only Pow also
' accepts a point as its base. Arguments are converted through VariantToDouble, and the result is
' wrapped in a new VAR_Double, or in a VAR_Point for a point base. Out-of-domain inputs are not
' rejected here: they pass straight to System.Math and come back as whatever Double it produces,
' such as NaN or infinity.
Option Explicit On 
Option Strict On

Namespace Kernel.Expressions.Functions

  Public Class Function_Rad
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Rad", "Rad(x)", "Converts an angle in degrees to radians", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If

      ' Multiplying by π and dividing by 180 maps 180 to π and 90 to π/2.
      Return New VAR_Double(Math.PI * args(0).VariantToDouble / 180.0)
    End Function
  End Class

  Public Class Function_Deg
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Deg", "Deg(x)", "Converts an angle in radians to degrees", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      ' Inverse of Rad: π maps to 180 and π/2 to 90.
      Return New VAR_Double(180.0 * args(0).VariantToDouble / Math.PI)
    End Function
  End Class

  Public Class Function_NaturalLogarithm
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Ln", "Ln(x)", "Returns the natural (base e) logarithm of a specified number", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      ' Math.Log returns negative infinity for 0 and NaN for negative input, so Ln(0) and Ln(-1)
      ' yield those Doubles rather than an error.
      Return New VAR_Double(Math.Log(args(0).VariantToDouble))
    End Function
  End Class

  Public Class Function_Base10Logarithm
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Log10", "Log10(x)", "Returns the base 10 logarithm of a specified number", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      ' Log10(1000) gives 3; the same zero and negative cases as Ln apply.
      Return New VAR_Double(Math.Log10(args(0).VariantToDouble))
    End Function
  End Class

  Public Class Function_Logarithm
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Log", "Log(x[,b])", "Returns the base [b] logarithm of a specified number", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      ' Both arguments are type-checked before any value is computed, so a non-numeric base is
      ' reported even when the number itself is valid.
      If Me.ParameterCount_SyntaxCheck(args, 1, 2) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      If args.Count = 2 Then
        If args(1).IsNumeric = False Then
          Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
          Return New VAR_Null
        End If
      End If

      ' Without a base the result is the base 10 logarithm, the same as Log10. With a base, the
      ' second argument is that base, so Log(8, 2) gives 3.
      If args.Count = 1 Then
        Return New VAR_Double(Math.Log10(args(0).VariantToDouble))
      Else
        Dim x As Double = args(0).VariantToDouble
        Dim y As Double = args(1).VariantToDouble
        Return New VAR_Double(Math.Log(x, y))
      End If
    End Function
  End Class

  Public Class Function_Exponent
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Exp", "Exp(x)", "Returns e raised to the specified power", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      ' Exp(0) gives 1 and Exp(1) gives e; large arguments overflow to positive infinity.
      Return New VAR_Double(Math.Exp(args(0).VariantToDouble))
    End Function
  End Class

  Public Class Function_RaiseToPower
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Pow", "Pow(x, y)", "Returns a specified number or vector raised to the specified power", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 2) = False Then Return New VAR_Null
      ' The base may be a number or a point, but the exponent must be numeric, so a point exponent
      ' is rejected.
      If (args(0).IsNumeric = False AndAlso args(0).VariantType <> EH_VariantType.Point) OrElse
        args(1).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric and vector parameters", Me.Name))
        Return New VAR_Null
      End If

      If args(0).VariantType = EH_VariantType.Point Then
        ' A point is raised component by component, not by its length, so (2, 3, -1) squared gives
        ' (4, 9, 1). A negative component with a fractional exponent becomes NaN.
        Dim varVector As VAR_Point = DirectCast(args(0), VAR_Point)
        Dim varExponent As Double = args(1).VariantToDouble
        Return New VAR_Point( _
          Math.Pow(varVector.X, varExponent), _
          Math.Pow(varVector.Y, varExponent), _
          Math.Pow(varVector.Z, varExponent))
      Else
        Return New VAR_Double(Math.Pow( _
          args(0).VariantToDouble, _
          args(1).VariantToDouble))
      End If
    End Function
  End Class

  Public Class Function_SquareRoot
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Sqrt", "Sqrt(x)", "Returns the square root of a specified number", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      ' Negative input yields NaN from Math.Sqrt.
      Return New VAR_Double(Math.Sqrt(args(0).VariantToDouble))
    End Function
  End Class

  Public Class Function_Hypotenuse
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Hypot", "Hypot(x, y)", "Returns the length of the hypotenuse of a right triangle", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 2) = False Then Return New VAR_Null
      If args(0).IsNumeric = False OrElse
         args(1).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If

      ' The squares are summed and rooted, so Hypot(3, 4) gives 5. Squaring very large inputs can
      ' overflow to infinity before the root is taken.
      Return New VAR_Double(Math.Sqrt( _
        Math.Pow(args(0).VariantToDouble, 2.0) + _
        Math.Pow(args(1).VariantToDouble, 2.0)))
    End Function
  End Class

End Namespace
