' Implements the circular and hyperbolic trigonometric expression functions and their inverses,
' each a thin wrapper over the matching System.Math call. Every Run checks the argument count,
' returning VAR_Null when that check fails, and rejects non-numeric arguments with a solver
' exception. It then converts through VariantToDouble and wraps the result in a VAR_Double. Angles
' go in and come out in radians; Rad and Deg convert to and from degrees. Out-of-domain input is
' not checked and comes back as whatever Double System.Math returns, such as NaN.
Option Explicit On
Option Strict On

Namespace Kernel.Expressions.Functions

  Public Class Function_Sine
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Sin", "Sin(x)", "Returns the sine of an angle", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      ' The argument is in radians, so Sin(π/2) gives 1, while Sin(90) treats 90 as radians.
      Return New VAR_Double(Math.Sin(args(0).VariantToDouble))
    End Function
  End Class

  Public Class Function_ArcSine
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Asin", "Asin(x)", "Returns the angle whose sine is the specified number", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      ' The result lies in [-π/2, π/2], and arguments outside [-1, 1] give NaN: Asin(1) is π/2 and
      ' Asin(2) is NaN.
      Return New VAR_Double(Math.Asin(args(0).VariantToDouble))
    End Function
  End Class

  Public Class Function_HyperbolicSine
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Sinh", "Sinh(x)", "Returns the hyperbolic sine of an angle", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      ' Sinh grows exponentially, so inputs of large magnitude overflow to infinity.
      Return New VAR_Double(Math.Sinh(args(0).VariantToDouble))
    End Function
  End Class

  Public Class Function_Cosine
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Cos", "Cos(x)", "Returns the cosine of an angle", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      ' Radians as with Sin: Cos(π) gives -1.
      Return New VAR_Double(Math.Cos(args(0).VariantToDouble))
    End Function
  End Class

  Public Class Function_ArcCosine
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Acos", "Acos(x)", "Returns the angle whose cosine is the specified number", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      ' The result lies in [0, π], and arguments outside [-1, 1] give NaN; Acos(-1) is π.
      Return New VAR_Double(Math.Acos(args(0).VariantToDouble))
    End Function
  End Class

  Public Class Function_HyperbolicCosine
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Cosh", "Cosh(x)", "Returns the hyperbolic cosine of an angle", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      ' For finite input the result is at least 1, with Cosh(0) giving 1; inputs of large
      ' magnitude overflow to infinity.
      Return New VAR_Double(Math.Cosh(args(0).VariantToDouble))
    End Function
  End Class

  Public Class Function_Tangent
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Tan", "Tan(x)", "Returns the tangent of an angle", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      ' Near odd multiples of π/2 the result becomes very large in magnitude rather than failing,
      ' because π/2 is not exactly representable as a Double.
      Return New VAR_Double(Math.Tan(args(0).VariantToDouble))
    End Function
  End Class

  Public Class Function_ArcTangent
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Atan", "Atan(x)", "Returns the angle whose tangent is the specified number", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      ' This single-argument inverse returns a result in (-π/2, π/2), so quadrant information is
      ' lost; Atan(1) gives π/4.
      Return New VAR_Double(Math.Atan(args(0).VariantToDouble))
    End Function
  End Class

  Public Class Function_ArcTangent2
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Atan2", "Atan2(x, y)", "Returns the angle whose tangent is the quotient of two specified numbers", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 2) = False Then Return New VAR_Null
      If args(0).IsNumeric = False OrElse
         args(1).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      ' The first argument is passed as the Y value of Math.Atan2 and the second as the X value.
      ' The result is therefore the angle whose tangent is the first divided by the second, in
      ' (-π, π]: Atan2(1, 0) gives π/2 and Atan2(0, -1) gives π.
      Return New VAR_Double(Math.Atan2(args(0).VariantToDouble, args(1).VariantToDouble))
    End Function
  End Class

  Public Class Function_HyperbolicTangent
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Tanh", "Tanh(x)", "Returns the hyperbolic cosine of an angle", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If args(0).IsNumeric = False Then
        Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
        Return New VAR_Null
      End If
      ' For finite input the result lies between -1 and 1, and it reaches ±1 in Double precision
      ' once the input is large in magnitude; Tanh(0) gives 0.
      Return New VAR_Double(Math.Tanh(args(0).VariantToDouble))
    End Function
  End Class

End Namespace
