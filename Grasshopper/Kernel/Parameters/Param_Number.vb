' Defines a number parameter whose values can be typed at the Rhino command line, set as a single
' persistent value through a menu text box, and post-processed by an optional expression. The
' string m_sExpression is the shared state. The Expression menu text box and the Expression Editor
' set it, OnVolatileDataCollected evaluates it for each collected value with the parameter's
' NickName bound to that value, and both serialization formats persist it. Nothing, rather than an
' empty string, means there is no expression, and every edit expires the solution so that the
' expression is reapplied.
Imports Grasshopper.Display
Imports Grasshopper.GUI
Imports Grasshopper.GUI.HTML
Imports Grasshopper.Plugin
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Expressions

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace Kernel.Parameters
    Public Class Param_Number : Inherits EH_PersistentParam(Of EH_Number)

#Region "Constructor"

        Public Sub New()
            MyBase.New(New EH_InstanceDescription("Number", "Num", "Represents a list of double precision floating point numbers", "Params", "Primitive"), False)
        End Sub

#End Region

#Region "Managed EH_Number instantiator"

        Protected Overrides Function InstantiateT() As EH_Number
            Return New EH_Number
        End Function

#End Region

#Region "MRhinoGet methods to prompt for values"

        ''' <summary>
        ''' If an EH_Number is passed in, its Value is updated in place; a new instance is created
        ''' only when value is Nothing. Any outcome other than a typed number is reported as cancel.
        ''' </summary>
        Protected Overrides Function Prompt_Singular(ByRef value As EH_Number) As IRhinoCommand.result
            Dim gtr As New RMA.Rhino.MRhinoGetNumber
            gtr.SetCommandPrompt("New numeric value")

            If gtr.GetNumber = IRhinoGet.result.number Then
                If value Is Nothing Then
                    value = New EH_Number(gtr.Number)
                Else
                    value.Value = gtr.Number
                End If
                Return IRhinoCommand.result.success
            Else
                Return IRhinoCommand.result.cancel
            End If
        End Function

        ''' <summary>
        ''' The loop prompts until Enter or a cancel. i counts the prompts, so the first prompt has
        ''' its own wording, and Enter at the very first prompt cancels because no number has been
        ''' given. For example, typing 3, then 7, then Enter adds two values and returns success.
        ''' Values already added stay in the caller's list if a later prompt is cancelled.
        ''' </summary>
        Protected Overrides Function Prompt_Plural(ByVal value As List(Of EH_Number)) As IRhinoCommand.result
            Dim gtr As New RMA.Rhino.MRhinoGetNumber
            gtr.AcceptNothing(True)
            Dim i As Integer = 0
            While True
                i += 1
                If i = 1 Then
                    gtr.SetCommandPrompt("Specify first numeric value")
                Else
                    gtr.SetCommandPrompt("Specify numeric value " & "#" & EH_DataConverter.ToNumericString(i) & " or press Enter to accept")
                End If
                Select Case gtr.GetNumber
                    Case IRhinoGet.result.number
                        value.Add(New EH_Number(gtr.Number))
                    Case IRhinoGet.result.nothing
                        If i = 1 Then Return IRhinoCommand.result.cancel
                        Return IRhinoCommand.result.success
                    Case Else
                        Return IRhinoCommand.result.cancel
                End Select
            End While
        End Function

#End Region

#Region "Menu"
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_DoubleParameter
            End Get
        End Property

        Public Overrides Sub Menu_AppendDerivedItems(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)
            MyBase.Menu_AppendDerivedItems(iMenu)
            If Kind = EH_ParamKind.Output Then Return
            EH_DefinitionObject.Menu_AppendSeparator(iMenu)
            ' When there is no expression, the text box shows an empty string.
            Dim string_Expression As String = m_sExpression
            If string_Expression Is Nothing Then string_Expression = ""
            Dim ExpressionItem As ToolStripMenuItem = EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "Expression", Nothing, Nothing, Nothing, True, False)
            EH_DefinitionObject.Menu_AppendGenericMenuItem(ExpressionItem.DropDown, "Expression Editor", AddressOf Menu_ExpressionEditorClick, My.Resources.Function_x, Nothing, True, False)
            EH_DefinitionObject.Menu_AppendGenericTextItem(ExpressionItem.DropDown, string_Expression, AddressOf Menu_ExpressionItemKeyDown, Nothing, True, 200, True)
            EH_DefinitionObject.Menu_AppendSeparator(iMenu)
        End Sub

        ''' <summary>
        ''' On Enter, the typed text is normalized with RewriteForGraphicInterface, written back
        ''' into the box, and stored. A result of length zero sets the expression to Nothing, which
        ''' makes OnVolatileDataCollected skip post-processing. Escape closes the menus and leaves
        ''' the expression unchanged.
        ''' </summary>
        Protected Sub Menu_ExpressionItemKeyDown(ByVal sender As EH_MenuTextBoxCollection, ByVal e As System.Windows.Forms.KeyEventArgs)
            Select Case e.KeyCode
                Case Keys.Enter
                    Dim string_Expression As String = sender.Text
                    string_Expression = EH_ExpressionSyntaxWriter.RewriteForGraphicInterface(string_Expression)
                    sender.Text = string_Expression
                    If string_Expression.Length = 0 Then
                        m_sExpression = Nothing
                    Else
                        m_sExpression = string_Expression
                    End If
                    OnSolutionExpired(True)
                    e.Handled = True
                Case Keys.Escape
                    sender.CloseEntireMenuStructure()
                    e.Handled = True
            End Select
        End Sub

        ''' <summary>
        ''' The editor receives the current expression and a variable named after NickName. That
        ''' variable holds the first volatile value, or 1.0 when there is no data, so the editor has
        ''' a sample input. The edited text is stored only when the dialog returns OK, but the
        ''' solution is expired whatever the result.
        ''' </summary>
        Protected Sub Menu_ExpressionEditorClick(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim ee As New EH_ExpressionEditor
            ee.PreviewDelegate = AddressOf ExpressionEditorPreviewButtonClicked
            ee.Expression = m_sExpression
            Dim dVal As Double = 1.0
            If m_VolatileData.Count > 0 Then dVal = m_VolatileData(0).Value
            ee.Variables.Add(Me.NickName, New VAR_Double(dVal))
            EH_FormPlacementUtil.CenterFormOnCursor(ee, True)
            Dim dr As DialogResult = ee.ShowDialog()
            If dr = Windows.Forms.DialogResult.OK Then
                m_sExpression = ee.Expression
                If m_sExpression.Length = 0 Then m_sExpression = Nothing
            End If
            OnSolutionExpired(True)
        End Sub

        ''' <summary>
        ''' The candidate expression is swapped in, a forced solution is run with it, and then the
        ''' previous expression is restored, so a preview does not commit the change. The restore
        ''' must come after NewSolution, because the candidate has to be in place while that
        ''' solution runs.
        ''' </summary>
        Protected Sub ExpressionEditorPreviewButtonClicked(ByVal sExpression As String)
            Dim prev As String = m_sExpression
            m_sExpression = sExpression
            If m_sExpression.Length = 0 Then m_sExpression = Nothing
            OnSolutionExpired(False)
            Definition.NewSolution(False, EH_SolutionCause.ForceUpdate)
            m_sExpression = prev
        End Sub

        ''' <summary>
        ''' The text box is prefilled only when there is exactly one persistent value; with zero or
        ''' several values it starts empty.
        ''' </summary>
        Protected Overrides Function Menu_CustomSingleValueItem() As System.Windows.Forms.ToolStripMenuItem
            Dim string_Point As String = ""
            If Me.PersistentDataCount = 1 Then
                string_Point = PersistentData(0).ToString
            End If
            Dim iItem As New System.Windows.Forms.ToolStripMenuItem("Set " & Me.TypeName)
            Dim iTextBox As ToolStripTextBox = EH_DefinitionObject.Menu_AppendGenericTextItem(iItem.DropDown, string_Point, AddressOf Menu_SingleDoubleValueKeyDown, AddressOf Menu_SingleDoubleValueTextChanged, True, 200, True)
            Return iItem
        End Function

        ''' <summary>
        ''' The text turns red while it cannot be parsed, checked with a throwaway EH_Number proxy.
        ''' Empty text keeps the normal colour because pressing Enter on empty text simply clears
        ''' the persistent data.
        ''' </summary>
        Protected Sub Menu_SingleDoubleValueTextChanged(ByVal sender As EH_MenuTextBoxCollection, ByVal iText As String)
            If iText.Length = 0 Then
                sender.TextBoxItem.ForeColor = System.Drawing.SystemColors.WindowText
            Else
                Dim pParse As IEH_GooProxy = New EH_Number(0.0).EmitProxy
                Dim bSuccess As Boolean = pParse.FromString(iText)
                If bSuccess Then
                    sender.TextBoxItem.ForeColor = System.Drawing.SystemColors.WindowText
                Else
                    sender.TextBoxItem.ForeColor = Drawing.Color.Red
                End If
            End If
        End Sub

        ''' <summary>
        ''' Enter always clears the persistent data first. A value is added back only if the text
        ''' parses, so empty or unparsable text leaves no persistent value. The number stored is a
        ''' duplicate taken from the proxy's owner.
        ''' </summary>
        Protected Sub Menu_SingleDoubleValueKeyDown(ByVal sender As EH_MenuTextBoxCollection, ByVal e As System.Windows.Forms.KeyEventArgs)
            Select Case e.KeyCode
                Case Keys.Enter
                    e.Handled = True
                    Me.ClearPersistentData()

                    Dim string_Value As String = sender.Text
                    If string_Value.Length > 0 Then
                        Dim pParse As IEH_GooProxy = New EH_Number(0.0).EmitProxy
                        Dim bSuccess As Boolean = pParse.FromString(string_Value)
                        If bSuccess Then
                            Me.PersistentData.Add(DirectCast(pParse.ProxyOwner, EH_Number).DuplicateNumber)
                        End If
                    End If
                    OnSolutionExpired(True)
                Case Keys.Escape
                    sender.CloseEntireMenuStructure()
            End Select
        End Sub

#End Region

#Region "Expression post-processing"

        Private m_sExpression As String = Nothing
        ''' <summary>
        ''' This runs after volatile data is collected, and it returns straight away when there is
        ''' no expression. The NickName must be a valid variable name, because the expression refers
        ''' to each value by that name.
        ''' </summary>
        Protected Overrides Sub OnVolatileDataCollected()
            If String.IsNullOrEmpty(Me.m_sExpression) Then Return
            If EH_ExpressionParser.IsValidVariableName(Me.NickName) = False Then
                Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Parameter name does not conform to expression syntax variable naming rules. If you want to use Expressions in this parameter you'll have to change the name.")
            Else
                Try
                    Dim sExp As String = EH_ExpressionSyntaxWriter.RewriteForEvaluator(m_sExpression)
                    Dim parser As New EH_ExpressionParser
                    parser.CacheSymbols(sExp)

                    ' Symbols are cached once for the whole list. For each item, only that item's
                    ' value is bound before evaluating. For example, with an expression that
                    ' doubles its variable, 1.5 becomes 3.0.
                    For i As Integer = 0 To m_VolatileData.Count - 1
                        parser.ClearVariables()
                        parser.AddVariable(NickName, m_VolatileData(i).Value)
                        Dim Value As IEH_ParserVariant = parser.Evaluate
                        ' A non-numeric result is replaced by NaN and a warning rather than
                        ' removed, so list length and indices stay aligned with the upstream data.
                        If Value.IsNumeric = True Then
                            m_VolatileData(i) = New EH_Number(Value.VariantToDouble)
                        Else
                            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, String.Format("Expression did not return a numeric value for {0}", m_VolatileData(i)))
                            m_VolatileData(i) = New EH_Number(Double.NaN)
                        End If
                    Next

                Catch ex As Exception
                    ' An exception, including one thrown while rewriting or caching, ends the
                    ' loop. Entries already replaced keep their new values, and the remaining
                    ' entries keep their collected values.
                    Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Expression generated an error: " & ex.Message)
                End Try

            End If

        End Sub

#End Region

#Region "Help"
        Protected Friend Overrides Function HtmlHelp_Source() As String
            Dim HTML_Help As New EH_HtmlFormatter(Me)

            HTML_Help.Title = "Double parameter"
            HTML_Help.Description = "Represents a list of double-precision floating point values (it has got nothing to do with two of anything). Double parameters are capable of storing persistent data. You can set the persistent records through the parameter menu."
            HTML_Help.ContactURI = "contact@developer.example"
            HTML_Help.AddRemark("Values that pass through this parameter can be post-processed by any expression by setting a custom expression string in the parameter menu. Note that expressions can result in invalid numbers (Logarithms and Square roots of negative numbers for example). <BR> " & vbCrLf & "If the result of an expression is not a valid number, the corresponding data entry will be set to #NaN, but it will not be removed from the data set in order to avoid list mismaching down the line.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)

            HTML_Help.AddRemark("Double parameters accept data in multiple formats. When confronted with numeric data (both integer types and floating point types), an accurate conversion takes place. When confronted with Strings, a textual evaluation is performed.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)
            HTML_Help.AddRemark("If confronted with uncastable data, the parameter will contain an error message for each failed conversion", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)

            Return HTML_Help.HtmlFormat()
        End Function

#End Region

#Region "Custom Serialization Functions"
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{3E8CA6BE-FDA8-4aaf-B5C0-3C54C8BB7312}")
            End Get
        End Property

#Region "Version 0.1.0"

        Public Overrides Function Write_WRM(ByVal iWriter As Grasshopper.Archive.IEH_ArchiveWriter) As Boolean
            ' If the base write fails, this returns False before writing anything more. The
            ' expression is always written, as an empty string when absent, so that Read_WRM can
            ' read a string unconditionally.
            If MyBase.Write_WRM(iWriter) = False Then Return False

            Dim string_Expression As String = m_sExpression
            If string_Expression Is Nothing Then string_Expression = ""

            iWriter.WriteString(string_Expression)

            Return True
        End Function

        Public Overrides Function Read_WRM(ByVal iReader As Grasshopper.Archive.IEH_ArchiveReader) As Boolean
            If MyBase.Read_WRM(iReader) = False Then Return False

            ' An empty or null stored string maps back to Nothing, which keeps the convention that
            ' Nothing means no expression.
            Dim string_Expression As String = iReader.ReadString
            If String.IsNullOrEmpty(string_Expression) Then
                m_sExpression = Nothing
            Else
                m_sExpression = string_Expression
            End If

            Return True
        End Function

#End Region

#Region "Version 0.2.5"

        Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
            Dim bResult As Boolean = MyBase.Write(writer)

            ' The key is written only when an expression exists. Read treats a missing key as
            ' having no expression.
            If String.IsNullOrEmpty(m_sExpression) = False Then
                writer.SetString("ParamExpression", m_sExpression)
            End If

            Return bResult
        End Function

        Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
            Dim bResult As Boolean = MyBase.Read(reader)

            If reader.ItemExists("ParamExpression") Then
                m_sExpression = reader.GetString("ParamExpression")
            Else
                m_sExpression = Nothing
            End If

            Return bResult
        End Function

#End Region

#End Region

    End Class

End Namespace
