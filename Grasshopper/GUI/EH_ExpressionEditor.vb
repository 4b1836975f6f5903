Imports Grasshopper.Kernel.Expressions

Namespace GUI

  ''' <summary>
  ''' A dialog for editing an expression. It evaluates the expression with the given variables as
  ''' it is typed, and Preview hands the expression to PreviewDelegate (the owner runs a trial
  ''' solution with it).
  ''' </summary>
  Public Class EH_ExpressionEditor
    Inherits Form

    ''' <summary>
    ''' The owner gets the text exactly as typed, not a value, so its trial solution has to deal
    ''' with an expression that does not parse.
    ''' </summary>
    Public Delegate Sub EH_PreviewDelegate(ByVal sExpression As String)

    Friend WithEvents txtExpression As TextBox
    Friend WithEvents lblResult As Label
    Friend WithEvents btnPreview As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button

    ''' <summary>
    ''' Evaluate copies every entry into a new parser on each call, so entries added through
    ''' Variables take effect on the next keystroke or when the form is shown; with an empty
    ''' dictionary no variables are added.
    ''' </summary>
    Protected m_variables As New Dictionary(Of String, IEH_ParserVariant)
    Protected m_preview As EH_PreviewDelegate

    Public Sub New()
      txtExpression = New TextBox() With {.Dock = DockStyle.Top, .Font = New Font(FontFamily.GenericMonospace, 10.0F)}
      lblResult = New Label() With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.TopLeft, .Padding = New Padding(4)}

      Dim pnlButtons As New Panel() With {.Dock = DockStyle.Bottom, .Size = New Size(400, 32)}
      btnPreview = New Button() With {.Text = "Preview", .Anchor = AnchorStyles.Top Or AnchorStyles.Left}
      btnOK = New Button() With {.Text = "OK", .DialogResult = DialogResult.OK, .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
      btnCancel = New Button() With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
      btnPreview.SetBounds(4, 4, 75, 24)
      btnOK.SetBounds(240, 4, 75, 24)
      btnCancel.SetBounds(320, 4, 75, 24)
      ' Preview stays disabled until PreviewDelegate is given a delegate that is not Nothing.
      btnPreview.Enabled = False
      pnlButtons.Controls.Add(btnPreview)
      pnlButtons.Controls.Add(btnOK)
      pnlButtons.Controls.Add(btnCancel)

      ' The Fill label is added first so that it is docked last, after the bottom panel and the
      ' top box have taken their space; added later, it would cover them.
      Controls.Add(lblResult)
      Controls.Add(txtExpression)
      Controls.Add(pnlButtons)
      ' Enter in the single-line box presses OK and closes the dialog with DialogResult.OK.
      AcceptButton = btnOK
      CancelButton = btnCancel
      ClientSize = New Size(400, 120)
      MinimizeBox = False
      MaximizeBox = False
      ShowInTaskbar = False
      ' With a manual start position the form opens at its Location, which the caller has to set
      ' before showing it.
      StartPosition = FormStartPosition.Manual
      Text = "Expression editor"
    End Sub

    Public Property Expression() As String
      Get
        Return txtExpression.Text
      End Get
      Set(ByVal value As String)
        ' Assigning the text raises TextChanged, so every set also runs Evaluate with the
        ' variables present at that moment.
        If value Is Nothing Then value = String.Empty
        txtExpression.Text = value
      End Set
    End Property

    ''' <summary>
    ''' The variables the expression may use, with sample values.
    ''' </summary>
    Public ReadOnly Property Variables() As Dictionary(Of String, IEH_ParserVariant)
      Get
        Return m_variables
      End Get
    End Property

    Public WriteOnly Property PreviewDelegate() As EH_PreviewDelegate
      Set(ByVal value As EH_PreviewDelegate)
        m_preview = value
        ' Setting Nothing disables Preview again.
        btnPreview.Enabled = (value IsNot Nothing)
      End Set
    End Property

    Private Sub EH_ExpressionEditor_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
      ' Expression is often set before the Variables are filled, so this evaluates once more with
      ' the final variables.
      Evaluate()
    End Sub
    Private Sub txtExpression_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtExpression.TextChanged
      Evaluate()
    End Sub
    Private Sub btnPreview_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPreview.Click
      If m_preview IsNot Nothing Then m_preview(txtExpression.Text)
    End Sub

    ''' <summary>
    ''' Shows the value of the expression for the sample variables, or the error.
    ''' </summary>
    Protected Sub Evaluate()
      ' Empty text clears the label without building a parser, so an empty box shows neither a
      ' result nor an error.
      If String.IsNullOrEmpty(txtExpression.Text) Then
        lblResult.Text = String.Empty
        Return
      End If
      Try
        ' A new parser on every call means variables from earlier calls never linger.
        Dim parser As New EH_ExpressionParser(True)
        For Each kv As KeyValuePair(Of String, IEH_ParserVariant) In m_variables
          parser.AddVariable(kv.Key, kv.Value)
        Next
        Dim rc As IEH_ParserVariant = parser.Evaluate(txtExpression.Text)
        If rc Is Nothing Then
          lblResult.Text = "No result"
        Else
          lblResult.Text = "= " & rc.VariantToString()
        End If
      Catch ex As Exception
        ' An exception from adding variables or from evaluation shows its message here and does
        ' not leave the TextChanged handler; for example, a half-typed expression shows the parse
        ' error until it is complete.
        lblResult.Text = ex.Message
      End Try
    End Sub

  End Class

End Namespace
