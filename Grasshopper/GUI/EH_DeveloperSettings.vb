Imports Grasshopper.Plugin

Namespace GUI

  ''' <summary>
  ''' Developer settings: extra component folders and how component assemblies are loaded.
  ''' OK writes them to the settings server; they apply the next time components are loaded.
  ''' </summary>
  Public Class EH_DeveloperSettings
    Inherits Form

    ''' <summary>
    ''' Each entry is one folder path string; the constructor fills the list by splitting the stored
    ''' setting on "|", and OK joins the entries with "|" again.
    ''' </summary>
    Friend WithEvents lstFolders As ListBox
    Friend WithEvents btnAddFolder As Button
    Friend WithEvents btnRemoveFolder As Button
    Friend WithEvents chkCOFF As CheckBox
    Friend WithEvents chkLegacy As CheckBox
    Friend WithEvents chkInvariant As CheckBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button

    ''' <summary>
    ''' Every control is created here with fixed pixel bounds instead of through a designer, and the
    ''' current settings are then read into them.
    ''' </summary>
    Public Sub New()
      Dim lblFolders As New Label() With {.Text = "Additional component folders:", .AutoSize = True}
      lblFolders.Location = New Point(8, 8)
      lstFolders = New ListBox() With {.IntegralHeight = False}
      lstFolders.SetBounds(8, 28, 300, 100)
      btnAddFolder = New Button() With {.Text = "Add..."}
      btnAddFolder.SetBounds(316, 28, 75, 24)
      btnRemoveFolder = New Button() With {.Text = "Remove"}
      btnRemoveFolder.SetBounds(316, 56, 75, 24)
      chkCOFF = New CheckBox() With {.Text = "Load assemblies from memory (COFF images)", .AutoSize = True, .Location = New Point(8, 136)}
      chkLegacy = New CheckBox() With {.Text = "Load legacy *.ehc assemblies", .AutoSize = True, .Location = New Point(8, 160)}
      chkInvariant = New CheckBox() With {.Text = "Enforce invariant culture", .AutoSize = True, .Location = New Point(8, 184)}
      ' Setting DialogResult on these buttons makes a click end ShowDialog with that result.
      ' Cancel has no handler, so nothing is written.
      btnOK = New Button() With {.Text = "OK", .DialogResult = DialogResult.OK}
      btnOK.SetBounds(236, 214, 75, 24)
      btnCancel = New Button() With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
      btnCancel.SetBounds(316, 214, 75, 24)

      Controls.AddRange(New Control() {lblFolders, lstFolders, btnAddFolder, btnRemoveFolder, chkCOFF, chkLegacy, chkInvariant, btnOK, btnCancel})
      AcceptButton = btnOK
      CancelButton = btnCancel
      ClientSize = New Size(400, 246)
      FormBorderStyle = FormBorderStyle.FixedDialog
      MinimizeBox = False
      MaximizeBox = False
      ShowInTaskbar = False
      StartPosition = FormStartPosition.CenterParent
      Text = "Developer settings"

      Dim settings As EH_SettingsServer = EH_InstanceServer.SettingsServer
      ' RemoveEmptyEntries makes a missing or empty setting give an empty list, and turns
      ' "C:\A||D:\B" into two entries rather than three.
      For Each folder As String In settings.GetValue("ComponentFolders", "").Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries)
        lstFolders.Items.Add(folder)
      Next
      ' The second argument is the default used when the key has never been saved, so a fresh
      ' install shows COFF and invariant culture checked and legacy loading unchecked.
      chkCOFF.Checked = settings.GetValue("LoadCOFFImages", True)
      chkLegacy.Checked = settings.GetValue("LoadLegacyEHCAssemblies", False)
      chkInvariant.Checked = settings.GetValue("EnforceInvariantCulture", True)
    End Sub

    Private Sub btnAddFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddFolder.Click
      Using dlg As New FolderBrowserDialog()
        ' If the folder browser is cancelled, the list is left unchanged.
        If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
        ' Contains compares exact, case-sensitive strings, so a path is skipped only when it
        ' matches an existing entry exactly.
        If Not lstFolders.Items.Contains(dlg.SelectedPath) Then lstFolders.Items.Add(dlg.SelectedPath)
      End Using
    End Sub
    Private Sub btnRemoveFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRemoveFolder.Click
      ' SelectedIndex is -1 when nothing is selected, and returning here avoids an out-of-range
      ' RemoveAt.
      If lstFolders.SelectedIndex < 0 Then Return
      lstFolders.Items.RemoveAt(lstFolders.SelectedIndex)
    End Sub

    ''' <summary>
    ''' The list is saved as one string, so "C:\A" and "D:\B" are stored as "C:\A|D:\B", and an
    ''' empty list is stored as "".
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
      Dim folders As New List(Of String)
      For Each folder As Object In lstFolders.Items
        folders.Add(folder.ToString())
      Next
      Dim settings As EH_SettingsServer = EH_InstanceServer.SettingsServer
      settings.SetValue("ComponentFolders", String.Join("|", folders.ToArray()))
      settings.SetValue("LoadCOFFImages", chkCOFF.Checked)
      settings.SetValue("LoadLegacyEHCAssemblies", chkLegacy.Checked)
      settings.SetValue("EnforceInvariantCulture", chkInvariant.Checked)
    End Sub

  End Class

End Namespace
