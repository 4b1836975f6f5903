Namespace GUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EH_DateTimePicker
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
        Me.tblTime = New System.Windows.Forms.TableLayoutPanel
        Me.lblYear = New System.Windows.Forms.Label
        Me.numYear = New System.Windows.Forms.NumericUpDown
        Me.lblMonth = New System.Windows.Forms.Label
        Me.cmbMonth = New System.Windows.Forms.ComboBox
        Me.sldMonth = New Grasshopper.GUI.EH_Slider
        Me.lblDay = New System.Windows.Forms.Label
        Me.sldDay = New Grasshopper.GUI.EH_Slider
        Me.lblDate = New System.Windows.Forms.Label
        Me.lblHour = New System.Windows.Forms.Label
        Me.sldHour = New Grasshopper.GUI.EH_Slider
        Me.lblMinute = New System.Windows.Forms.Label
        Me.sldMinute = New Grasshopper.GUI.EH_Slider
        Me.lblSecond = New System.Windows.Forms.Label
        Me.sldSecond = New Grasshopper.GUI.EH_Slider
        Me.lblMillisecond = New System.Windows.Forms.Label
        Me.sldMillisecond = New Grasshopper.GUI.EH_Slider
        Me.tblTime.SuspendLayout()
        CType(Me.numYear, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tblTime
        '
        Me.tblTime.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Inset
        Me.tblTime.ColumnCount = 2
        Me.tblTime.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.10288!))
        Me.tblTime.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 74.89712!))
        Me.tblTime.Controls.Add(Me.sldMillisecond, 1, 9)
        Me.tblTime.Controls.Add(Me.lblMillisecond, 0, 9)
        Me.tblTime.Controls.Add(Me.sldSecond, 1, 8)
        Me.tblTime.Controls.Add(Me.lblSecond, 0, 8)
        Me.tblTime.Controls.Add(Me.sldMinute, 1, 7)
        Me.tblTime.Controls.Add(Me.lblMinute, 0, 7)
        Me.tblTime.Controls.Add(Me.sldHour, 1, 6)
        Me.tblTime.Controls.Add(Me.lblHour, 0, 6)
        Me.tblTime.Controls.Add(Me.lblDate, 1, 4)
        Me.tblTime.Controls.Add(Me.sldDay, 1, 3)
        Me.tblTime.Controls.Add(Me.lblDay, 0, 3)
        Me.tblTime.Controls.Add(Me.lblMonth, 0, 1)
        Me.tblTime.Controls.Add(Me.lblYear, 0, 0)
        Me.tblTime.Controls.Add(Me.numYear, 1, 0)
        Me.tblTime.Controls.Add(Me.cmbMonth, 1, 1)
        Me.tblTime.Controls.Add(Me.sldMonth, 1, 2)
        Me.tblTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblTime.Location = New System.Drawing.Point(0, 0)
        Me.tblTime.Name = "tblTime"
        Me.tblTime.RowCount = 10
        Me.tblTime.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblTime.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblTime.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblTime.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblTime.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblTime.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 2.0!))
        Me.tblTime.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblTime.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblTime.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblTime.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblTime.Size = New System.Drawing.Size(269, 204)
        Me.tblTime.TabIndex = 0
        '
        'lblYear
        '
        Me.lblYear.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblYear.Location = New System.Drawing.Point(2, 2)
        Me.lblYear.Margin = New System.Windows.Forms.Padding(0)
        Me.lblYear.Name = "lblYear"
        Me.lblYear.Size = New System.Drawing.Size(66, 20)
        Me.lblYear.TabIndex = 0
        Me.lblYear.Text = "Year"
        Me.lblYear.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'numYear
        '
        Me.numYear.Dock = System.Windows.Forms.DockStyle.Fill
        Me.numYear.Location = New System.Drawing.Point(70, 2)
        Me.numYear.Margin = New System.Windows.Forms.Padding(0)
        Me.numYear.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.numYear.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numYear.Name = "numYear"
        Me.numYear.Size = New System.Drawing.Size(197, 20)
        Me.numYear.TabIndex = 1
        Me.numYear.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.numYear.Value = New Decimal(New Integer() {2008, 0, 0, 0})
        '
        'lblMonth
        '
        Me.lblMonth.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMonth.Location = New System.Drawing.Point(2, 24)
        Me.lblMonth.Margin = New System.Windows.Forms.Padding(0)
        Me.lblMonth.Name = "lblMonth"
        Me.tblTime.SetRowSpan(Me.lblMonth, 2)
        Me.lblMonth.Size = New System.Drawing.Size(66, 42)
        Me.lblMonth.TabIndex = 2
        Me.lblMonth.Text = "Month"
        Me.lblMonth.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbMonth
        '
        Me.cmbMonth.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbMonth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMonth.FormattingEnabled = True
        Me.cmbMonth.Items.AddRange(New Object() {"January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December"})
        Me.cmbMonth.Location = New System.Drawing.Point(70, 24)
        Me.cmbMonth.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbMonth.Name = "cmbMonth"
        Me.cmbMonth.Size = New System.Drawing.Size(197, 21)
        Me.cmbMonth.TabIndex = 3
        '
        'sldMonth
        '
        Me.sldMonth.DisplayFormat = "{0}"
        Me.sldMonth.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sldMonth.DrawRail = True
        Me.sldMonth.GripBackColor = System.Drawing.SystemColors.Window
        Me.sldMonth.GripForeColor = System.Drawing.SystemColors.WindowText
        Me.sldMonth.Location = New System.Drawing.Point(70, 46)
        Me.sldMonth.Margin = New System.Windows.Forms.Padding(0)
        Me.sldMonth.Max = 12.0R
        Me.sldMonth.Min = 1.0R
        Me.sldMonth.Name = "sldMonth"
        Me.sldMonth.NumericFormat = "#0"
        Me.sldMonth.Size = New System.Drawing.Size(197, 20)
        Me.sldMonth.TabIndex = 4
        Me.sldMonth.TickFrequency = 12
        Me.sldMonth.Value = 5.0R
        Me.sldMonth.ValueF = 5.0!
        '
        'lblDay
        '
        Me.lblDay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDay.Location = New System.Drawing.Point(2, 68)
        Me.lblDay.Margin = New System.Windows.Forms.Padding(0)
        Me.lblDay.Name = "lblDay"
        Me.tblTime.SetRowSpan(Me.lblDay, 2)
        Me.lblDay.Size = New System.Drawing.Size(66, 42)
        Me.lblDay.TabIndex = 5
        Me.lblDay.Text = "Day"
        Me.lblDay.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'sldDay
        '
        Me.sldDay.DisplayFormat = "{0}"
        Me.sldDay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sldDay.DrawRail = True
        Me.sldDay.GripBackColor = System.Drawing.SystemColors.Window
        Me.sldDay.GripForeColor = System.Drawing.SystemColors.WindowText
        Me.sldDay.Location = New System.Drawing.Point(70, 68)
        Me.sldDay.Margin = New System.Windows.Forms.Padding(0)
        Me.sldDay.Max = 31.0R
        Me.sldDay.Min = 1.0R
        Me.sldDay.Name = "sldDay"
        Me.sldDay.NumericFormat = "#0"
        Me.sldDay.Size = New System.Drawing.Size(197, 20)
        Me.sldDay.TabIndex = 6
        Me.sldDay.TickFrequency = 2
        Me.sldDay.Value = 15.0R
        Me.sldDay.ValueF = 15.0!
        '
        'lblDate
        '
        Me.lblDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDate.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblDate.Location = New System.Drawing.Point(70, 90)
        Me.lblDate.Margin = New System.Windows.Forms.Padding(0)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(197, 20)
        Me.lblDate.TabIndex = 7
        Me.lblDate.Text = "Monday, August 12th 2004"
        Me.lblDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblHour
        '
        Me.lblHour.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblHour.Location = New System.Drawing.Point(2, 116)
        Me.lblHour.Margin = New System.Windows.Forms.Padding(0)
        Me.lblHour.Name = "lblHour"
        Me.lblHour.Size = New System.Drawing.Size(66, 20)
        Me.lblHour.TabIndex = 8
        Me.lblHour.Text = "Hour"
        Me.lblHour.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'sldHour
        '
        Me.sldHour.DisplayFormat = "{0}"
        Me.sldHour.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sldHour.DrawRail = True
        Me.sldHour.GripBackColor = System.Drawing.SystemColors.Window
        Me.sldHour.GripForeColor = System.Drawing.SystemColors.WindowText
        Me.sldHour.Location = New System.Drawing.Point(70, 116)
        Me.sldHour.Margin = New System.Windows.Forms.Padding(0)
        Me.sldHour.Max = 23.0R
        Me.sldHour.Min = 0.0R
        Me.sldHour.Name = "sldHour"
        Me.sldHour.NumericFormat = "#0"
        Me.sldHour.Size = New System.Drawing.Size(197, 20)
        Me.sldHour.TabIndex = 9
        Me.sldHour.TickFrequency = 2
        Me.sldHour.Value = 12.0R
        Me.sldHour.ValueF = 12.0!
        '
        'lblMinute
        '
        Me.lblMinute.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMinute.Location = New System.Drawing.Point(2, 138)
        Me.lblMinute.Margin = New System.Windows.Forms.Padding(0)
        Me.lblMinute.Name = "lblMinute"
        Me.lblMinute.Size = New System.Drawing.Size(66, 20)
        Me.lblMinute.TabIndex = 10
        Me.lblMinute.Text = "Minute"
        Me.lblMinute.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'sldMinute
        '
        Me.sldMinute.DisplayFormat = "{0}"
        Me.sldMinute.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sldMinute.DrawRail = True
        Me.sldMinute.GripBackColor = System.Drawing.SystemColors.Window
        Me.sldMinute.GripForeColor = System.Drawing.SystemColors.WindowText
        Me.sldMinute.Location = New System.Drawing.Point(70, 138)
        Me.sldMinute.Margin = New System.Windows.Forms.Padding(0)
        Me.sldMinute.Max = 59.0R
        Me.sldMinute.Min = 0.0R
        Me.sldMinute.Name = "sldMinute"
        Me.sldMinute.NumericFormat = "#0"
        Me.sldMinute.Size = New System.Drawing.Size(197, 20)
        Me.sldMinute.TabIndex = 11
        Me.sldMinute.TickFrequency = 2
        Me.sldMinute.Value = 15.0R
        Me.sldMinute.ValueF = 15.0!
        '
        'lblSecond
        '
        Me.lblSecond.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSecond.Location = New System.Drawing.Point(2, 160)
        Me.lblSecond.Margin = New System.Windows.Forms.Padding(0)
        Me.lblSecond.Name = "lblSecond"
        Me.lblSecond.Size = New System.Drawing.Size(66, 20)
        Me.lblSecond.TabIndex = 12
        Me.lblSecond.Text = "Second"
        Me.lblSecond.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'sldSecond
        '
        Me.sldSecond.DisplayFormat = "{0}"
        Me.sldSecond.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sldSecond.DrawRail = True
        Me.sldSecond.GripBackColor = System.Drawing.SystemColors.Window
        Me.sldSecond.GripForeColor = System.Drawing.SystemColors.WindowText
        Me.sldSecond.Location = New System.Drawing.Point(70, 160)
        Me.sldSecond.Margin = New System.Windows.Forms.Padding(0)
        Me.sldSecond.Max = 59.0R
        Me.sldSecond.Min = 0.0R
        Me.sldSecond.Name = "sldSecond"
        Me.sldSecond.NumericFormat = "#0"
        Me.sldSecond.Size = New System.Drawing.Size(197, 20)
        Me.sldSecond.TabIndex = 13
        Me.sldSecond.TickFrequency = 2
        Me.sldSecond.Value = 30.0R
        Me.sldSecond.ValueF = 30.0!
        '
        'lblMillisecond
        '
        Me.lblMillisecond.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMillisecond.Location = New System.Drawing.Point(2, 182)
        Me.lblMillisecond.Margin = New System.Windows.Forms.Padding(0)
        Me.lblMillisecond.Name = "lblMillisecond"
        Me.lblMillisecond.Size = New System.Drawing.Size(66, 20)
        Me.lblMillisecond.TabIndex = 14
        Me.lblMillisecond.Text = "ms"
        Me.lblMillisecond.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'sldMillisecond
        '
        Me.sldMillisecond.DisplayFormat = "{0} ms"
        Me.sldMillisecond.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sldMillisecond.DrawRail = True
        Me.sldMillisecond.GripBackColor = System.Drawing.SystemColors.Window
        Me.sldMillisecond.GripForeColor = System.Drawing.SystemColors.WindowText
        Me.sldMillisecond.Location = New System.Drawing.Point(70, 182)
        Me.sldMillisecond.Margin = New System.Windows.Forms.Padding(0)
        Me.sldMillisecond.Max = 999.0R
        Me.sldMillisecond.Min = 0.0R
        Me.sldMillisecond.Name = "sldMillisecond"
        Me.sldMillisecond.NumericFormat = "#0"
        Me.sldMillisecond.Size = New System.Drawing.Size(197, 20)
        Me.sldMillisecond.TabIndex = 15
        Me.sldMillisecond.TickFrequency = 2
        Me.sldMillisecond.Value = 500.0R
        Me.sldMillisecond.ValueF = 500.0!
        '
        'EH_DateTimePicker
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tblTime)
        Me.Name = "EH_DateTimePicker"
        Me.Size = New System.Drawing.Size(269, 204)
        Me.tblTime.ResumeLayout(False)
        CType(Me.numYear, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tblTime As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblYear As System.Windows.Forms.Label
    Friend WithEvents numYear As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMonth As System.Windows.Forms.Label
    Friend WithEvents cmbMonth As System.Windows.Forms.ComboBox
    Friend WithEvents sldMonth As Grasshopper.GUI.EH_Slider
    Friend WithEvents sldDay As Grasshopper.GUI.EH_Slider
    Friend WithEvents lblDay As System.Windows.Forms.Label
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents lblHour As System.Windows.Forms.Label
    Friend WithEvents sldHour As Grasshopper.GUI.EH_Slider
    Friend WithEvents sldMinute As Grasshopper.GUI.EH_Slider
    Friend WithEvents lblMinute As System.Windows.Forms.Label
    Friend WithEvents sldSecond As Grasshopper.GUI.EH_Slider
    Friend WithEvents lblSecond As System.Windows.Forms.Label
    Friend WithEvents lblMillisecond As System.Windows.Forms.Label
    Friend WithEvents sldMillisecond As Grasshopper.GUI.EH_Slider

End Class
End Namespace
