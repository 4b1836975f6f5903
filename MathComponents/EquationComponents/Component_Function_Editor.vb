' Evaluates a user-typed expression against a fixed set of named variable inputs and sends the
' result to one generic output. The abstract base registers the expression input first and then
' one optional variant input for each name a subclass returns from InputVariableNames, so every
' input after index 0 is a variable. On each solve it collects variable values by parameter
' nickname. It rewrites and tokenises the expression only when the raw text differs from the last
' solve, then evaluates the stored symbol queue with a new parser. The eight concrete classes
' differ only in name, icon, GUID and variable list, and double-clicking the component body opens
' the expression editor of the first input.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Expressions
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Attributes

Imports Grasshopper.GUI.Canvas

Namespace EquationComponents
    ''' <summary>
    ''' Base for every expression component below; subclasses supply an icon, a GUID and the
    ''' variable names, while solving, caching and editing all live here.
    ''' </summary>
    Public MustInherit Class Component_AbstractFunction
        Inherits Grasshopper.Kernel.EH_Component

#Region " Component Info "
        Protected Sub New(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String)
            ' The category and subcategory are fixed here, so every derived component lands under
            ' Scalar > Expressions and a subclass only chooses name, nickname and description.
            MyBase.New(sName, sAbbreviation, sDescription, "Scalar", "Expressions")
        End Sub
        Public MustOverride Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Public MustOverride Overrides ReadOnly Property ComponentGuid() As System.Guid
#End Region

#Region " Input and Output "
        ''' <summary>
        ''' These names become the nicknames of the variable inputs, and through those nicknames the
        ''' identifiers the expression may use; their order sets the input order. Returning Nothing
        ''' leaves the component with only the expression input.
        ''' </summary>
        Protected MustOverride ReadOnly Property InputVariableNames() As String()
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
            '--> First register expression
            Dim p_Expression As New Parameter_ExpressionString()
            ' Registered first so it sits at index 0: SolveInstance reads the expression from
            ' index 0 and RespondToMouseDoubleClick casts InputParams(0) to this type, so no input
            ' may be inserted before it.
            pManager.RegisterParam(p_Expression, "Function", "F", "Expression to solve", False)

            Dim sVariables() As String = InputVariableNames
            If sVariables Is Nothing Then Return

            Dim iCount As Integer = 0
            For Each sVariable As String In sVariables
                ' One-based counter used only in the description: with {"x","y"} the inputs are
                ' described as Variable #1 and Variable #2.
                iCount += 1
                Dim p_Variable As New Parameter_ExpressionVariant()
                ' Optional so an unconnected variable does not block the solve; SolveInstance
                ' substitutes a null variant for it.
                p_Variable.OptionalParameter = True
                ' For "x" this gives a parameter named "Variable x" with nickname "x"; the solver
                ' binds the nickname, not the name, so a user renaming the nickname changes the
                ' identifier the expression must use.
                pManager.RegisterParam(p_Variable, String.Format("Variable {0}", sVariable), sVariable, "Variable #" & iCount, False)
            Next sVariable

        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
            ' Generic because the parser may return any variant type, not only a number.
            pManager.Register_GenericParam("Result", "r", "Expression result")
        End Sub
#End Region

#Region " Expression Cache "
        ''' <summary>
        ''' Raw, un-rewritten text of the last tokenised expression; it is the cache key compared on
        ''' every solve, and starting as Nothing means the first solve with a non-empty expression
        ''' always builds the cache.
        ''' </summary>
        Protected m_CachedExpression As String = Nothing
        ''' <summary>
        ''' Symbol queue built from the rewritten form of m_CachedExpression; it is evaluated on
        ''' every solve and replaced only when the raw expression text changes.
        ''' </summary>
        Protected m_CachedQueue As System.Collections.Generic.Queue(Of EH_ParserSymbol)
#End Region

#Region " Solution "
        ''' <summary>
        ''' Reads the expression, binds each variable input by nickname, reuses or rebuilds the
        ''' cached symbol queue, evaluates it and writes the result to output 0; a null result or an
        ''' exception becomes a runtime message instead of a value.
        ''' </summary>
        Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
            '--> Find Expression Input
            Dim eh_Expression As EH_String = Nothing
            ' Missing data, a null item or an empty string each end the solve with no output and
            ' no message.
            If Not iData.GetData(Of EH_String)(0, eh_Expression) Then Return
            If eh_Expression Is Nothing Then Return
            If eh_Expression.Length = 0 Then Return

            '--> Validate User Input Variables
            For Each p As IEH_Param In MyBase.InputParams
                ' Only variable inputs are checked, by nickname, because users can rename them; an
                ' invalid name adds an error message, but the solve still goes on to evaluation.
                If TypeOf p Is Parameter_ExpressionVariant Then
                    If Not EH_ExpressionParser.IsValidVariableName(p.NickName) Then
                        AddRuntimeMessage(EH_RuntimeMessageLevel.Error, _
                                           String.Format("Parameter name {0} is not a valid expression syntax variable name", p.NickName))
                    End If
                End If
            Next p

            '--> Create User Variable Collector
            Dim lVariableNames As New System.Collections.Generic.List(Of String)
            Dim lVariableValues As New System.Collections.Generic.List(Of IEH_ParserVariant)
            ' Iterates by index rather than For Each because the same iParam is needed to fetch
            ' data from iData, whose indices follow the input parameter order.
            For iParam As Integer = 0 To MyBase.InputParams.Count - 1
                If TypeOf MyBase.InputParams(iParam) Is Parameter_ExpressionVariant Then
                    Dim eh_V As IEH_ParserVariant = Nothing
                    lVariableNames.Add(MyBase.InputParams(iParam).NickName)
                    ' The Boolean result is ignored; a missing value leaves eh_V as Nothing, which
                    ' the next line handles.
                    iData.GetData(Of IEH_ParserVariant)(iParam, eh_V)
                    ' Replacing Nothing with a null variant keeps lVariableNames and
                    ' lVariableValues the same length and index-aligned, which the AddVariable
                    ' loop relies on, and still defines the variable for the parser.
                    If eh_V Is Nothing Then eh_V = New VAR_Null()
                    lVariableValues.Add(eh_V)

                End If
            Next iParam

            '--> Create Expression Parser
            Dim Parser As EH_ExpressionParser = New EH_ExpressionParser()

            '--> Cleanup Expression For Fast Operations
            If Not eh_Expression.Value.Equals(m_CachedExpression) Then
                ' Saved before eh_Expression is overwritten so the cache key is the text the user
                ' typed; the next comparison is made against raw input, so the key must be raw
                ' too.
                Dim sRawExpression As String = eh_Expression.Value
                eh_Expression = New EH_String(EH_ExpressionSyntaxWriter.RewriteAll(eh_Expression.Value))
                ' Tokenises the rewritten expression once; the queue is kept on the component and
                ' reused by later parsers for as long as the raw text stays the same.
                Parser.CacheSymbols(eh_Expression.Value)
                m_CachedQueue = Parser.CachedSymbols()
                m_CachedExpression = sRawExpression
            End If

            '--> Parse Expression
            Try
                '--> Register named variables
                For i As Integer = 0 To lVariableNames.Count - 1
                    ' Variables are bound again on every solve because the parser is created per
                    ' solve and carries nothing from earlier runs.
                    Parser.AddVariable(lVariableNames(i), lVariableValues(i))
                Next i
                ' Evaluates the stored queue instead of re-parsing the string, so when only the
                ' variable values change, no tokenising is repeated.
                Dim Result As IEH_ParserVariant = Parser.Evaluate(m_CachedQueue)

                '--> Return Results
                If Result.VariantType = EH_VariantType.Null Then
                    ' Builds a readout of the inputs for the warning: values printing as 1 and 2
                    ' give " 1, 2," and, after the trailing comma is trimmed, " 1, 2".
                    Dim Exp As String = ""
                    For Each V As IEH_ParserVariant In lVariableValues
                        Exp &= String.Format(" {0},", V.VariantToString())
                    Next V
                    Exp = Exp.TrimEnd(",".ToCharArray)
                    AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, String.Format("Equation failed to return a value for: {0}", Exp))
                    ' Nothing is written to the output when the result is null, so this solve
                    ' yields no item.
                    Return
                End If
                iData.SetData(0, Result)

            Catch ex As Exception
                ' Same readout as the null branch, so the error message shows which variable
                ' values made parsing or evaluation throw.
                Dim Exp As String = ""
                For Each V As IEH_ParserVariant In lVariableValues
                    Exp &= String.Format(" {0},", V.VariantToString())
                Next V
                Exp = Exp.TrimEnd(",".ToCharArray)
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, String.Format("Expression generated an error for ({0}): {1}", Exp, ex.Message))
            End Try

        End Sub
#End Region

#Region " Attribute Based Editing "
        ''' <summary>
        ''' Opens the expression editor when the double-click lands inside the component's object
        ''' box; clicks outside it return Ignore.
        ''' </summary>
        Public Overrides Function RespondToMouseDoubleClick(ByVal sender As EH_Canvas, ByVal e As Grasshopper.GUI.EH_CanvasMouseEvent) As EH_ObjectResponse
            ' Requires the attributes to be EH_ComponentAttributes; DirectCast throws otherwise.
            Dim CA As EH_ComponentAttributes = DirectCast(MyBase.Attributes, EH_ComponentAttributes)
            If CA.ObjectBox.Contains(e.CanvasLocation) Then
                ' Depends on RegisterInputParams registering the expression input first.
                Dim expParam As Parameter_ExpressionString = DirectCast(MyBase.InputParams(0), Parameter_ExpressionString)
                expParam.DisplayExpressionEditor()
                Return EH_ObjectResponse.Handled
            End If
            Return EH_ObjectResponse.Ignore
        End Function
#End Region

    End Class
    ''' <summary>
    ''' Single-variable expression component; all behaviour comes from the base, and the class only
    ''' supplies naming, icon, GUID and the variable x.
    ''' </summary>
    Public Class Component_Function_X
        Inherits Component_AbstractFunction

#Region " Component Info "
        Public Sub New()
            MyBase.New("F1", "F(x)", _
                       "A function of a single variable; {x}.")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_F1
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                ' Fixed GUID; each component class in this namespace returns a different one.
                Return New System.Guid("{0B7D1129-7B88-4322-AAD3-56FD1036A8F6}")
            End Get
        End Property
#End Region

#Region " Input and Output "
        Protected Overrides ReadOnly Property InputVariableNames() As String()
            Get
                ' One name, so the component has two inputs: the expression at index 0 and x at
                ' index 1.
                Return New String() {"x"}
            End Get
        End Property
#End Region

    End Class
    ''' <summary>
    ''' Same pattern as Component_Function_X, with variables x and y.
    ''' </summary>
    Public Class Component_Function_XY
        Inherits Component_AbstractFunction

#Region " Component Info "
        Public Sub New()
            MyBase.New("F2", "F(x,y)", _
                       "A function of two variables; {x,y}")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_F2
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{00EC9ECD-4E1D-45ba-A8FC-DFF716DBD9E4}")
            End Get
        End Property
#End Region

#Region " Input and Output "
        Protected Overrides ReadOnly Property InputVariableNames() As String()
            Get
                Return New String() {"x", "y"}
            End Get
        End Property

#End Region

    End Class
    ''' <summary>
    ''' Same pattern with variables x, y and z.
    ''' </summary>
    Public Class Component_Function_XYZ
        Inherits Component_AbstractFunction

#Region " Component Info "
        Public Sub New()
            MyBase.New("F3", "F(x,y,z)", _
                       "A function of three variables; {x,y,z}.")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_F3
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{2F77B45B-034D-4053-8872-F38D87CBC676}")
            End Get
        End Property
#End Region

#Region " Input and Output "
        Protected Overrides ReadOnly Property InputVariableNames() As String()
            Get
                Return New String() {"x", "y", "z"}
            End Get
        End Property

#End Region

    End Class
    ''' <summary>
    ''' Same pattern with variables a, b, c and d.
    ''' </summary>
    Public Class Component_Function_ABCD
        Inherits Component_AbstractFunction

#Region " Component Info "
        Public Sub New()
            MyBase.New("F4", "F(a,b,c,d)", _
                       "A function of four variables; {a,b,c,d}.")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_F4
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{07EFD5E1-D7F4-4205-AB99-83E68175564E}")
            End Get
        End Property
#End Region

#Region " Input and Output "
        Protected Overrides ReadOnly Property InputVariableNames() As String()
            Get
                Return New String() {"a", "b", "c", "d"}
            End Get
        End Property

#End Region

    End Class
    ''' <summary>
    ''' Same pattern with a to d plus x.
    ''' </summary>
    Public Class Component_Function_ABCD_X
        Inherits Component_AbstractFunction

#Region " Component Info "
        Public Sub New()
            MyBase.New("F5", "F(a,b,c,d,x)", _
                       "A function of five variables; {a,b,c,d,x}.")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_F5
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{322F0E6E-D434-4d07-9F8D-F214BB248CB1}")
            End Get
        End Property
#End Region

#Region " Input and Output "
        Protected Overrides ReadOnly Property InputVariableNames() As String()
            Get
                Return New String() {"a", "b", "c", "d", "x"}
            End Get
        End Property

#End Region

    End Class
    ''' <summary>
    ''' Same pattern with a to d plus x and y.
    ''' </summary>
    Public Class Component_Function_ABCD_XY
        Inherits Component_AbstractFunction

#Region " Component Info "
        Public Sub New()
            MyBase.New("F6", "F(a,b,c,d,x,y)", _
                       "A function of six variables; {a,b,c,d,x,y}.")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_F6
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{4783B96F-6197-4058-A688-B4BA04C00962}")
            End Get
        End Property
#End Region

#Region " Input and Output "
        Protected Overrides ReadOnly Property InputVariableNames() As String()
            Get
                Return New String() {"a", "b", "c", "d", "x", "y"}
            End Get
        End Property

#End Region

    End Class
    ''' <summary>
    ''' Same pattern with a to d plus x, y and z.
    ''' </summary>
    Public Class Component_Function_ABCD_XYZ
        Inherits Component_AbstractFunction

#Region " Component Info "
        Public Sub New()
            MyBase.New("F7", "F(a,b,c,d,x,y,z)", _
                       "A function of seven variables; {a,b,c,d,x,y,z}.")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_F7
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{E9628B21-49D6-4e56-900E-49F4BD4ADC85}")
            End Get
        End Property
#End Region

#Region " Input and Output "
        Protected Overrides ReadOnly Property InputVariableNames() As String()
            Get
                Return New String() {"a", "b", "c", "d", "x", "y", "z"}
            End Get
        End Property

#End Region

    End Class
    ''' <summary>
    ''' Same pattern with a to d plus w, x, y and z, the largest variable set here.
    ''' </summary>
    Public Class Component_Function_ABCD_WXYZ
        Inherits Component_AbstractFunction

#Region " Component Info "
        Public Sub New()
            MyBase.New("F8", "F(a,b,c,d,w,x,y,z)", _
                       "A function of eight variables; {a,b,c,d,w,x,y,z}.")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_F8
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{F2A97AC6-4F11-4c81-834D-50ECD782675C}")
            End Get
        End Property
#End Region

#Region " Input and Output "
        Protected Overrides ReadOnly Property InputVariableNames() As String()
            Get
                ' Eight names, so this component has nine inputs: the expression at index 0 and
                ' the variables a through z at indices 1 to 8.
                Return New String() {"a", "b", "c", "d", "w", "x", "y", "z"}
            End Get
        End Property

#End Region

    End Class

End Namespace
