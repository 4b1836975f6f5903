' Applies the default text rendering fix to the dialog's controls when the mesher settings form
' loads.
Imports System
Imports System.Windows.Forms
Imports Grasshopper.GUI

Namespace MeshUtil
Public Class RhMesherSettingsDialog

  Private Sub RhMesherSettingsdialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)
  End Sub
End Class
End Namespace
