' Implements Max and Min over any number of numeric arguments. Each scans the list once, folding
' every value into a running extreme. An empty list or any non-numeric argument raises a solver
' exception and returns VAR_Null, so no partial result is produced.
Option Explicit On 
Option Strict On

Namespace Kernel.Expressions.Functions

  Public Class Function_Max
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Max", "Max(x[, y, z, …])", "Returns the maximum value in a set of numbers", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If args.Count = 0 Then
        Me.ThrowSolverException(String.Format("Function {0} requires at least one parameter", Me.Name))
        Return New VAR_Null
      End If

      ' Seeding with Double.MinValue lets any finite argument replace the seed. Max(2, -5, 7)
      ' steps through 2, 2, 7.
      Dim max_value As Double = Double.MinValue
      For Each varValue As IEH_ParserVariant In args
        If varValue.IsNumeric = False Then
          Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
          Return New VAR_Null
        End If
        max_value = Math.Max(max_value, varValue.VariantToDouble)
      Next

      Return New VAR_Double(max_value)
    End Function
  End Class

  Public Class Function_Min
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Min", "Min(x[, y, z, …])", "Returns the minimum value in a set of numbers", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If args.Count = 0 Then
        Me.ThrowSolverException(String.Format("Function {0} requires at least one parameter", Me.Name))
        Return New VAR_Null
      End If

      ' Mirrors Max, seeded with Double.MaxValue. Min(2, -5, 7) steps through 2, -5, -5.
      Dim min_value As Double = Double.MaxValue
      For Each varValue As IEH_ParserVariant In args
        If varValue.IsNumeric = False Then
          Me.ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Me.Name))
          Return New VAR_Null
        End If
        min_value = Math.Min(min_value, varValue.VariantToDouble)
      Next

      Return New VAR_Double(min_value)
    End Function
  End Class

End Namespace
