' Evaluates a user-written expression in three numeric variables x, y and z and writes the numeric
' result to the single output. SolveInstance returns silently when any input read fails or the
' script is empty. Otherwise it binds the three doubles on a new parser and evaluates. Non-numeric
' results and exceptions are reported as errors that quote the input triple, and the output is
' left unset.
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Base
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Expressions

Imports System.Drawing

Namespace EquationComponents
  Public Class Component_Function_XYZ_OBSOLETE : Inherits EH_Component

#Region " Constructors "
    Public Sub New()
      MyBase.New("F(x,y,z) [OBSOLETE]", "F(x,y,z)", "A function of three variables x, y and z", "Scalar")
    End Sub
#End Region

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
      ' The script is input 0 and x, y and z are inputs 1 to 3, matching the indices used by
      ' GetData in SolveInstance.
      pManager.Register_StringParam("Function", "F", "The function script", "Sin(x) + Cos(y) + z^2", False)
      pManager.Register_DoubleParam("Variable x", "x", "The first variable", False)
      pManager.Register_DoubleParam("Variable y", "y", "The second variable", False)
      pManager.Register_DoubleParam("Variable z", "z", "The third variable", False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
      pManager.Register_DoubleParam("Result", "r", "Expression result")
    End Sub
    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.EH_Component.EH_IndexList)

      Dim expr As String = Nothing
      ' The NaN initial values are never tested here, so a NaN that a successful read delivers is
      ' bound and evaluated like any other double.
      Dim varx As Double = Double.NaN
      Dim vary As Double = Double.NaN
      Dim varz As Double = Double.NaN
      If Not iData.GetData(0, expr) Then Return
      If Not iData.GetData(1, varx) Then Return
      If Not iData.GetData(2, vary) Then Return
      If Not iData.GetData(3, varz) Then Return

      If expr Is Nothing Then Return
      If expr.Length = 0 Then Return

      Dim ep As New EH_ExpressionParser

      Try
        ' The names bound here are the only variables the script can use. For example, x=0, y=0,
        ' z=2 with the default script gives Sin(0)+Cos(0)+2^2 = 0+1+4 = 5.
        ep.AddVariable("x", varx)
        ep.AddVariable("y", vary)
        ep.AddVariable("z", varz)

        Dim out As IEH_ParserVariant = ep.Evaluate(expr)
        If out.IsNumeric Then
          ' VariantToDouble converts the numeric variant to the Double the output parameter
          ' carries.
          iData.SetData(0, out.VariantToDouble)
        Else
          AddRuntimeMessage(EH_RuntimeMessageLevel.Error, String.Format("Equation failed to return a number for: ({0},{1},{2})", varx, vary, varz))
        End If
      Catch ex As Exception
        ' Exceptions from binding or evaluating are reported with the input values, and no output
        ' is set.
        AddRuntimeMessage(EH_RuntimeMessageLevel.Error, String.Format("Equation generated an error for ({0},{1},{2}): {3}", varx, vary, varz, ex.Message))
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
        Return New Guid("{E1C4BCCC-4ECF-4f18-885D-DFD8983E572A}")
      End Get
    End Property

  End Class
End Namespace
