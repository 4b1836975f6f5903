' Implements the Sum expression function, which adds any number of arguments that are either all
' numbers or all points. Run inspects only the first argument to choose Sum_Numbers or
' Sum_Vectors. That helper then checks every argument, including the first again, and rejects any
' of the other kind as mixed data.
Option Explicit On
Option Strict On

Namespace Kernel.Expressions.Functions

  Public Class Function_NAry_Summation
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Sum", "∑(x[, y, z, …])", "Returns the sum of a set of numbers or vectors", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If args.Count = 0 Then
        Me.ThrowSolverException(String.Format("Function {0} requires at least one parameter", Me.Name))
        Return New VAR_Null
      ElseIf args(0).IsNumeric Then
        ' Sum(1, 2, 3) gives 6 as a Double.
        Return Me.Sum_Numbers(args)
      ElseIf args(0).VariantType = EH_VariantType.Point Then
        Return Me.Sum_Vectors(args)
      Else
        Me.ThrowSolverException(String.Format("Function {0} not defined for data of type {1}", Me.Name, args(0).VariantType))
        Return New VAR_Null
      End If
    End Function

    Protected Function Sum_Numbers(ByVal args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant

      Dim dSum As Double = 0.0
      For Each varValue As IEH_ParserVariant In args
        ' A point after a leading number lands here, so it is reported as mixed types rather than
        ' as an unsupported type.
        If varValue.IsNumeric = False Then
          Me.ThrowSolverException(String.Format("Function {0} not defined for mixed data types", Me.Name))
          Return New VAR_Null
        End If
        dSum += varValue.VariantToDouble
      Next

      Return New VAR_Double(dSum)
    End Function
    Protected Function Sum_Vectors(ByVal args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant

      Dim X As Double = 0.0
      Dim Y As Double = 0.0
      Dim Z As Double = 0.0

      ' Points add component by component: (1, 0, 0) plus (0, 2, 3) gives the point (1, 2, 3).
      For Each varValue As IEH_ParserVariant In args
        If varValue.VariantType <> EH_VariantType.Point Then
          Me.ThrowSolverException(String.Format("Function {0} not defined for mixed data types", Me.Name))
          Return New VAR_Null
        End If
        Dim varVector As VAR_Point = DirectCast(varValue, VAR_Point)

        X += varVector.X
        Y += varVector.Y
        Z += varVector.Z
      Next

      Return New VAR_Point(X, Y, Z)
    End Function
  End Class

End Namespace
