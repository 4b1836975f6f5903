' Shows a dialog listing expression-parser functions: callers add one row per function with
' RegisterFunction, whose three cells are name, signature and description, and pressing Escape
' cancels the dialog.
Imports Grasshopper.Kernel.Expressions

Namespace GUI
  Public Class EH_ParserFunctionViewer

    Private Sub EH_ParserFunctionViewer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
      EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)
    End Sub
    Private Sub EH_ParserFunctionViewer_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
      ' Setting DialogResult closes the form when it is shown modally.
      If e.KeyCode = Keys.Escape Then Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Public Sub RegisterFunction(ByVal nFunc As IEH_ParserFunction)
      Dim LVI As New ListViewItem(New String() {nFunc.FriendlyName, nFunc.Signature, nFunc.Description})
      lstFunctions.Items.Add(LVI)
    End Sub

  End Class
End Namespace
