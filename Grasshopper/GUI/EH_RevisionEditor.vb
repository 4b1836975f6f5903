Namespace GUI

  ''' <summary>
  ''' A dialog for the text of one definition revision; lblDate shows its date.
  ''' </summary>
  Public Class EH_RevisionEditor
    Inherits Form

    Friend WithEvents lblDate As Label
    Friend WithEvents txtRevision As TextBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button

    Public Sub New()
      lblDate = New Label() With {.Dock = DockStyle.Top, .Height = 20, .TextAlign = ContentAlignment.MiddleLeft}
      txtRevision = New TextBox() With {.Multiline = True, .AcceptsReturn = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}

      Dim pnlButtons As New Panel() With {.Dock = DockStyle.Bottom, .Size = New Size(400, 32)}
      btnOK = New Button() With {.Text = "OK", .DialogResult = DialogResult.OK, .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
      btnCancel = New Button() With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
      ' The buttons end at 315 and 395 in the 400-wide panel, and the Top and Right anchor keeps
      ' them at the right edge when the dialog is resized.
      btnOK.SetBounds(240, 4, 75, 24)
      btnCancel.SetBounds(320, 4, 75, 24)
      pnlButtons.Controls.Add(btnOK)
      pnlButtons.Controls.Add(btnCancel)

      ' Docking is applied from the last added control backwards, so the button panel and the
      ' label take their edges first and the fill text box gets the space that remains.
      Controls.Add(txtRevision)
      Controls.Add(lblDate)
      Controls.Add(pnlButtons)
      ' Escape closes the dialog with Cancel; no AcceptButton is set, so Enter in the multiline
      ' box adds a line break instead of closing.
      CancelButton = btnCancel
      ClientSize = New Size(400, 200)
      MinimizeBox = False
      MaximizeBox = False
      ShowInTaskbar = False
      StartPosition = FormStartPosition.Manual
      Text = "Revision"
    End Sub

    ''' <summary>
    ''' Selecting all on focus lets typing replace the existing text at once.
    ''' </summary>
    Private Sub txtRevision_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtRevision.GotFocus
      txtRevision.SelectAll()
    End Sub

  End Class

End Namespace
