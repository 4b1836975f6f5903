' Shows a modal dialog naming the file a save will use instead of the *.wrm format, fixing its
' text rendering and centring it on the editor when it loads.
Imports System.Windows.Forms
Imports System.IO
Imports System.Drawing.Drawing2D
Imports Grasshopper.GUI.Base

Namespace GUI
Public Class EH_WrmFormatNoSupportDialog

  Private Sub EH_WrmFormatNoSupportDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)
    EH_FormPlacementUtil.CenterFormOnEditor(Me, True)
  End Sub

  Public Shared Function ShowWarningDialog(ByVal new_file_path As String) As System.Windows.Forms.DialogResult
    Using dlg = New EH_WrmFormatNoSupportDialog
    dlg.lblMessage.Text = String.Format("Your file will be saved as ""{0}"" ", Path.GetFileName(new_file_path)) & _
                           "as the *.wrm format is no longer supported." & vbNewLine & vbNewLine & _
                           "You will not lose any data."
    ' The Using block disposes the dialog after ShowDialog returns, so callers get only the
    ' result.
    Return dlg.ShowDialog
    End Using
  End Function

End Class
End Namespace
