' Implements Unitize, which scales a point to unit length, and Define, which builds a vector from
' three numbers or a plane from two or three points. Define picks its builder from the argument
' count, and for three arguments from whether all are points or all are numbers. The builders rely
' on those checks and cast without further tests. Planes are built by copying point components
' into openNURBS point and vector objects and passing them to OnPlane.
Option Explicit On 
Option Strict On

Namespace Kernel.Expressions.Functions

  Public Class Function_Unitize
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Unitize", "[v]", "Returns a unit length vector", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 1) = False Then Return New VAR_Null
      If Me.ParameterType_SolverCheck(args, 0, EH_VariantType.Point) = False Then Return New VAR_Null

      Dim pt As VAR_Point = DirectCast(args(0), VAR_Point)
      ' Using the squared length lets the zero test run before any square root or division.
      Dim fNormal As Double = ((pt.X * pt.X) + (pt.Y * pt.Y) + (pt.Z * pt.Z))

      If fNormal = 0.0 Then
        Me.ThrowSolverException(String.Format("Function {0} not defined for zero-length vectors", Me.Name))
        Return New VAR_Null
      End If

      ' Multiplying by the reciprocal of the length scales each component: (3, 0, 4) has squared
      ' length 25 and factor 0.2, giving (0.6, 0, 0.8).
      fNormal = 1.0 / Math.Sqrt(fNormal)
      Return New VAR_Point(pt.X * fNormal, pt.Y * fNormal, pt.Z * fNormal)
    End Function
  End Class

  Public Class Function_Define
    Inherits EH_ParserFunction

    Public Sub New()
      MyBase.New("Define", "{a,b[,c]}", "Create a new vector or plane construct", Nothing)
    End Sub
    Public Overrides Function Run(args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Me.ParameterCount_SyntaxCheck(args, 2, 3) = False Then Return New VAR_Null

      ' Two points give a plane from an origin and a normal, three points give a plane from an
      ' origin and two directions, and three numbers give a vector. Any other mix of three
      ' arguments raises an error listing all three types.
      Select Case args.Count
        Case 2
          If Me.ParameterType_SolverCheck(args, 0, EH_VariantType.Point) = False Then Return New VAR_Null
          If Me.ParameterType_SolverCheck(args, 1, EH_VariantType.Point) = False Then Return New VAR_Null
          Return Define_Plane_ON(args)
        Case 3
          If args(0).VariantType = EH_VariantType.Point AndAlso
             args(1).VariantType = EH_VariantType.Point AndAlso
             args(2).VariantType = EH_VariantType.Point Then
            Return Define_Plane_OXY(args)
          ElseIf args(0).IsNumeric AndAlso
                 args(1).IsNumeric AndAlso
                 args(2).IsNumeric Then
            Return Define_Vector(args)
          Else
            Me.ThrowSolverException(String.Format("Function {0} not defined for parameter types ({1}, {2}, {3})", Me.Name, args(0).VariantType, args(1).VariantType, args(2).VariantType))
            Return New VAR_Null
          End If
        Case Else
          Me.ThrowSyntaxException(String.Format("Unknown exception in Function {0}", Me.Name))
          Return New VAR_Null
      End Select

    End Function

    Protected Function Define_Vector(ByVal args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      Dim x As Double = args(0).VariantToDouble
      Dim y As Double = args(1).VariantToDouble
      Dim z As Double = args(2).VariantToDouble
      Return New VAR_Point(x, y, z)
    End Function
    Protected Function Define_Plane_ON(ByVal args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      Dim pOrigin As VAR_Point = DirectCast(args(0), VAR_Point)
      Dim pNormal As VAR_Point = DirectCast(args(1), VAR_Point)

      ' The first point becomes the plane origin, and the second is passed as a normal direction,
      ' not as a second point on the plane.
      Dim vOrigin As New RMA.OpenNURBS.On3dPoint(pOrigin.X, pOrigin.Y, pOrigin.Z)
      Dim vNormal As New RMA.OpenNURBS.On3dVector(pNormal.X, pNormal.Y, pNormal.Z)
      Return New VAR_Plane(New RMA.OpenNURBS.OnPlane(vOrigin, vNormal))
    End Function
    Protected Function Define_Plane_OXY(ByVal args As System.Collections.Generic.List(Of IEH_ParserVariant)) As IEH_ParserVariant
      Dim pOrigin As VAR_Point = DirectCast(args(0), VAR_Point)
      Dim pPointX As VAR_Point = DirectCast(args(1), VAR_Point)
      Dim pPointY As VAR_Point = DirectCast(args(2), VAR_Point)

      Dim vOrigin As New RMA.OpenNURBS.On3dPoint(pOrigin.X, pOrigin.Y, pOrigin.Z)
      ' The coordinates of the second and third points are used directly as direction vectors, not
      ' as offsets from the first point.
      Dim vPointX As New RMA.OpenNURBS.On3dVector(pPointX.X, pPointX.Y, pPointX.Z)
      Dim vPointY As New RMA.OpenNURBS.On3dVector(pPointY.X, pPointY.Y, pPointY.Z)
      Return New VAR_Plane(New RMA.OpenNURBS.OnPlane(vOrigin, vPointX, vPointY))
    End Function

  End Class

End Namespace
