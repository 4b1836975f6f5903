Namespace GUI.Colours
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EH_ColourPicker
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
        Me.tblSliderControls = New System.Windows.Forms.TableLayoutPanel
        Me.sldChannel3 = New EH_Slider
        Me.lblChannel3 = New System.Windows.Forms.Label
        Me.sldChannel2 = New EH_Slider
        Me.lblChannel2 = New System.Windows.Forms.Label
        Me.sldChannel1 = New EH_Slider
        Me.lblChannel1 = New System.Windows.Forms.Label
        Me.tblSliderControls.SuspendLayout()
        Me.SuspendLayout()
        '
        'tblSliderControls
        '
        Me.tblSliderControls.ColumnCount = 2
        Me.tblSliderControls.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblSliderControls.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblSliderControls.Controls.Add(Me.sldChannel3, 1, 2)
        Me.tblSliderControls.Controls.Add(Me.lblChannel3, 0, 2)
        Me.tblSliderControls.Controls.Add(Me.sldChannel2, 1, 1)
        Me.tblSliderControls.Controls.Add(Me.lblChannel2, 0, 1)
        Me.tblSliderControls.Controls.Add(Me.sldChannel1, 1, 0)
        Me.tblSliderControls.Controls.Add(Me.lblChannel1, 0, 0)
        Me.tblSliderControls.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tblSliderControls.Location = New System.Drawing.Point(0, 277)
        Me.tblSliderControls.Name = "tblSliderControls"
        Me.tblSliderControls.RowCount = 4
        Me.tblSliderControls.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 18.0!))
        Me.tblSliderControls.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 18.0!))
        Me.tblSliderControls.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 18.0!))
        Me.tblSliderControls.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblSliderControls.Size = New System.Drawing.Size(279, 56)
        Me.tblSliderControls.TabIndex = 1
        Me.tblSliderControls.Visible = False
        '
        'sldChannel3
        '
        Me.sldChannel3.DisplayFormat = "{0}"
        Me.sldChannel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sldChannel3.DrawRail = True
        Me.sldChannel3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sldChannel3.GripBackColor = System.Drawing.SystemColors.Window
        Me.sldChannel3.GripForeColor = System.Drawing.SystemColors.WindowText
        Me.sldChannel3.Location = New System.Drawing.Point(20, 36)
        Me.sldChannel3.Margin = New System.Windows.Forms.Padding(0)
        Me.sldChannel3.Max = 255
        Me.sldChannel3.Min = 0
        Me.sldChannel3.Name = "sldChannel3"
        Me.sldChannel3.NumericFormat = "##0"
        Me.sldChannel3.Size = New System.Drawing.Size(259, 18)
        Me.sldChannel3.TabIndex = 5
        Me.sldChannel3.TickFrequency = 2
        Me.sldChannel3.Value = 255
        Me.sldChannel3.ValueF = 255
        '
        'lblChannel3
        '
        Me.lblChannel3.Location = New System.Drawing.Point(0, 36)
        Me.lblChannel3.Margin = New System.Windows.Forms.Padding(0)
        Me.lblChannel3.Name = "lblChannel3"
        Me.lblChannel3.Size = New System.Drawing.Size(20, 18)
        Me.lblChannel3.TabIndex = 4
        Me.lblChannel3.Text = "B"
        Me.lblChannel3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'sldChannel2
        '
        Me.sldChannel2.DisplayFormat = "{0}"
        Me.sldChannel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sldChannel2.DrawRail = True
        Me.sldChannel2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sldChannel2.GripBackColor = System.Drawing.SystemColors.Window
        Me.sldChannel2.GripForeColor = System.Drawing.SystemColors.WindowText
        Me.sldChannel2.Location = New System.Drawing.Point(20, 18)
        Me.sldChannel2.Margin = New System.Windows.Forms.Padding(0)
        Me.sldChannel2.Max = 255
        Me.sldChannel2.Min = 0
        Me.sldChannel2.Name = "sldChannel2"
        Me.sldChannel2.NumericFormat = "##0"
        Me.sldChannel2.Size = New System.Drawing.Size(259, 18)
        Me.sldChannel2.TabIndex = 3
        Me.sldChannel2.TickFrequency = 2
        Me.sldChannel2.Value = 128
        Me.sldChannel2.ValueF = 128
        '
        'lblChannel2
        '
        Me.lblChannel2.Location = New System.Drawing.Point(0, 18)
        Me.lblChannel2.Margin = New System.Windows.Forms.Padding(0)
        Me.lblChannel2.Name = "lblChannel2"
        Me.lblChannel2.Size = New System.Drawing.Size(20, 18)
        Me.lblChannel2.TabIndex = 2
        Me.lblChannel2.Text = "G"
        Me.lblChannel2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'sldChannel1
        '
        Me.sldChannel1.DisplayFormat = "{0}"
        Me.sldChannel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sldChannel1.DrawRail = True
        Me.sldChannel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sldChannel1.GripBackColor = System.Drawing.SystemColors.Window
        Me.sldChannel1.GripForeColor = System.Drawing.SystemColors.WindowText
        Me.sldChannel1.Location = New System.Drawing.Point(20, 0)
        Me.sldChannel1.Margin = New System.Windows.Forms.Padding(0)
        Me.sldChannel1.Max = 255
        Me.sldChannel1.Min = 0
        Me.sldChannel1.Name = "sldChannel1"
        Me.sldChannel1.NumericFormat = "##0"
        Me.sldChannel1.Size = New System.Drawing.Size(259, 18)
        Me.sldChannel1.TabIndex = 1
        Me.sldChannel1.TickFrequency = 2
        Me.sldChannel1.Value = 0
        Me.sldChannel1.ValueF = 0
        '
        'lblChannel1
        '
        Me.lblChannel1.Location = New System.Drawing.Point(0, 0)
        Me.lblChannel1.Margin = New System.Windows.Forms.Padding(0)
        Me.lblChannel1.Name = "lblChannel1"
        Me.lblChannel1.Size = New System.Drawing.Size(20, 18)
        Me.lblChannel1.TabIndex = 0
        Me.lblChannel1.Text = "R"
        Me.lblChannel1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'EH_ColourPicker
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tblSliderControls)
        Me.DoubleBuffered = True
        Me.Name = "EH_ColourPicker"
        Me.Size = New System.Drawing.Size(279, 333)
        Me.tblSliderControls.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tblSliderControls As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents sldChannel1 As EH_Slider
    Friend WithEvents lblChannel1 As System.Windows.Forms.Label
    Friend WithEvents sldChannel3 As EH_Slider
    Friend WithEvents lblChannel3 As System.Windows.Forms.Label
    Friend WithEvents sldChannel2 As EH_Slider
    Friend WithEvents lblChannel2 As System.Windows.Forms.Label

End Class
End Namespace
