' Implements the Length, Distance and MinkowskiDistance expression functions. Each is a parser
' function whose Run receives argument variants that have already been evaluated. Every Run first
' checks the argument count and returns VAR_Null when that check fails. It then branches on the
' variant types: numbers become a Double through VariantToDouble, and points are read through
' their X, Y and Z components. A type combination that fits no branch raises a solver exception
' naming the function and the offending types.
Option Explicit On 
Option Strict On

Namespace Kernel.Expressions.Functions

  Public Class Function_Length
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Length", "Length(x)", "Returns the magnitude of a vector or the number of characters in a string", Nothing)
    End Sub
    ''' <summary>
    ''' A point argument yields its Euclidean magnitude as a Double, so (3, 4, 0) gives 5. A string
    ''' yields its character count as an Integer, and a Nothing value counts as 0.
    ''' </summary>
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null

      Select Case args(0).VariantType
        Case EH_VariantType.Point
          Dim vector As VAR_Point = DirectCast(args(0), VAR_Point)
          Dim dSum As Double = vector.X * vector.X + vector.Y * vector.Y + vector.Z * vector.Z
          dSum = Math.Sqrt(dSum)
          Return New VAR_Double(dSum)
        Case EH_VariantType.String
          Dim str As VAR_String = DirectCast(args(0), VAR_String)
          If str.Value Is Nothing Then Return New VAR_Integer(0)
          Return New VAR_Integer(str.Value.Length)
        Case Else
          Me.ThrowSolverException(String.Format("Function {0} not defined for {1}", Me.Name, args(0).VariantType))
          Return New VAR_Null
      End Select
    End Function
  End Class

  Public Class Function_Distance
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Distance", "Distance(x, y)", "Returns the distance (Pythagorean) between two numbers or vectors", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 2) = False Then Return New VAR_Null

      ' Both operands must be numeric or both must be points; one number with one point falls
      ' through to the error. For numbers the distance is the absolute difference, so Distance(3,
      ' 7) and Distance(7, 3) both give 4.
      If args(0).IsNumeric AndAlso args(1).IsNumeric Then
        Dim x As Double = args(0).VariantToDouble
        Dim y As Double = args(1).VariantToDouble
        Return New VAR_Double(Math.Abs(x - y))
      ElseIf args(0).VariantType = EH_VariantType.Point AndAlso args(1).VariantType = EH_VariantType.Point Then
        Dim vec0 As VAR_Point = CType(args(0), VAR_Point)
        Dim vec1 As VAR_Point = CType(args(1), VAR_Point)

        ' Squared component differences are summed and rooted: from (1, 1, 1) to (4, 5, 1) the
        ' terms are 9, 16 and 0, giving 5.
        Dim dSum_X As Double = System.Math.Pow(vec0.X - vec1.X, 2.0)
        Dim dSum_Y As Double = System.Math.Pow(vec0.Y - vec1.Y, 2.0)
        Dim dSum_Z As Double = System.Math.Pow(vec0.Z - vec1.Z, 2.0)
        Return New VAR_Double(Math.Sqrt(dSum_X + dSum_Y + dSum_Z))
      Else
        Me.ThrowSolverException(String.Format("Function {0} not defined for parameters {1} and {2}", Me.Name, args(0).VariantType, args(1).VariantType))
        Return New VAR_Null
      End If
    End Function
  End Class

  Public Class Function_Distance_Minkowski
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("MinkowskiDistance", "MinkowskiDistance(x, y, p)", "Returns the p-order Minkowski distance between two numbers or vectors", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 2, 3) = False Then Return New VAR_Null

      ' With two arguments the order defaults to 2, the Euclidean case. A third argument is
      ' rounded to an Integer by Convert.ToInt32, which rounds halves to even: 2.4 and 2.5 both
      ' become 2, and 0.4 becomes 0 and is rejected. The order is validated before the operands
      ' are inspected.
      Dim order As Integer = 2
      If args.Count = 3 Then
        If args(2).IsNumeric = False Then
          Me.ThrowSolverException(String.Format("Function {0} requires a numeric order parameter", Me.Name))
          Return New VAR_Null
        End If
        order = Convert.ToInt32(args(2).VariantToDouble)
        If (order < 1) Then
          Me.ThrowSolverException("Minkowski order must be larger than zero")
          Return New VAR_Null
        End If
      End If

      If args(0).IsNumeric AndAlso args(1).IsNumeric Then
        Dim x As Double = args(0).VariantToDouble
        Dim y As Double = args(1).VariantToDouble

        ' Raising to the order and then taking the order-th root gives back |x - y|, up to
        ' floating rounding, for any order.
        Dim h As Double = Math.Pow(Math.Abs(x - y), order)
        Return New VAR_Double(Math.Pow(h, 1.0 / order))
      ElseIf args(0).VariantType = EH_VariantType.Point AndAlso args(1).VariantType = EH_VariantType.Point Then
        Dim vec0 As VAR_Point = CType(args(0), VAR_Point)
        Dim vec1 As VAR_Point = CType(args(1), VAR_Point)

        ' The absolute values keep odd orders from letting negative terms cancel. From (0, 0, 0)
        ' to (1, 2, 3), order 1 sums to 6, while order 2 gives the Euclidean distance. Very large
        ' differences with a high order can overflow to infinity before the root is taken.
        Dim dSum_X As Double = System.Math.Pow(Math.Abs(vec0.X - vec1.X), order)
        Dim dSum_Y As Double = System.Math.Pow(Math.Abs(vec0.Y - vec1.Y), order)
        Dim dSum_Z As Double = System.Math.Pow(Math.Abs(vec0.Z - vec1.Z), order)
        Return New VAR_Double(Math.Pow(dSum_X + dSum_Y + dSum_Z, 1.0 / order))
      Else
        Me.ThrowSolverException(String.Format("Function {0} not defined for parameters {1} and {2}", Me.Name, args(0).VariantType, args(1).VariantType))
        Return New VAR_Null
      End If
    End Function
  End Class

End Namespace
