Namespace MeshUtil
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RhMesherSettingsDialog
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
    Me.propSettings = New System.Windows.Forms.PropertyGrid
    Dim Panel1 As System.Windows.Forms.Panel
    Dim btnOK As System.Windows.Forms.Button
    Dim btnCancel As System.Windows.Forms.Button
    Panel1 = New System.Windows.Forms.Panel
    btnOK = New System.Windows.Forms.Button
    btnCancel = New System.Windows.Forms.Button
    Panel1.SuspendLayout()
    Me.SuspendLayout()
    '
    'Panel1
    '
    Panel1.Controls.Add(btnOK)
    Panel1.Controls.Add(btnCancel)
    Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
    Panel1.Location = New System.Drawing.Point(5, 358)
    Panel1.Name = "Panel1"
    Panel1.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
    Panel1.Size = New System.Drawing.Size(252, 32)
    Panel1.TabIndex = 0
    '
    'btnOK
    '
    btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
    btnOK.Dock = System.Windows.Forms.DockStyle.Right
    btnOK.Location = New System.Drawing.Point(92, 8)
    btnOK.Name = "btnOK"
    btnOK.Size = New System.Drawing.Size(80, 24)
    btnOK.TabIndex = 1
    btnOK.Text = "OK"
    btnOK.UseVisualStyleBackColor = True
    '
    'btnCancel
    '
    btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    btnCancel.Dock = System.Windows.Forms.DockStyle.Right
    btnCancel.Location = New System.Drawing.Point(172, 8)
    btnCancel.Name = "btnCancel"
    btnCancel.Size = New System.Drawing.Size(80, 24)
    btnCancel.TabIndex = 0
    btnCancel.Text = "Cancel"
    btnCancel.UseVisualStyleBackColor = True
    '
    'propSettings
    '
    Me.propSettings.CommandsVisibleIfAvailable = False
    Me.propSettings.Dock = System.Windows.Forms.DockStyle.Fill
    Me.propSettings.Location = New System.Drawing.Point(5, 5)
    Me.propSettings.Name = "propSettings"
    Me.propSettings.Size = New System.Drawing.Size(252, 353)
    Me.propSettings.TabIndex = 1
    Me.propSettings.ToolbarVisible = False
    '
    'RhMesherSettingsDialog
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(262, 395)
    Me.Controls.Add(Me.propSettings)
    Me.Controls.Add(Panel1)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "RhMesherSettingsDialog"
    Me.Padding = New System.Windows.Forms.Padding(5)
    Me.ShowIcon = False
    Me.ShowInTaskbar = False
    Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
    Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
    Me.Text = "Meshing Settings"
    Panel1.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Public WithEvents propSettings As System.Windows.Forms.PropertyGrid
End Class
End Namespace
