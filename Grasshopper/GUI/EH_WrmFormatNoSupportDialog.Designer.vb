Namespace GUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EH_WrmFormatNoSupportDialog
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.tblButtons = New System.Windows.Forms.TableLayoutPanel
    Me.btnCancel = New System.Windows.Forms.Button
    Me.btnOK = New System.Windows.Forms.Button
    Me.lblIcon = New System.Windows.Forms.Label
    Me.lblMessage = New System.Windows.Forms.Label
    Me.tblButtons.SuspendLayout()
    Me.SuspendLayout()
    '
    'tblButtons
    '
    Me.tblButtons.ColumnCount = 5
    Me.tblButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.tblButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
    Me.tblButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
    Me.tblButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
    Me.tblButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.tblButtons.Controls.Add(Me.btnCancel, 3, 0)
    Me.tblButtons.Controls.Add(Me.btnOK, 1, 0)
    Me.tblButtons.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.tblButtons.Location = New System.Drawing.Point(5, 89)
    Me.tblButtons.Name = "tblButtons"
    Me.tblButtons.RowCount = 1
    Me.tblButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.tblButtons.Size = New System.Drawing.Size(291, 32)
    Me.tblButtons.TabIndex = 0
    '
    'btnCancel
    '
    Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.btnCancel.Dock = System.Windows.Forms.DockStyle.Fill
    Me.btnCancel.Location = New System.Drawing.Point(150, 8)
    Me.btnCancel.Margin = New System.Windows.Forms.Padding(0, 8, 0, 0)
    Me.btnCancel.Name = "btnCancel"
    Me.btnCancel.Size = New System.Drawing.Size(80, 24)
    Me.btnCancel.TabIndex = 1
    Me.btnCancel.Text = "Cancel"
    Me.btnCancel.UseVisualStyleBackColor = True
    '
    'btnOK
    '
    Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.btnOK.Dock = System.Windows.Forms.DockStyle.Fill
    Me.btnOK.Location = New System.Drawing.Point(60, 8)
    Me.btnOK.Margin = New System.Windows.Forms.Padding(0, 8, 0, 0)
    Me.btnOK.Name = "btnOK"
    Me.btnOK.Size = New System.Drawing.Size(80, 24)
    Me.btnOK.TabIndex = 0
    Me.btnOK.Text = "OK"
    Me.btnOK.UseVisualStyleBackColor = True
    '
    'lblIcon
    '
    Me.lblIcon.Dock = System.Windows.Forms.DockStyle.Left
    Me.lblIcon.Image = Global.Grasshopper.My.Resources.Resources.WrmFingersCrossed
    Me.lblIcon.Location = New System.Drawing.Point(5, 5)
    Me.lblIcon.Name = "lblIcon"
    Me.lblIcon.Size = New System.Drawing.Size(70, 84)
    Me.lblIcon.TabIndex = 1
    '
    'lblMessage
    '
    Me.lblMessage.Dock = System.Windows.Forms.DockStyle.Fill
    Me.lblMessage.Location = New System.Drawing.Point(75, 5)
    Me.lblMessage.Name = "lblMessage"
    Me.lblMessage.Size = New System.Drawing.Size(221, 84)
    Me.lblMessage.TabIndex = 2
    Me.lblMessage.Text = "msg..."
    Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'EH_WrmFormatNoSupportDialog
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(301, 126)
    Me.Controls.Add(Me.lblMessage)
    Me.Controls.Add(Me.lblIcon)
    Me.Controls.Add(Me.tblButtons)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "EH_WrmFormatNoSupportDialog"
    Me.Padding = New System.Windows.Forms.Padding(5)
    Me.ShowIcon = False
    Me.ShowInTaskbar = False
    Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
    Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
    Me.Text = "Legacy Format Warning"
    Me.tblButtons.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents tblButtons As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents btnCancel As System.Windows.Forms.Button
  Friend WithEvents btnOK As System.Windows.Forms.Button
  Friend WithEvents lblIcon As System.Windows.Forms.Label
  Friend WithEvents lblMessage As System.Windows.Forms.Label

End Class
End Namespace
