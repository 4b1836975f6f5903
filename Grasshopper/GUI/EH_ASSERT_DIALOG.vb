' Hosts a dialog that shows an assertion message above a list of stack frames, one row per
' AddFrame call. The message panel's height is recomputed from the measured text whenever the form
' loads or is resized. Pressing Escape cancels the dialog.
Namespace GUI

Public Class EH_ASSERT_DIALOG

    Private Sub EH_ASSERT_DIALOG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)
        lstStack.BackColor = RibbonControl.EH_RibbonPainter.OffsetColour(SystemColors.Control, 30)


        AdjustMessageLabel()
    End Sub
    Private Sub EH_ASSERT_DIALOG_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' On a form shown with ShowDialog, setting DialogResult closes it, so Escape closes the
        ' dialog and returns Cancel.
        If (e.KeyCode = Keys.Escape) Then _
          Me.DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub

    Public Property Message() As String
        Get
            Return Me.lblMessage.Text
        End Get
        Set(ByVal value As String)
            Me.lblMessage.Text = value
        End Set
    End Property
    Public Sub AddFrame(ByVal method As String, ByVal type As String, ByVal file As String, ByVal line As String)
        ' Example: type "Foo", method "Bar", file "a.vb" and line ":12" give the row "Foo.Bar()"
        ' and "a.vb:12", with nothing inserted between file and line.
        Dim meth As String = String.Format("{0}.{1}()", type, method)
        Dim fil As String = String.Format("{0}{1}", file, line)
        Dim lvi As New ListViewItem(New String(1) {meth, fil})
        Me.lstStack.Items.Add(lvi)
    End Sub

    Private Sub EH_ASSERT_DIALOG_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        AdjustMessageLabel()
    End Sub
    Protected Sub AdjustMessageLabel()
        ' Measures the text wrapped to the label's width and never goes below 50. If the text
        ' measures 80 and the label is 50 high, the panel grows by 30; shorter text shrinks it
        ' back toward the 50 minimum.
        Dim iMinHeight As Int32 = Math.Max(CInt(Kernel.EH_FontServer.MeasureString(lblMessage.Text, lblMessage.Font, lblMessage.Width).Height), 50)
        If (iMinHeight = lblMessage.Height) Then Return
        pnlMessage.Height += (iMinHeight - lblMessage.Height)
    End Sub
End Class

End Namespace
