Namespace GUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EH_FontBrowser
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
    Me.pnlStyle = New System.Windows.Forms.Panel
    Me.sldSize = New EH_Slider
    Me.chkItalic = New System.Windows.Forms.CheckBox
    Me.chkBold = New System.Windows.Forms.CheckBox
    Me.lblOBSOLETE = New System.Windows.Forms.Label
    Me.pnlStyle.SuspendLayout()
    Me.SuspendLayout()
    '
    'pnlStyle
    '
    Me.pnlStyle.Controls.Add(Me.sldSize)
    Me.pnlStyle.Controls.Add(Me.chkItalic)
    Me.pnlStyle.Controls.Add(Me.chkBold)
    Me.pnlStyle.Dock = System.Windows.Forms.DockStyle.Top
    Me.pnlStyle.Location = New System.Drawing.Point(2, 2)
    Me.pnlStyle.Name = "pnlStyle"
    Me.pnlStyle.Size = New System.Drawing.Size(164, 80)
    Me.pnlStyle.TabIndex = 0
    '
    'sldSize
    '
    Me.sldSize.DisplayFormat = "{0} Pt"
    Me.sldSize.Dock = System.Windows.Forms.DockStyle.Fill
    Me.sldSize.DrawRail = True
    Me.sldSize.GripBackColor = System.Drawing.SystemColors.Window
    Me.sldSize.GripForeColor = System.Drawing.SystemColors.WindowText
    Me.sldSize.Location = New System.Drawing.Point(0, 44)
    Me.sldSize.Max = 16
    Me.sldSize.Min = 6
    Me.sldSize.Name = "sldSize"
    Me.sldSize.NumericFormat = "#0"
    Me.sldSize.Size = New System.Drawing.Size(164, 36)
    Me.sldSize.TabIndex = 2
    Me.sldSize.TickFrequency = 10
    Me.sldSize.Value = 8
    Me.sldSize.ValueF = 8
    '
    'chkItalic
    '
    Me.chkItalic.Dock = System.Windows.Forms.DockStyle.Top
    Me.chkItalic.FlatStyle = System.Windows.Forms.FlatStyle.Popup
    Me.chkItalic.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.chkItalic.Location = New System.Drawing.Point(0, 22)
    Me.chkItalic.Name = "chkItalic"
    Me.chkItalic.Size = New System.Drawing.Size(164, 22)
    Me.chkItalic.TabIndex = 1
    Me.chkItalic.Text = "Italic"
    Me.chkItalic.UseVisualStyleBackColor = True
    '
    'chkBold
    '
    Me.chkBold.Dock = System.Windows.Forms.DockStyle.Top
    Me.chkBold.FlatStyle = System.Windows.Forms.FlatStyle.Popup
    Me.chkBold.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.chkBold.Location = New System.Drawing.Point(0, 0)
    Me.chkBold.Name = "chkBold"
    Me.chkBold.Size = New System.Drawing.Size(164, 22)
    Me.chkBold.TabIndex = 0
    Me.chkBold.Text = "Bold"
    Me.chkBold.UseVisualStyleBackColor = True
    '
    'lblOBSOLETE
    '
    Me.lblOBSOLETE.Dock = System.Windows.Forms.DockStyle.Fill
    Me.lblOBSOLETE.Font = New System.Drawing.Font("Times New Roman", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblOBSOLETE.ForeColor = System.Drawing.Color.Red
    Me.lblOBSOLETE.Location = New System.Drawing.Point(2, 82)
    Me.lblOBSOLETE.Name = "lblOBSOLETE"
    Me.lblOBSOLETE.Size = New System.Drawing.Size(164, 235)
    Me.lblOBSOLETE.TabIndex = 1
    Me.lblOBSOLETE.Text = "OBSOLETE"
    Me.lblOBSOLETE.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'EH_FontBrowser
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.lblOBSOLETE)
    Me.Controls.Add(Me.pnlStyle)
    Me.Name = "EH_FontBrowser"
    Me.Padding = New System.Windows.Forms.Padding(2)
    Me.Size = New System.Drawing.Size(168, 319)
    Me.pnlStyle.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents pnlStyle As System.Windows.Forms.Panel
  Friend WithEvents chkBold As System.Windows.Forms.CheckBox
  Friend WithEvents chkItalic As System.Windows.Forms.CheckBox
  Friend WithEvents sldSize As EH_Slider
  Friend WithEvents lblOBSOLETE As System.Windows.Forms.Label

End Class
End Namespace
