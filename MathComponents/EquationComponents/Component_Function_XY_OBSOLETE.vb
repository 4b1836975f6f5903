' Evaluates a user-written expression in two numeric variables x and y and writes the numeric
' result. SolveInstance returns silently when a read fails or the script is empty. Otherwise it
' binds x and y on a new parser and evaluates. A non-numeric result or an exception becomes an
' error naming the input pair, with no output.
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Base
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Expressions

Imports System.Drawing

Namespace EquationComponents
  Public Class Component_Function_XY_OBSOLETE : Inherits EH_Component

#Region " Constructors "
    Public Sub New()
      MyBase.New("F(x,y) [OBSOLETE]", "F(x,y)", "A function of two variables x and y", "Scalar")
    End Sub
#End Region

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
      ' The script is input 0, x is input 1 and y is input 2, matching the GetData indices below.
      pManager.Register_StringParam("Function", "F", "The function script", "Sin(x) + Cos(y)", False)
      pManager.Register_DoubleParam("Variable x", "x", "The first variable", False)
      pManager.Register_DoubleParam("Variable y", "y", "The second variable", False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
      pManager.Register_DoubleParam("Result", "r", "Expression result")
    End Sub
    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.EH_Component.EH_IndexList)

      Dim expr As String = Nothing
      ' Each failed read returns at once, so only values that were read successfully reach the
      ' parser.
      Dim varx As Double = Double.NaN
      Dim vary As Double = Double.NaN
      If Not iData.GetData(0, expr) Then Return
      If Not iData.GetData(1, varx) Then Return
      If Not iData.GetData(2, vary) Then Return

      If expr Is Nothing Then Return
      If expr.Length = 0 Then Return

      Dim ep As New EH_ExpressionParser

      Try
        ' For example, x=0, y=0 with the default script gives Sin(0)+Cos(0) = 0+1 = 1.
        ep.AddVariable("x", varx)
        ep.AddVariable("y", vary)

        Dim out As IEH_ParserVariant = ep.Evaluate(expr)
        ' Only a numeric variant is written; VariantToDouble turns it into the Double the output
        ' expects.
        If out.IsNumeric Then
          iData.SetData(0, out.VariantToDouble)
        Else
          AddRuntimeMessage(EH_RuntimeMessageLevel.Error, String.Format("Equation failed to return a number for: ({0},{1})", varx, vary))
        End If
      Catch ex As Exception
        ' Errors raised while binding or evaluating are caught here and reported with the input
        ' pair.
        AddRuntimeMessage(EH_RuntimeMessageLevel.Error, String.Format("Equation generated an error for ({0},{1}): {2}", varx, vary, ex.Message))
      End Try


    End Sub

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return Nothing
      End Get
    End Property
    Public Overrides ReadOnly Property ExposeInUI() As Boolean
      Get
        Return False
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        ' A new Guid is built from the same literal on every call, so the value is always
        ' identical.
        Return New Guid("{D2B10B82-F612-4763-91CA-0CBDBE276171}")
      End Get
    End Property

  End Class
End Namespace
