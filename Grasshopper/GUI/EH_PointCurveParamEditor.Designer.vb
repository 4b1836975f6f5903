Namespace GUI
Partial Class EH_PointCurveParamEditor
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
        Me.sldValue = New Grasshopper.GUI.EH_Slider()
        Me.lstType = New System.Windows.Forms.CheckedListBox()
        Me.tblControls = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.numValue = New System.Windows.Forms.NumericUpDown()
        Me.lblValue = New System.Windows.Forms.Label()
        Me.lblType = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tblControls.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.numValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'sldValue
        '
        Me.tblControls.SetColumnSpan(Me.sldValue, 2)
        Me.sldValue.DisplayFormat = "{0}"
        Me.sldValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sldValue.DrawRail = True
        Me.sldValue.GripBackColor = System.Drawing.SystemColors.Window
        Me.sldValue.GripForeColor = System.Drawing.SystemColors.WindowText
        Me.sldValue.Location = New System.Drawing.Point(2, 99)
        Me.sldValue.Margin = New System.Windows.Forms.Padding(0)
        Me.sldValue.Max = 1.0R
        Me.sldValue.Min = 0.0R
        Me.sldValue.Name = "sldValue"
        Me.sldValue.NumericFormat = "##0.00"
        Me.sldValue.Size = New System.Drawing.Size(298, 30)
        Me.sldValue.TabIndex = 0
        Me.sldValue.TickFrequency = 10
        Me.sldValue.Value = 0.5R
        Me.sldValue.ValueF = 0.5!
        '
        'lstType
        '
        Me.lstType.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstType.FormattingEnabled = True
        Me.lstType.IntegralHeight = False
        Me.lstType.Items.AddRange(New Object() {"Parameter Ratio", "Distance from Start", "Distance from End"})
        Me.lstType.Location = New System.Drawing.Point(104, 2)
        Me.lstType.Margin = New System.Windows.Forms.Padding(0)
        Me.lstType.Name = "lstType"
        Me.lstType.Size = New System.Drawing.Size(196, 75)
        Me.lstType.TabIndex = 1
        '
        'tblControls
        '
        Me.tblControls.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Inset
        Me.tblControls.ColumnCount = 2
        Me.tblControls.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.tblControls.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblControls.Controls.Add(Me.Panel1, 1, 1)
        Me.tblControls.Controls.Add(Me.sldValue, 0, 2)
        Me.tblControls.Controls.Add(Me.lblValue, 0, 1)
        Me.tblControls.Controls.Add(Me.lstType, 1, 0)
        Me.tblControls.Controls.Add(Me.lblType, 0, 0)
        Me.tblControls.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblControls.Location = New System.Drawing.Point(5, 5)
        Me.tblControls.Name = "tblControls"
        Me.tblControls.RowCount = 3
        Me.tblControls.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 75.0!))
        Me.tblControls.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 18.0!))
        Me.tblControls.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.tblControls.Size = New System.Drawing.Size(302, 131)
        Me.tblControls.TabIndex = 2
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.Controls.Add(Me.numValue)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(104, 79)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
        Me.Panel1.Size = New System.Drawing.Size(196, 18)
        Me.Panel1.TabIndex = 3
        '
        'numValue
        '
        Me.numValue.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.numValue.DecimalPlaces = 4
        Me.numValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.numValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.numValue.Location = New System.Drawing.Point(5, 0)
        Me.numValue.Margin = New System.Windows.Forms.Padding(5, 0, 0, 0)
        Me.numValue.Name = "numValue"
        Me.numValue.Size = New System.Drawing.Size(191, 18)
        Me.numValue.TabIndex = 4
        Me.numValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.numValue.ThousandsSeparator = True
        '
        'lblValue
        '
        Me.lblValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblValue.Location = New System.Drawing.Point(5, 79)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(94, 18)
        Me.lblValue.TabIndex = 3
        Me.lblValue.Text = "Ratio"
        Me.lblValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblType
        '
        Me.lblType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblType.Location = New System.Drawing.Point(5, 2)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(94, 75)
        Me.lblType.TabIndex = 2
        Me.lblType.Text = "Reference type"
        Me.lblType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnOK)
        Me.Panel2.Controls.Add(Me.btnCancel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(5, 136)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.Panel2.Size = New System.Drawing.Size(302, 32)
        Me.Panel2.TabIndex = 3
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnOK.Location = New System.Drawing.Point(142, 8)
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
        Me.btnCancel.Location = New System.Drawing.Point(222, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 24)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'EH_PointCurveParamEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(312, 173)
        Me.Controls.Add(Me.tblControls)
        Me.Controls.Add(Me.Panel2)
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(800, 200)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(320, 200)
        Me.Name = "EH_PointCurveParamEditor"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Point Reference properties"
        Me.tblControls.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.numValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents sldValue As Grasshopper.GUI.EH_Slider
    Friend WithEvents lstType As System.Windows.Forms.CheckedListBox
    Friend WithEvents tblControls As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents numValue As System.Windows.Forms.NumericUpDown
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
End Namespace
