' Integer parameter with persistent values, command-line prompts and an optional expression
' applied to each incoming value. The expression text in m_sExpression is set from the
' context-menu text box or the expression editor, and each of these expires the solution. Once
' volatile data is collected, OnVolatileDataCollected evaluates the expression per item, with the
' parameter's nickname bound to that item's value, and replaces the item with the integer, rounded
' or clamped result. The same text is saved and restored both by the WRM archive methods and by
' the GH_IO Write/Read pair, with Nothing meaning no expression.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms

Imports RMA.Rhino

Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Expressions
Imports Grasshopper.Kernel.Components
Imports Grasshopper.GUI
Imports Grasshopper.GUI.HTML

Imports Grasshopper.Kernel.Parameters

Namespace Kernel.Parameters
  Public Class Param_Integer
    Inherits EH_PersistentParam(Of EH_Integer)

#Region " Constructors "

    Public Sub New()
      MyBase.New(New EH_InstanceDescription("Integer", "Int", "Represents a list of Integer numbers", "Params", "Primitive"), False)

      ' No expression at start, so OnVolatileDataCollected returns at once and data passes through
      ' unchanged.
      m_sExpression = Nothing
    End Sub

#End Region

#Region " Properties "

    Protected Overrides Function InstantiateT() As EH_Integer
      Return New EH_Integer
    End Function

    ''' <summary>
    ''' A ByRef value of Nothing is replaced by a new EH_Integer; otherwise the existing instance is
    ''' updated in place, so callers holding it see the new number. Any result other than a number,
    ''' such as Escape, gives cancel and leaves value as it was.
    ''' </summary>
    Protected Overrides Function Prompt_Singular(ByRef value As EH_Integer) As IRhinoCommand.result
      Dim rc As IRhinoGet.result
      Dim gi_NumberP As New MRhinoGetInteger
      gi_NumberP.SetCommandPrompt("New Integer value")
      rc = gi_NumberP.GetInteger()
      If rc = IRhinoGet.result.number Then
        If value Is Nothing Then
          value = New EH_Integer(gi_NumberP.Number)
        Else
          value.Value = gi_NumberP.Number
        End If

        Return IRhinoCommand.result.success
      End If

      Return IRhinoCommand.result.cancel

    End Function
    Protected Overrides Function Prompt_Plural(ByVal value As List(Of EH_Integer)) As IRhinoCommand.result
      Dim rc As IRhinoGet.result
      Dim iValueCount As Integer = 0
      Dim gi_NumberP As New MRhinoGetInteger
      ' Accepting an empty entry lets Enter end the loop, which arrives as
      ' IRhinoGet.result.nothing.
      gi_NumberP.AcceptNothing(True)

      ' Loops until Enter or a cancel; each number goes straight into the caller's list, so
      ' numbers entered before a cancel remain in it.
      While True
        iValueCount += 1

        If iValueCount = 1 Then
          gi_NumberP.SetCommandPrompt("Specify first Integer value")
        Else
          gi_NumberP.SetCommandPrompt(String.Format("Specify Integer value #{0} or press Enter to accept", EH_DataConverter.ToNumericString(iValueCount)))
        End If

        rc = gi_NumberP.GetNumber()

        Select Case rc
          Case IRhinoGet.result.number
            value.Add(New EH_Integer(gi_NumberP.Number))
          Case IRhinoGet.result.nothing
            ' Enter at the first prompt means no values were given, so the prompt cancels; later
            ' Enter accepts what was entered, e.g. 5, 7, Enter gives success with two items.
            If iValueCount = 1 Then
              Return IRhinoCommand.result.cancel
            Else
              Return IRhinoCommand.result.success
            End If
          Case IRhinoGet.result.option
            Return IRhinoCommand.result.cancel
          Case Else
            Return IRhinoCommand.result.cancel
        End Select
      End While

    End Function
    Protected Overrides Sub OnVolatileDataCollected()
      ' Nothing or an empty string means no post-processing for this solution.
      If String.IsNullOrEmpty(m_sExpression) Then Return

      ' The nickname is the variable name used inside the expression, so it must be a valid
      ' identifier; if not, an error is reported and the data is left unprocessed.
      If Not EH_ExpressionParser.IsValidVariableName(NickName) Then
        Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Parameter name does not conform to expression syntax variable naming rules. If you want to use Expressions in this parameter you'll have to change the name.")
        Return
      End If
      Try
        ' The expression is rewritten and its symbols cached once before the loop, so each item
        ' only needs its variable rebound and an Evaluate call.
        Dim sExpression As String = EH_ExpressionSyntaxWriter.RewriteForEvaluator(m_sExpression)
        Dim theParser As New EH_ExpressionParser
        theParser.CacheSymbols(sExpression)

        For I As Integer = 0 To m_VolatileData.Count - 1
          ' Clearing removes the previous item's binding so each evaluation sees only the current
          ' value.
          theParser.ClearVariables()

          theParser.AddVariable(Me.NickName, m_VolatileData(I).Value)
          Dim theResult As IEH_ParserVariant = theParser.Evaluate()
          ' An Integer result is used as is; any other numeric result goes through Double and is
          ' clamped below.
          If theResult.VariantType = EH_VariantType.Integer Then
            m_VolatileData(I) = New EH_Integer(CType(theResult, VAR_Integer).Value)
          ElseIf theResult.IsNumeric Then
            Dim dbl As Double = theResult.VariantToDouble
            ' Clamping to the Int32 range happens before Convert.ToInt32 so out-of-range results
            ' saturate, e.g. 3e9 becomes 2147483647. In range, Convert.ToInt32 rounds to the
            ' nearest integer with ties to even, so 2.5 gives 2 and 3.5 gives 4.
            If dbl < System.Int32.MinValue Then
              m_VolatileData(I) = New EH_Integer(System.Int32.MinValue)
            ElseIf dbl > System.Int32.MaxValue Then
              m_VolatileData(I) = New EH_Integer(System.Int32.MaxValue)
            Else
              m_VolatileData(I) = New EH_Integer(System.Convert.ToInt32(dbl))
            End If
          Else
            ' A non-numeric result warns and sets the item to 0 instead of removing it, keeping
            ' the list the same length as other inputs it is matched against.
            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, String.Format("Expression did not return a numeric value for: {0}", m_VolatileData(I)))
            m_VolatileData(I).Value = 0
          End If
        Next
      Catch ex As Exception
        Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, String.Format("Expression generated an error: {0}", ex.Message))
      End Try
    End Sub
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_IntegerParameter
      End Get
    End Property

#End Region

#Region " Menu Capabilities "

    ''' <summary>
    ''' Expression text; each setter turns an empty string into Nothing, so Nothing alone marks "no
    ''' expression".
    ''' </summary>
    Private m_sExpression As String
    Public Overrides Sub Menu_AppendDerivedItems(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)

      MyBase.Menu_AppendDerivedItems(iMenu)

      ' Output parameters get no expression menu; only inputs post-process their data.
      If Kind(False) = EH_ParamKind.Output Then Return
      EH_DefinitionObject.Menu_AppendSeparator(iMenu)


      ' The text box is given an empty string instead of Nothing when no expression is set.
      Dim sExpression As String = m_sExpression
      If sExpression Is Nothing Then sExpression = ""
      Dim ExpressionMenu As ToolStripMenuItem = EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "Expression", Nothing, Nothing, Nothing, True, False)
      EH_DefinitionObject.Menu_AppendGenericMenuItem(ExpressionMenu.DropDown, "Expression Editor", AddressOf Me.Menu_ExpressionEditorClick, My.Resources.Function_N, Nothing, True, False)
      EH_DefinitionObject.Menu_AppendGenericTextItem(ExpressionMenu.DropDown, sExpression, AddressOf Me.Menu_ExpressionItemKeyDown, Nothing, True, 200, True)

      EH_DefinitionObject.Menu_AppendSeparator(iMenu)
    End Sub
    Protected Sub Menu_ExpressionItemKeyDown(ByVal sender As EH_MenuTextBoxCollection, ByVal e As KeyEventArgs)
      Select Case e.KeyCode
        Case Keys.Enter
          e.Handled = True

          Dim sText As String = sender.Text
          ' Empty text clears the expression; either way the solution is expired so the data is
          ' recomputed with the new setting.
          If sText.Length = 0 Then
            m_sExpression = Nothing
          Else
            m_sExpression = sText
          End If
          MyBase.OnSolutionExpired(True)

        Case Keys.Escape
          ' Escape closes the whole menu and leaves the expression unchanged.
          sender.CloseEntireMenuStructure()

      End Select
    End Sub
    Protected Sub Menu_ExpressionEditorClick(ByVal sender As Object, ByVal e As EventArgs)

      Dim editor As New EH_ExpressionEditor
      editor.PreviewDelegate = AddressOf ExpressionEditorPreviewButtonClicked
      editor.Expression = m_sExpression

      ' The editor's sample variable takes the first volatile item's value, or 1 when there is no
      ' data, so its preview has an input of the right kind.
      Dim iCount As Integer = 1
      If m_VolatileData.Count > 0 Then iCount = m_VolatileData.Item(0).Value
      editor.Variables.Add(Me.NickName, New VAR_Integer(iCount))


      EH_FormPlacementUtil.CenterFormOnCursor(editor, True)

      Dim theResult As DialogResult = editor.ShowDialog()
      ' Only OK commits the editor text, but the solution is expired whatever the dialog returned.
      If theResult = Windows.Forms.DialogResult.OK Then
        m_sExpression = editor.txtExpression.Text
        If m_sExpression.Length = 0 Then m_sExpression = Nothing
      End If

      MyBase.OnSolutionExpired(True)


    End Sub
    ''' <summary>
    ''' Preview puts the candidate expression in place, forces a new solution so its results show,
    ''' then puts the stored expression back; the stored value changes only through OK or the menu
    ''' text box.
    ''' </summary>
    Protected Sub ExpressionEditorPreviewButtonClicked(ByVal sExpression As String)
      Dim sCurrentExpression As String = m_sExpression
      m_sExpression = sExpression
      If m_sExpression.Length = 0 Then m_sExpression = Nothing

      MyBase.OnSolutionExpired(False)
      Definition.NewSolution(False, EH_SolutionCause.ForceUpdate)
      m_sExpression = sCurrentExpression

    End Sub


    Protected Overrides Function Menu_CustomSingleValueItem() As System.Windows.Forms.ToolStripMenuItem

      Dim myValue As String = ""
      ' The text box is pre-filled only when there is exactly one persistent value; with zero or
      ' several it starts empty.
      If Me.PersistentDataCount = 1 Then myValue = Format(Me.PersistentData(0))
      Dim CascadeMenu As New ToolStripMenuItem(String.Format("Set {0}", Me.TypeName))
      Dim ValueItem As ToolStripTextBox = EH_DefinitionObject.Menu_AppendGenericTextItem(CascadeMenu.DropDown, myValue, AddressOf Me.Menu_SingleIntegerValueKeyDown, AddressOf Me.Menu_SingleIntegerValueTextChanged, True, 200, True)

      Return CascadeMenu
    End Function
    ''' <summary>
    ''' Colours the text red while typing when it cannot be parsed as an integer; empty text is
    ''' shown as valid because Enter on it simply clears the data.
    ''' </summary>
    Protected Sub Menu_SingleIntegerValueTextChanged(ByVal sender As EH_MenuTextBoxCollection, ByVal iText As String)
      If iText.Length = 0 Then
        CType(sender.TextBoxItem, ToolStripControlHost).ForeColor = SystemColors.WindowText
      Else
        Dim Proxy As IEH_GooProxy = New EH_Integer(0).EmitProxy
        If Proxy.FromString(iText) Then
          CType(sender.TextBoxItem, ToolStripControlHost).ForeColor = SystemColors.WindowText
        Else
          CType(sender.TextBoxItem, ToolStripControlHost).ForeColor = Color.Red
        End If
      End If
    End Sub
    Protected Sub Menu_SingleIntegerValueKeyDown(ByVal sender As EH_MenuTextBoxCollection, ByVal e As KeyEventArgs)
      Select Case e.KeyCode
        Case Keys.Enter
          e.Handled = True

          ' Enter replaces all persistent data: it is cleared first and then at most one parsed
          ' value is added, so empty or unparseable text leaves no persistent data.
          Me.ClearPersistentData()
          Dim sEntry As String = sender.Text
          If sEntry.Length > 0 Then
            Dim Proxy As IEH_GooProxy = New EH_Integer(0).EmitProxy
            If Proxy.FromString(sEntry) Then
              ' The parsed value is copied into a new EH_Integer instead of storing the proxy's
              ' owner.
              Me.PersistentData.Add(New EH_Integer(CType(Proxy.ProxyOwner, EH_Integer).Value))
            End If
          End If
          MyBase.OnSolutionExpired(True)

        Case Keys.Escape
          sender.CloseEntireMenuStructure()

      End Select
    End Sub

#End Region

#Region "Help"
    ''' <inheritdoc />
    ''' <remarks>In Html.</remarks>
    Protected Friend Overrides Function HtmlHelp_Source() As String
      Dim pFormat As New EH_HtmlFormatter(Me)
      pFormat.Title = "Integer parameter"
      pFormat.Description = "Represents a list of Integer numeric values. Integer parameters are capable of storing persistent data. You can set the persistent records through the parameter menu."
      pFormat.ContactURI = "contact@mail.example"

      pFormat.AddRemark("Integer values that pass through this parameter can be post-processed by any expression by setting a custom expression string in the parameter menu. Note that expressions can result in invalid numbers (Logarithms and Square roots of negative numbers for example). <BR> " & vbCrLf & _
      "If the result of an expression is not a valid number, the corresponding data entry will be set to zero and a warning will be added to the parameter. The value will not be removed from the data set in order to avoid list mismaching down the line.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)

      pFormat.AddRemark("Integer parameters accept data in multiple formats. " & _
      "When confronted with numeric data (both integer types and floating point types) a rounding conversion takes place. " & _
      "When confronted with Strings, a textual evaluation is performed. " & _
      "All floating point input is rounded to the nearest integer value.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)


      pFormat.AddRemark("If confronted with uncastable data, the parameter will contain an error message for each failed conversion", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)

      Return pFormat.HtmlFormat
    End Function
#End Region

#Region " Component Guid "

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{2E3AB970-8545-46bb-836C-1C11E5610BCE}")
      End Get
    End Property

#End Region

#Region " WRM IO "

    ''' <summary>
    ''' The expression follows the base data, and Read_WRM reads it back in the same order; Nothing
    ''' is written as an empty string, which Read_WRM turns back into Nothing.
    ''' </summary>
    Public Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean
      If Not MyBase.Write_WRM(iWriter) Then Return False

      Dim sExpression As String = m_sExpression
      If sExpression Is Nothing Then sExpression = ""
      iWriter.WriteString(sExpression)

      Return True
    End Function
    Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean
      If Not MyBase.Read_WRM(iReader) Then Return False

      Dim sExpression As String = iReader.ReadString
      If sExpression.Length = 0 Then sExpression = Nothing
      m_sExpression = sExpression

      Return True
    End Function

#End Region

#Region "Serialization"

    ''' <inheritdoc />
    Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
      Dim rc As Boolean = MyBase.Write(writer)

      ' The key is written only when an expression exists; Read treats a missing key as Nothing,
      ' so both states round-trip.
      If String.IsNullOrEmpty(Me.m_sExpression) = False Then
        writer.SetString("ParamExpression", Me.m_sExpression)
      End If

      Return rc
    End Function

    ''' <inheritdoc />
    Public Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
      ' The expression is read whatever the base read returned; the returned flag reflects only
      ' the base read.
      Dim rc As Boolean = MyBase.Read(reader)

      If reader.ItemExists("ParamExpression") = True Then
        Me.m_sExpression = reader.GetString("ParamExpression")
      Else
        Me.m_sExpression = Nothing
      End If

      Return rc
    End Function

#End Region

  End Class
End Namespace
