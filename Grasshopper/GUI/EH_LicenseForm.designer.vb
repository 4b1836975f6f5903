Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms

Namespace GUI
  <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
  Partial Class EH_LicenseForm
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
      Me.pnlControls = New System.Windows.Forms.Panel()
      Me.chkEnableOK = New System.Windows.Forms.CheckBox()
      Me.btnOK = New System.Windows.Forms.Button()
      Me.pnlSep = New System.Windows.Forms.Panel()
      Me.btnCancel = New System.Windows.Forms.Button()
      Me.Panel1 = New System.Windows.Forms.Panel()
      Me.lblInfo = New System.Windows.Forms.Label()
      Me.pnlContent = New System.Windows.Forms.Panel()
      Me.htmlContent = New System.Windows.Forms.WebBrowser()
      Me.pnlControls.SuspendLayout()
      Me.Panel1.SuspendLayout()
      Me.pnlContent.SuspendLayout()
      Me.SuspendLayout()
      '
      'pnlControls
      '
      Me.pnlControls.Controls.Add(Me.chkEnableOK)
      Me.pnlControls.Controls.Add(Me.btnOK)
      Me.pnlControls.Controls.Add(Me.pnlSep)
      Me.pnlControls.Controls.Add(Me.btnCancel)
      Me.pnlControls.Dock = System.Windows.Forms.DockStyle.Bottom
      Me.pnlControls.Location = New System.Drawing.Point(5, 436)
      Me.pnlControls.Name = "pnlControls"
      Me.pnlControls.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
      Me.pnlControls.Size = New System.Drawing.Size(782, 32)
      Me.pnlControls.TabIndex = 0
      '
      'chkEnableOK
      '
      Me.chkEnableOK.AutoSize = True
      Me.chkEnableOK.Dock = System.Windows.Forms.DockStyle.Fill
      Me.chkEnableOK.Location = New System.Drawing.Point(0, 8)
      Me.chkEnableOK.Name = "chkEnableOK"
      Me.chkEnableOK.Size = New System.Drawing.Size(606, 24)
      Me.chkEnableOK.TabIndex = 3
      Me.chkEnableOK.Text = "I have read and understood the terms set forth in this license agreement."
      Me.chkEnableOK.UseVisualStyleBackColor = True
      '
      'btnOK
      '
      Me.btnOK.Dock = System.Windows.Forms.DockStyle.Right
      Me.btnOK.Enabled = False
      Me.btnOK.Location = New System.Drawing.Point(606, 8)
      Me.btnOK.Name = "btnOK"
      Me.btnOK.Size = New System.Drawing.Size(80, 24)
      Me.btnOK.TabIndex = 2
      Me.btnOK.Text = "I Accept"
      Me.btnOK.UseVisualStyleBackColor = True
      '
      'pnlSep
      '
      Me.pnlSep.Dock = System.Windows.Forms.DockStyle.Right
      Me.pnlSep.Location = New System.Drawing.Point(686, 8)
      Me.pnlSep.Name = "pnlSep"
      Me.pnlSep.Size = New System.Drawing.Size(16, 24)
      Me.pnlSep.TabIndex = 1
      '
      'btnCancel
      '
      Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.btnCancel.Dock = System.Windows.Forms.DockStyle.Right
      Me.btnCancel.Location = New System.Drawing.Point(702, 8)
      Me.btnCancel.Name = "btnCancel"
      Me.btnCancel.Size = New System.Drawing.Size(80, 24)
      Me.btnCancel.TabIndex = 0
      Me.btnCancel.Text = "Cancel"
      Me.btnCancel.UseVisualStyleBackColor = True
      '
      'Panel1
      '
      Me.Panel1.Controls.Add(Me.lblInfo)
      Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
      Me.Panel1.Location = New System.Drawing.Point(5, 5)
      Me.Panel1.Name = "Panel1"
      Me.Panel1.Size = New System.Drawing.Size(782, 32)
      Me.Panel1.TabIndex = 2
      '
      'lblInfo
      '
      Me.lblInfo.Dock = System.Windows.Forms.DockStyle.Fill
      Me.lblInfo.Location = New System.Drawing.Point(0, 0)
      Me.lblInfo.Name = "lblInfo"
      Me.lblInfo.Size = New System.Drawing.Size(782, 32)
      Me.lblInfo.TabIndex = 0
      Me.lblInfo.Text = "Please read the following license agreement carefully..."
      Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      '
      'pnlContent
      '
      Me.pnlContent.BackColor = System.Drawing.SystemColors.Window
      Me.pnlContent.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
      Me.pnlContent.Controls.Add(Me.htmlContent)
      Me.pnlContent.Dock = System.Windows.Forms.DockStyle.Fill
      Me.pnlContent.Location = New System.Drawing.Point(5, 37)
      Me.pnlContent.Name = "pnlContent"
      Me.pnlContent.Size = New System.Drawing.Size(782, 399)
      Me.pnlContent.TabIndex = 3
      '
      'htmlContent
      '
      Me.htmlContent.AllowNavigation = False
      Me.htmlContent.AllowWebBrowserDrop = False
      Me.htmlContent.Dock = System.Windows.Forms.DockStyle.Fill
      Me.htmlContent.Location = New System.Drawing.Point(0, 0)
      Me.htmlContent.MinimumSize = New System.Drawing.Size(20, 20)
      Me.htmlContent.Name = "htmlContent"
      Me.htmlContent.ScriptErrorsSuppressed = True
      Me.htmlContent.Size = New System.Drawing.Size(778, 395)
      Me.htmlContent.TabIndex = 0
      Me.htmlContent.WebBrowserShortcutsEnabled = False
      '
      'EH_LicenseForm
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.ClientSize = New System.Drawing.Size(792, 473)
      Me.ControlBox = False
      Me.Controls.Add(Me.pnlContent)
      Me.Controls.Add(Me.Panel1)
      Me.Controls.Add(Me.pnlControls)
      Me.MaximizeBox = False
      Me.MaximumSize = New System.Drawing.Size(1000, 1000)
      Me.MinimizeBox = False
      Me.MinimumSize = New System.Drawing.Size(400, 200)
      Me.Name = "EH_LicenseForm"
      Me.Padding = New System.Windows.Forms.Padding(5)
      Me.ShowIcon = False
      Me.ShowInTaskbar = False
      Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.Text = "Grasshopper license agreement"
      Me.pnlControls.ResumeLayout(False)
      Me.pnlControls.PerformLayout()
      Me.Panel1.ResumeLayout(False)
      Me.pnlContent.ResumeLayout(False)
      Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlControls As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents pnlSep As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents chkEnableOK As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents pnlContent As System.Windows.Forms.Panel
    Friend WithEvents htmlContent As System.Windows.Forms.WebBrowser
  End Class
End Namespace
