' Evaluates a user-written expression in four numeric variables a, b, c and d and writes the
' numeric result to the single output. SolveInstance reads the expression and the four doubles in
' input order, then binds them on a fresh EH_ExpressionParser and evaluates. It stops silently
' when any read fails, any value is NaN or the text is empty. Non-numeric results and thrown
' exceptions become error messages that quote the inputs, and no output is set.
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Base
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Expressions

Imports System.Drawing

Namespace EquationComponents
  Public Class Component_Function_ABCD_OBSOLETE : Inherits EH_Component

#Region " Constructors "
    Public Sub New()
      MyBase.New("F(a,b,c,d) [OBSOLETE]", "F(a,b,c,d)", "A function of four variables a, b, c and d", "Scalar")
    End Sub
#End Region

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
      ' Registration order fixes the indices SolveInstance reads: the script is input 0 and a to d
      ' are inputs 1 to 4.
      pManager.Register_StringParam("Function", "F", "The function script", "Sin(a+b) + Cos(c-d)", False)
      pManager.Register_DoubleParam("Variable a", "a", "The first variable", 0.0, False)
      pManager.Register_DoubleParam("Variable b", "b", "The second variable", 0.0, False)
      pManager.Register_DoubleParam("Variable c", "c", "The third variable", 0.0, False)
      pManager.Register_DoubleParam("Variable d", "d", "The fourth variable", 0.0, False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
      pManager.Register_DoubleParam("Result R", "R", "Equation solution")
    End Sub
    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.EH_Component.EH_IndexList)

      Dim expr As String = Nothing
      ' The variables start as NaN, so a value still NaN after reading is rejected by the check
      ' below along with NaN inputs.
      Dim vara As Double = Double.NaN
      Dim varb As Double = Double.NaN
      Dim varc As Double = Double.NaN
      Dim vard As Double = Double.NaN
      If Not iData.GetData(0, expr) Then Return
      If Not iData.GetData(1, vara) Then Return
      If Not iData.GetData(2, varb) Then Return
      If Not iData.GetData(3, varc) Then Return
      If Not iData.GetData(4, vard) Then Return

      ' A NaN variable or a missing script ends the solve with no message and no output, unlike an
      ' evaluation error, which is reported.
      If (Double.IsNaN(vara)) Or (Double.IsNaN(varb)) Or (Double.IsNaN(varc)) Or (Double.IsNaN(vard)) Or (expr Is Nothing) Then Return
      If expr.Length = 0 Then Return

      ' A new parser is created for each solve, so variable bindings from one iteration never
      ' carry into the next.
      Dim ep As New EH_ExpressionParser

      Try
        ep.AddVariable("a", vara)
        ep.AddVariable("b", varb)
        ep.AddVariable("c", varc)
        ep.AddVariable("d", vard)

        Dim out As IEH_ParserVariant = ep.Evaluate(expr)

        ' IsNumeric decides between output and error. For example, a=1, b=2, c=3, d=3 with the
        ' default script gives Sin(3)+Cos(0) ≈ 0.1411+1 = 1.1411.
        If out.IsNumeric Then
          iData.SetData(0, out.VariantToDouble)
        Else
          AddRuntimeMessage(EH_RuntimeMessageLevel.Error, String.Format("Equation failed to return a number for: ({0},{1},{2},{3})", vara, varb, varc, vard))
        End If
      Catch ex As Exception
        ' Exceptions from binding or evaluation land here and are reported with the input tuple so
        ' the failing iteration can be identified.
        AddRuntimeMessage(EH_RuntimeMessageLevel.Error, String.Format("Equation generated an error for ({0},{1},{2},{3}): {4}", vara, varb, varc, vard, ex.Message))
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
        Return New Guid("{0F3A13D4-5BB7-499e-9B57-56BB6DCE93FD}")
      End Get
    End Property

  End Class
End Namespace
