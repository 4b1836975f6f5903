Namespace GUI.Canvas
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EH_NamedViewEditor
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
        Me.pnlButtons = New System.Windows.Forms.Panel
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.tabControls = New System.Windows.Forms.TableLayoutPanel
        Me.lblViewZoom = New System.Windows.Forms.Label
        Me.txtAnchor = New System.Windows.Forms.TextBox
        Me.lblViewAnchor = New System.Windows.Forms.Label
        Me.lblName = New System.Windows.Forms.Label
        Me.txtName = New System.Windows.Forms.TextBox
        Me.numZoom = New System.Windows.Forms.NumericUpDown
        Me.pnlButtons.SuspendLayout()
        Me.tabControls.SuspendLayout()
        CType(Me.numZoom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlButtons
        '
        Me.pnlButtons.Controls.Add(Me.btnOK)
        Me.pnlButtons.Controls.Add(Me.btnCancel)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(5, 73)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.pnlButtons.Size = New System.Drawing.Size(266, 32)
        Me.pnlButtons.TabIndex = 0
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnOK.Location = New System.Drawing.Point(106, 8)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(80, 24)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnCancel.Location = New System.Drawing.Point(186, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 24)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'tabControls
        '
        Me.tabControls.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Inset]
        Me.tabControls.ColumnCount = 2
        Me.tabControls.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 34.98452!))
        Me.tabControls.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.01548!))
        Me.tabControls.Controls.Add(Me.lblViewZoom, 0, 2)
        Me.tabControls.Controls.Add(Me.txtAnchor, 1, 1)
        Me.tabControls.Controls.Add(Me.lblViewAnchor, 0, 1)
        Me.tabControls.Controls.Add(Me.lblName, 0, 0)
        Me.tabControls.Controls.Add(Me.txtName, 1, 0)
        Me.tabControls.Controls.Add(Me.numZoom, 1, 2)
        Me.tabControls.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabControls.Location = New System.Drawing.Point(5, 5)
        Me.tabControls.Name = "tabControls"
        Me.tabControls.RowCount = 3
        Me.tabControls.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tabControls.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tabControls.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tabControls.Size = New System.Drawing.Size(266, 68)
        Me.tabControls.TabIndex = 1
        '
        'lblViewZoom
        '
        Me.lblViewZoom.AutoSize = True
        Me.lblViewZoom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblViewZoom.Location = New System.Drawing.Point(2, 46)
        Me.lblViewZoom.Margin = New System.Windows.Forms.Padding(0)
        Me.lblViewZoom.Name = "lblViewZoom"
        Me.lblViewZoom.Size = New System.Drawing.Size(90, 20)
        Me.lblViewZoom.TabIndex = 4
        Me.lblViewZoom.Text = "Zoom"
        Me.lblViewZoom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAnchor
        '
        Me.txtAnchor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtAnchor.Location = New System.Drawing.Point(94, 24)
        Me.txtAnchor.Margin = New System.Windows.Forms.Padding(0)
        Me.txtAnchor.Name = "txtAnchor"
        Me.txtAnchor.Size = New System.Drawing.Size(170, 20)
        Me.txtAnchor.TabIndex = 3
        Me.txtAnchor.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblViewAnchor
        '
        Me.lblViewAnchor.AutoSize = True
        Me.lblViewAnchor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblViewAnchor.Location = New System.Drawing.Point(2, 24)
        Me.lblViewAnchor.Margin = New System.Windows.Forms.Padding(0)
        Me.lblViewAnchor.Name = "lblViewAnchor"
        Me.lblViewAnchor.Size = New System.Drawing.Size(90, 20)
        Me.lblViewAnchor.TabIndex = 2
        Me.lblViewAnchor.Text = "Anchor"
        Me.lblViewAnchor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblName.Location = New System.Drawing.Point(2, 2)
        Me.lblName.Margin = New System.Windows.Forms.Padding(0)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(90, 20)
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "Name"
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtName
        '
        Me.txtName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtName.Location = New System.Drawing.Point(94, 2)
        Me.txtName.Margin = New System.Windows.Forms.Padding(0)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(170, 20)
        Me.txtName.TabIndex = 1
        '
        'numZoom
        '
        Me.numZoom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.numZoom.Location = New System.Drawing.Point(94, 46)
        Me.numZoom.Margin = New System.Windows.Forms.Padding(0)
        Me.numZoom.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numZoom.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.numZoom.Name = "numZoom"
        Me.numZoom.Size = New System.Drawing.Size(170, 20)
        Me.numZoom.TabIndex = 5
        Me.numZoom.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'EH_NamedViewEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(276, 110)
        Me.Controls.Add(Me.tabControls)
        Me.Controls.Add(Me.pnlButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EH_NamedViewEditor"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Named View Editor"
        Me.pnlButtons.ResumeLayout(False)
        Me.tabControls.ResumeLayout(False)
        Me.tabControls.PerformLayout()
        CType(Me.numZoom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents tabControls As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtAnchor As System.Windows.Forms.TextBox
    Friend WithEvents lblViewAnchor As System.Windows.Forms.Label
    Friend WithEvents lblViewZoom As System.Windows.Forms.Label
    Friend WithEvents numZoom As System.Windows.Forms.NumericUpDown
End Class
End Namespace
