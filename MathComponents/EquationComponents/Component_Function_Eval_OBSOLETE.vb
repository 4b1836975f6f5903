' Evaluates a standalone expression with no bound variables and passes the result to a generic
' output whose type depends on what the parser returned. SolveInstance skips empty text and
' evaluates on a new EH_ExpressionParser. It maps boolean, double, integer, string, point and
' plane results to matching values. A Nothing result, a null variant or an exception becomes an
' error message instead of output.
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Base
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Expressions
Imports Grasshopper.Kernel.Types

Imports System.Drawing

Namespace EquationComponents
  Public Class Component_Function_Eval_OBSOLETE : Inherits EH_Component

#Region " Constructors "
    Public Sub New()
      MyBase.New("Eval [OBSOLETE]", "Eval", "Evaluate an expression", "Scalar")
    End Sub
#End Region

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
      ' No variables are added in SolveInstance, so names in the default text such as pi and e
      ' must be resolved by the parser itself.
      pManager.Register_StringParam("Expression", "E", "The expression to evaluate", "Sin(0.5*pi) * e", False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
      pManager.Register_GenericParam("Value", "V", "Expression value")
    End Sub
    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.EH_Component.EH_IndexList)
      Dim EXPR As String = Nothing
      If Not iData.GetData(0, EXPR) Then Return
      If EXPR Is Nothing Then Return
      If EXPR.Length = 0 Then Return

      Dim EP As New EH_ExpressionParser

      Try
        Dim OUT As IEH_ParserVariant = EP.Evaluate(EXPR)
        ' This guard runs before VariantType is read; otherwise reading it would throw and the
        ' Catch would report a less specific message.
        If OUT Is Nothing Then
          AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Expression could not be evaluated")
          Return
        End If

        ' Each Case casts OUT to the VAR_ type matching its VariantType. A kind not listed here
        ' sets no output and raises no message.
        Select Case OUT.VariantType
          Case EH_VariantType.Null_
            AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Expression returned a NULL value")
          Case EH_VariantType.Boolean
            iData.SetData(0, CType(OUT, VAR_Boolean).Value)
          Case EH_VariantType.Double
            iData.SetData(0, CType(OUT, VAR_Double).Value)
          Case EH_VariantType.Integer
            iData.SetData(0, CType(OUT, VAR_Integer).Value)
          Case EH_VariantType.String
            iData.SetData(0, CType(OUT, VAR_String).Value)
          Case EH_VariantType.Point
            Dim P As VAR_Point = CType(OUT, VAR_Point)
            ' A point result is passed on as an On3dVector built from its X, Y and Z.
            iData.SetData(0, New RMA.OpenNURBS.On3dVector(P.X, P.Y, P.Z))
          Case EH_VariantType.Plane
            Dim P As VAR_Plane = CType(OUT, VAR_Plane)
            ' A plane result is passed to the OnPlane constructor as is.
            iData.SetData(0, New RMA.OpenNURBS.OnPlane(P))
        End Select

      Catch ex As Exception
        AddRuntimeMessage(EH_RuntimeMessageLevel.Error, String.Format("Expression generated an error: {0}", ex.Message))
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
        Return New Guid("{579C9F8C-6FB6-419b-8086-523A2DC99E8A}")
      End Get
    End Property

  End Class
End Namespace
