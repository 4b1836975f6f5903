Namespace GUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EH_FolderPathBrowser
  Inherits System.Windows.Forms.UserControl

  'UserControl overrides dispose to clean up the component list.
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
    Me.txtPath = New System.Windows.Forms.TextBox
    Me.btnBrowse = New System.Windows.Forms.Button
    Me.SuspendLayout()
    '
    'txtPath
    '
    Me.txtPath.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.txtPath.Dock = System.Windows.Forms.DockStyle.Fill
    Me.txtPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtPath.Location = New System.Drawing.Point(0, 0)
    Me.txtPath.Name = "txtPath"
    Me.txtPath.Size = New System.Drawing.Size(376, 15)
    Me.txtPath.TabIndex = 0
    '
    'btnBrowse
    '
    Me.btnBrowse.BackColor = System.Drawing.SystemColors.Control
    Me.btnBrowse.Dock = System.Windows.Forms.DockStyle.Right
    Me.btnBrowse.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.btnBrowse.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(178, Byte))
    Me.btnBrowse.Location = New System.Drawing.Point(376, 0)
    Me.btnBrowse.Name = "btnBrowse"
    Me.btnBrowse.Size = New System.Drawing.Size(18, 18)
    Me.btnBrowse.TabIndex = 1
    Me.btnBrowse.Text = "…"
    Me.btnBrowse.TextAlign = System.Drawing.ContentAlignment.BottomCenter
    Me.btnBrowse.UseVisualStyleBackColor = False
    '
    'EH_FolderPathBrowser
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.SystemColors.Window
    Me.Controls.Add(Me.txtPath)
    Me.Controls.Add(Me.btnBrowse)
    Me.Name = "EH_FolderPathBrowser"
    Me.Size = New System.Drawing.Size(394, 18)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents txtPath As System.Windows.Forms.TextBox
  Friend WithEvents btnBrowse As System.Windows.Forms.Button

End Class
End Namespace
