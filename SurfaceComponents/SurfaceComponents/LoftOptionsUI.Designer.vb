Namespace SurfaceComponents
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoftOptionsUI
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
    Me.tblControl = New System.Windows.Forms.TableLayoutPanel
    Me.cmbSimplify = New System.Windows.Forms.ComboBox
    Me.cmbType = New System.Windows.Forms.ComboBox
    Me.chkAlign = New System.Windows.Forms.CheckBox
    Me.chkClosed = New System.Windows.Forms.CheckBox
    Me.Panel1 = New System.Windows.Forms.Panel
    Me.lblFit = New System.Windows.Forms.Label
    Me.numFit = New System.Windows.Forms.NumericUpDown
    Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
    Me.CheckBox1 = New System.Windows.Forms.CheckBox
    Me.CheckBox2 = New System.Windows.Forms.CheckBox
    Me.Panel2 = New System.Windows.Forms.Panel
    Me.ComboBox1 = New System.Windows.Forms.ComboBox
    Me.tblControl.SuspendLayout()
    CType(Me.numFit, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.TableLayoutPanel2.SuspendLayout()
    Me.Panel2.SuspendLayout()
    Me.SuspendLayout()
    '
    'tblControl
    '
    Me.tblControl.ColumnCount = 2
    Me.tblControl.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.tblControl.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 84.0!))
    Me.tblControl.Controls.Add(Me.cmbSimplify, 0, 4)
    Me.tblControl.Controls.Add(Me.cmbType, 0, 2)
    Me.tblControl.Controls.Add(Me.chkAlign, 0, 1)
    Me.tblControl.Controls.Add(Me.chkClosed, 0, 0)
    Me.tblControl.Controls.Add(Me.Panel1, 0, 3)
    Me.tblControl.Controls.Add(Me.lblFit, 0, 5)
    Me.tblControl.Controls.Add(Me.numFit, 1, 5)
    Me.tblControl.Dock = System.Windows.Forms.DockStyle.Fill
    Me.tblControl.Location = New System.Drawing.Point(0, 0)
    Me.tblControl.Name = "tblControl"
    Me.tblControl.RowCount = 6
    Me.tblControl.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
    Me.tblControl.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
    Me.tblControl.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 21.0!))
    Me.tblControl.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 8.0!))
    Me.tblControl.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 21.0!))
    Me.tblControl.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 21.0!))
    Me.tblControl.Size = New System.Drawing.Size(150, 116)
    Me.tblControl.TabIndex = 0
    '
    'cmbSimplify
    '
    Me.tblControl.SetColumnSpan(Me.cmbSimplify, 2)
    Me.cmbSimplify.Dock = System.Windows.Forms.DockStyle.Fill
    Me.cmbSimplify.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cmbSimplify.FormattingEnabled = True
    Me.cmbSimplify.Items.AddRange(New Object() {"None", "Rebuild", "Refit"})
    Me.cmbSimplify.Location = New System.Drawing.Point(3, 73)
    Me.cmbSimplify.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
    Me.cmbSimplify.Name = "cmbSimplify"
    Me.cmbSimplify.Size = New System.Drawing.Size(147, 21)
    Me.cmbSimplify.TabIndex = 8
    '
    'cmbType
    '
    Me.tblControl.SetColumnSpan(Me.cmbType, 2)
    Me.cmbType.Dock = System.Windows.Forms.DockStyle.Fill
    Me.cmbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cmbType.FormattingEnabled = True
    Me.cmbType.Items.AddRange(New Object() {"Normal", "Loose", "Tight", "Uniform", "Straight", "Developable"})
    Me.cmbType.Location = New System.Drawing.Point(3, 44)
    Me.cmbType.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
    Me.cmbType.Name = "cmbType"
    Me.cmbType.Size = New System.Drawing.Size(147, 21)
    Me.cmbType.TabIndex = 5
    '
    'chkAlign
    '
    Me.chkAlign.AutoSize = True
    Me.tblControl.SetColumnSpan(Me.chkAlign, 2)
    Me.chkAlign.Dock = System.Windows.Forms.DockStyle.Fill
    Me.chkAlign.Location = New System.Drawing.Point(3, 22)
    Me.chkAlign.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
    Me.chkAlign.Name = "chkAlign"
    Me.chkAlign.Size = New System.Drawing.Size(147, 22)
    Me.chkAlign.TabIndex = 1
    Me.chkAlign.Text = "Align sections"
    Me.chkAlign.UseVisualStyleBackColor = True
    '
    'chkClosed
    '
    Me.chkClosed.AutoSize = True
    Me.tblControl.SetColumnSpan(Me.chkClosed, 2)
    Me.chkClosed.Dock = System.Windows.Forms.DockStyle.Fill
    Me.chkClosed.Location = New System.Drawing.Point(3, 0)
    Me.chkClosed.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
    Me.chkClosed.Name = "chkClosed"
    Me.chkClosed.Size = New System.Drawing.Size(147, 22)
    Me.chkClosed.TabIndex = 0
    Me.chkClosed.Text = "Closed loft"
    Me.chkClosed.UseVisualStyleBackColor = True
    '
    'Panel1
    '
    Me.tblControl.SetColumnSpan(Me.Panel1, 2)
    Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Panel1.Location = New System.Drawing.Point(0, 65)
    Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(150, 8)
    Me.Panel1.TabIndex = 6
    '
    'lblFit
    '
    Me.lblFit.Dock = System.Windows.Forms.DockStyle.Fill
    Me.lblFit.Location = New System.Drawing.Point(3, 94)
    Me.lblFit.Margin = New System.Windows.Forms.Padding(3, 0, 0, 3)
    Me.lblFit.Name = "lblFit"
    Me.lblFit.Size = New System.Drawing.Size(63, 19)
    Me.lblFit.TabIndex = 9
    Me.lblFit.Text = "Count"
    Me.lblFit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'numFit
    '
    Me.numFit.DecimalPlaces = 4
    Me.numFit.Dock = System.Windows.Forms.DockStyle.Fill
    Me.numFit.Location = New System.Drawing.Point(66, 94)
    Me.numFit.Margin = New System.Windows.Forms.Padding(0)
    Me.numFit.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
    Me.numFit.Name = "numFit"
    Me.numFit.Size = New System.Drawing.Size(84, 20)
    Me.numFit.TabIndex = 10
    Me.numFit.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    '
    'TableLayoutPanel2
    '
    Me.TableLayoutPanel2.ColumnCount = 2
    Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanel2.Controls.Add(Me.CheckBox1, 0, 1)
    Me.TableLayoutPanel2.Controls.Add(Me.CheckBox2, 0, 0)
    Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
    Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
    Me.TableLayoutPanel2.RowCount = 4
    Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
    Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
    Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
    Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
    Me.TableLayoutPanel2.Size = New System.Drawing.Size(200, 100)
    Me.TableLayoutPanel2.TabIndex = 0
    '
    'CheckBox1
    '
    Me.CheckBox1.AutoSize = True
    Me.TableLayoutPanel2.SetColumnSpan(Me.CheckBox1, 2)
    Me.CheckBox1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.CheckBox1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
    Me.CheckBox1.Location = New System.Drawing.Point(3, 20)
    Me.CheckBox1.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
    Me.CheckBox1.Name = "CheckBox1"
    Me.CheckBox1.Size = New System.Drawing.Size(197, 20)
    Me.CheckBox1.TabIndex = 1
    Me.CheckBox1.Text = "Align sections"
    Me.CheckBox1.UseVisualStyleBackColor = True
    '
    'CheckBox2
    '
    Me.CheckBox2.AutoSize = True
    Me.TableLayoutPanel2.SetColumnSpan(Me.CheckBox2, 2)
    Me.CheckBox2.Dock = System.Windows.Forms.DockStyle.Fill
    Me.CheckBox2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
    Me.CheckBox2.Location = New System.Drawing.Point(3, 0)
    Me.CheckBox2.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
    Me.CheckBox2.Name = "CheckBox2"
    Me.CheckBox2.Size = New System.Drawing.Size(197, 20)
    Me.CheckBox2.TabIndex = 0
    Me.CheckBox2.Text = "Closed loft"
    Me.CheckBox2.UseVisualStyleBackColor = True
    '
    'Panel2
    '
    Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.Panel2.Controls.Add(Me.ComboBox1)
    Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Panel2.Location = New System.Drawing.Point(3, 44)
    Me.Panel2.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
    Me.Panel2.Name = "Panel2"
    Me.Panel2.Size = New System.Drawing.Size(75, 20)
    Me.Panel2.TabIndex = 3
    '
    'ComboBox1
    '
    Me.ComboBox1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.ComboBox1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
    Me.ComboBox1.FormattingEnabled = True
    Me.ComboBox1.Items.AddRange(New Object() {"Normal", "Loose", "Tight", "Uniform", "Straight", "Developable"})
    Me.ComboBox1.Location = New System.Drawing.Point(0, 0)
    Me.ComboBox1.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
    Me.ComboBox1.Name = "ComboBox1"
    Me.ComboBox1.Size = New System.Drawing.Size(73, 21)
    Me.ComboBox1.TabIndex = 3
    '
    'LoftOptionsUI
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.SystemColors.Window
    Me.Controls.Add(Me.tblControl)
    Me.Name = "LoftOptionsUI"
    Me.Size = New System.Drawing.Size(150, 116)
    Me.tblControl.ResumeLayout(False)
    Me.tblControl.PerformLayout()
    CType(Me.numFit, System.ComponentModel.ISupportInitialize).EndInit()
    Me.TableLayoutPanel2.ResumeLayout(False)
    Me.TableLayoutPanel2.PerformLayout()
    Me.Panel2.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents tblControl As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents chkClosed As System.Windows.Forms.CheckBox
  Friend WithEvents chkAlign As System.Windows.Forms.CheckBox
  Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
  Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
  Friend WithEvents Panel2 As System.Windows.Forms.Panel
  Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
  Friend WithEvents cmbType As System.Windows.Forms.ComboBox
  Friend WithEvents Panel1 As System.Windows.Forms.Panel
  Friend WithEvents cmbSimplify As System.Windows.Forms.ComboBox
  Friend WithEvents lblFit As System.Windows.Forms.Label
  Friend WithEvents numFit As System.Windows.Forms.NumericUpDown

End Class
End Namespace
