' Evaluates an expression in six variables a, b, c, x, y and z, whose inputs may carry any data
' type. SolveInstance reads the expression, then reads inputs 1 to 6 as plain objects. It converts
' each one to a parser variant through ObjectToVariant and binds the variants by position to the
' letters in CNAMES. The result is mapped to the output by its variant kind; null results and
' exceptions become error messages. An unset or unconvertible variable input becomes VAR_Null
' rather than stopping the solve; only a missing or empty expression does that.
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Base
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Expressions
Imports Grasshopper.Kernel.Types

Imports System.Drawing

Namespace EquationComponents
  Public Class Component_Function_MassEval_OBSOLETE : Inherits EH_Component

#Region " Constructors "
    Public Sub New()
      MyBase.New("Evaluate Expression [OBSOLETE]", "Eval", "Evaluate an expression", "Logic")
    End Sub
#End Region

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
      pManager.Register_StringParam("Expression", "E", "The expression to evaluate", False)
      pManager.Register_GenericParam("Variable a", "a", "The first variable", False)
      pManager.Register_GenericParam("Variable b", "b", "The second variable", False)
      pManager.Register_GenericParam("Variable c", "c", "The third variable", False)
      pManager.Register_GenericParam("Variable x", "x", "The fourth variable", False)
      pManager.Register_GenericParam("Variable y", "y", "The fifth variable", False)
      pManager.Register_GenericParam("Variable z", "z", "The sixth variable", False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
      pManager.Register_GenericParam("Value", "V", "Expression result")
    End Sub
    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.EH_Component.EH_IndexList)

      Dim EXPR As String = Nothing
      Dim VARS As List(Of IEH_ParserVariant)
      ' These letters supply both the variable names and the loop bounds. GetUpperBound(0) is 5,
      ' so indices 0 to 5 map to inputs 1 to 6, which must follow the registration order above.
      Dim CNAMES() As Char = "abcxyz".ToCharArray

      If Not iData.GetData(0, EXPR) Then Return
      If EXPR Is Nothing Then Return
      If EXPR.Length = 0 Then Return


      VARS = New List(Of IEH_ParserVariant)
      For C As Integer = 0 To CNAMES.GetUpperBound(0)
        Dim OVAR As Object = Nothing
        ' The GetData result is not checked. If OVAR is still Nothing it is bound as VAR_Null, so
        ' every letter is defined even when its input is empty.
        iData.GetData(C + 1, OVAR)
        VARS.Add(ObjectToVariant(OVAR))
      Next

      Dim EP As New EH_ExpressionParser
      For I As Integer = 0 To CNAMES.GetUpperBound(0)
        ' VARS and CNAMES share indices, so VARS(0) is bound to a and VARS(3) to x. Binding
        ' happens outside the Try, so an exception from AddVariable is not caught by it.
        EP.AddVariable(CNAMES(I), VARS(I))
      Next

      Try

        Dim OUT As IEH_ParserVariant = EP.Evaluate(EXPR)
        If OUT Is Nothing Then
          AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Expression could not be evaluated")
          Return
        End If

        ' Each Case casts OUT to its matching VAR_ type. Unlisted kinds produce neither output nor
        ' message.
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
            ' A point result leaves as an On3dVector built from its X, Y and Z.
            iData.SetData(0, New RMA.OpenNURBS.On3dVector(P.X, P.Y, P.Z))
          Case EH_VariantType.Plane
            Dim P As VAR_Plane = CType(OUT, VAR_Plane)
            iData.SetData(0, New RMA.OpenNURBS.OnPlane(P))
        End Select

      Catch ex As Exception
        AddRuntimeMessage(EH_RuntimeMessageLevel.Error, String.Format("Expression generated an error: {0}", ex.Message))
      End Try

    End Sub

    Protected Function ObjectToVariant(ByVal [in] As Object) As IEH_ParserVariant
      If TypeOf [in] Is EH_Object Then [in] = DirectCast([in], EH_Object).Value
      If [in] Is Nothing Then Return New VAR_Null

      If TypeOf [in] Is String Then
        Return New VAR_String(CType([in], String))
      ElseIf TypeOf [in] Is Double Then
        Return New VAR_Double(CType([in], Double))
      ElseIf TypeOf [in] Is Integer Then
        Return New VAR_Integer(CType([in], Integer))
      ElseIf TypeOf [in] Is Boolean Then
        Return New VAR_Boolean(CType([in], Boolean))
      End If

      Dim P As RMA.OpenNURBS.On3dPoint = EH_DataConverter.ToOn3dPoint([in])
      If P IsNot Nothing Then
        Return New VAR_Point(P.x, P.y, P.z)
      End If

      Dim D As Double
      If EH_DataConverter.ToDouble([in], D) Then
        Return New VAR_Double(D)
      End If

      Return New VAR_Null()

    End Function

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
        Return New Guid("{655C5F2F-1E40-42b8-A93A-F05032794449}")
      End Get
    End Property

  End Class
End Namespace
