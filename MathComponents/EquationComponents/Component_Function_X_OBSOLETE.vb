' Evaluates a user-written expression in one numeric variable x and writes the numeric result to
' the output. SolveInstance returns silently on a failed read or an empty script. It then binds x
' on a new parser, evaluates, and writes the number or reports an error.
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Base
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Expressions

Imports System.Drawing

Namespace EquationComponents
  Public Class Component_Function_X_OBSOLETE : Inherits EH_Component

#Region " Constructors "
    Public Sub New()
      MyBase.New("F(x) [OBSOLETE]", "F(x)", "A function of a single variable x (OBSOLETE)", "Scalar")
    End Sub
#End Region

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
      pManager.Register_StringParam("Function", "F", "The function script", "Sin(x) + 2", False)
      ' The script is input 0 and x is input 1, matching the GetData indices in SolveInstance.
      pManager.Register_DoubleParam("Variable X", "x", "The variable to solve", False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
      pManager.Register_DoubleParam("Result Y", "y", "Equation solution")
    End Sub
    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.EH_Component.EH_IndexList)

      Dim expr As String = Nothing
      Dim varx As Double = Double.NaN
      If Not iData.GetData(0, expr) Then Return
      If Not iData.GetData(1, varx) Then Return

      If expr Is Nothing Then Return
      If expr.Length = 0 Then Return

      Dim ep As New EH_ExpressionParser

      Try
        ' For example, x=0 with the default script gives Sin(0)+2 = 2, and x ≈ 1.5708 (half pi)
        ' gives 1+2 = 3.
        ep.AddVariable("x", varx)
        Dim out As IEH_ParserVariant = ep.Evaluate(expr)

        If out.IsNumeric Then
          iData.SetData(0, out.VariantToDouble)
        Else
          ' Here x is joined with & rather than formatted, so Visual Basic's default
          ' Double-to-string conversion supplies the text.
          AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Equation failed to return a number for: " & varx)
        End If
      Catch ex As Exception
        ' Exceptions from binding or evaluating are reported with x, and the output stays unset.
        AddRuntimeMessage(EH_RuntimeMessageLevel.Error, String.Format("Equation generated an error for ({0}): {1}", varx, ex.Message))
      End Try


    End Sub

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return Nothing
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        ' A new Guid is built from the same literal on every call, so the value is always
        ' identical.
        Return New Guid("{D3E721B4-F5EA-4e40-85FC-B68616939E47}")
      End Get
    End Property
    Public Overrides ReadOnly Property ExposeInUI() As Boolean
      Get
        Return False
      End Get
    End Property

  End Class
End Namespace
