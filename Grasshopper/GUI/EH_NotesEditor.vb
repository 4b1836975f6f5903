Namespace GUI

  ''' <summary>
  ''' A dialog for editing a block of text (panel notes, cluster comments).
  ''' </summary>
  Public Class EH_NotesEditor
    Inherits Form

    Friend WithEvents txtNotes As TextBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button

    Public Sub New()
      txtNotes = New TextBox()
      txtNotes.Multiline = True
      txtNotes.AcceptsReturn = True
      ' Tab inserts a tab character instead of moving focus.
      txtNotes.AcceptsTab = True
      txtNotes.ScrollBars = ScrollBars.Both
      ' Without wrapping, long lines scroll horizontally.
      txtNotes.WordWrap = False
      txtNotes.Dock = DockStyle.Fill

      Dim pnlButtons As New Panel()
      pnlButtons.Dock = DockStyle.Bottom
      pnlButtons.Size = New Size(400, 32)
      btnOK = New Button() With {.Text = "OK", .DialogResult = DialogResult.OK, .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
      btnCancel = New Button() With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
      btnCancel.SetBounds(320, 4, 75, 24)
      btnOK.SetBounds(240, 4, 75, 24)
      pnlButtons.Controls.Add(btnOK)
      pnlButtons.Controls.Add(btnCancel)

      ' The Fill box is added before the bottom panel, so it is docked after the panel and does
      ' not cover it.
      Controls.Add(txtNotes)
      Controls.Add(pnlButtons)
      ' No AcceptButton is set, because Enter inserts a new line; OK needs a click, and Escape
      ' cancels.
      CancelButton = btnCancel
      ClientSize = New Size(400, 300)
      MinimizeBox = False
      MaximizeBox = False
      ShowInTaskbar = False
      ' The caller sets Location before showing the dialog.
      StartPosition = FormStartPosition.Manual
      Text = "Notes"
    End Sub

  End Class

End Namespace
