Namespace GUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EH_ExpressionParserTestDialog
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
        Me.components = New System.ComponentModel.Container
        Me.def5 = New System.Windows.Forms.ToolStripMenuItem
        Me.rtfResult = New System.Windows.Forms.RichTextBox
        Me.def3 = New System.Windows.Forms.ToolStripMenuItem
        Me.def4 = New System.Windows.Forms.ToolStripMenuItem
        Me.def8 = New System.Windows.Forms.ToolStripMenuItem
        Me.def9 = New System.Windows.Forms.ToolStripMenuItem
        Me.def6 = New System.Windows.Forms.ToolStripMenuItem
        Me.def7 = New System.Windows.Forms.ToolStripMenuItem
        Me.btnDefaults = New System.Windows.Forms.Button
        Me.txtExpression = New System.Windows.Forms.TextBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnEval = New System.Windows.Forms.Button
        Me.lblVariableInfo = New System.Windows.Forms.Label
        Me.def2 = New System.Windows.Forms.ToolStripMenuItem
        Me.def1 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDefaults = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.def10 = New System.Windows.Forms.ToolStripMenuItem
        Me.def11 = New System.Windows.Forms.ToolStripMenuItem
        Me.def12 = New System.Windows.Forms.ToolStripMenuItem
        Me.def13 = New System.Windows.Forms.ToolStripMenuItem
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.btnPrintFunctions = New System.Windows.Forms.Button
        Me.btnClearHistory = New System.Windows.Forms.Button
        Me.Panel1.SuspendLayout()
        Me.mnuDefaults.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'def5
        '
        Me.def5.Name = "def5"
        Me.def5.Size = New System.Drawing.Size(248, 22)
        Me.def5.Text = "Mean(1,x,3,4,5,6,7,8,9)"
        '
        'rtfResult
        '
        Me.rtfResult.BackColor = System.Drawing.SystemColors.Window
        Me.rtfResult.DetectUrls = False
        Me.rtfResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtfResult.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtfResult.Location = New System.Drawing.Point(0, 135)
        Me.rtfResult.Name = "rtfResult"
        Me.rtfResult.ReadOnly = True
        Me.rtfResult.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.ForcedBoth
        Me.rtfResult.Size = New System.Drawing.Size(418, 340)
        Me.rtfResult.TabIndex = 4
        Me.rtfResult.Text = ""
        Me.rtfResult.WordWrap = False
        '
        'def3
        '
        Me.def3.Name = "def3"
        Me.def3.Size = New System.Drawing.Size(248, 22)
        Me.def3.Text = "180!"
        '
        'def4
        '
        Me.def4.Name = "def4"
        Me.def4.Size = New System.Drawing.Size(248, 22)
        Me.def4.Text = "Atan2(2.5, pi)"
        '
        'def8
        '
        Me.def8.Name = "def8"
        Me.def8.Size = New System.Drawing.Size(248, 22)
        Me.def8.Text = "Max(3,5,7,2,9,0,1) * Min(8,5,-1,-5)"
        '
        'def9
        '
        Me.def9.Name = "def9"
        Me.def9.Size = New System.Drawing.Size(248, 22)
        Me.def9.Text = "Floor(3.3e2^2)"
        '
        'def6
        '
        Me.def6.Name = "def6"
        Me.def6.Size = New System.Drawing.Size(248, 22)
        Me.def6.Text = "5 ^ SomeText"
        '
        'def7
        '
        Me.def7.Name = "def7"
        Me.def7.Size = New System.Drawing.Size(248, 22)
        Me.def7.Text = "Hypot(3,4) + Sin(Rad(45))"
        '
        'btnDefaults
        '
        Me.btnDefaults.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnDefaults.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDefaults.Location = New System.Drawing.Point(314, 68)
        Me.btnDefaults.Name = "btnDefaults"
        Me.btnDefaults.Size = New System.Drawing.Size(22, 35)
        Me.btnDefaults.TabIndex = 2
        Me.btnDefaults.Text = "»"
        Me.btnDefaults.UseVisualStyleBackColor = True
        '
        'txtExpression
        '
        Me.txtExpression.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtExpression.Font = New System.Drawing.Font("Times New Roman", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtExpression.Location = New System.Drawing.Point(2, 68)
        Me.txtExpression.Name = "txtExpression"
        Me.txtExpression.Size = New System.Drawing.Size(312, 32)
        Me.txtExpression.TabIndex = 1
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.txtExpression)
        Me.Panel1.Controls.Add(Me.btnDefaults)
        Me.Panel1.Controls.Add(Me.btnEval)
        Me.Panel1.Controls.Add(Me.lblVariableInfo)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(2, 5, 2, 0)
        Me.Panel1.Size = New System.Drawing.Size(418, 103)
        Me.Panel1.TabIndex = 3
        '
        'btnEval
        '
        Me.btnEval.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnEval.Location = New System.Drawing.Point(336, 68)
        Me.btnEval.Name = "btnEval"
        Me.btnEval.Size = New System.Drawing.Size(80, 35)
        Me.btnEval.TabIndex = 0
        Me.btnEval.Text = "Evaluate"
        Me.btnEval.UseVisualStyleBackColor = True
        '
        'lblVariableInfo
        '
        Me.lblVariableInfo.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblVariableInfo.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVariableInfo.Location = New System.Drawing.Point(2, 5)
        Me.lblVariableInfo.Name = "lblVariableInfo"
        Me.lblVariableInfo.Size = New System.Drawing.Size(414, 63)
        Me.lblVariableInfo.TabIndex = 5
        Me.lblVariableInfo.Text = "Available variables:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "x = 2.0" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "V = {1.5, 2.5, -5.0}" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'def2
        '
        Me.def2.Name = "def2"
        Me.def2.Size = New System.Drawing.Size(248, 22)
        Me.def2.Text = "125! / 120!"
        '
        'def1
        '
        Me.def1.Name = "def1"
        Me.def1.Size = New System.Drawing.Size(248, 22)
        Me.def1.Text = "Sin(5) + Cos(x)"
        '
        'mnuDefaults
        '
        Me.mnuDefaults.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.def1, Me.def2, Me.def3, Me.def4, Me.def5, Me.def6, Me.def7, Me.def8, Me.def9, Me.ToolStripSeparator1, Me.def10, Me.def11, Me.def12, Me.def13})
        Me.mnuDefaults.Name = "ContextMenuStrip1"
        Me.mnuDefaults.Size = New System.Drawing.Size(249, 296)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(245, 6)
        '
        'def10
        '
        Me.def10.Name = "def10"
        Me.def10.Size = New System.Drawing.Size(248, 22)
        Me.def10.Text = "[unitx + unity] + V"
        '
        'def11
        '
        Me.def11.Name = "def11"
        Me.def11.Size = New System.Drawing.Size(248, 22)
        Me.def11.Text = "{1, -5, 3} * unitz"
        '
        'def12
        '
        Me.def12.Name = "def12"
        Me.def12.Size = New System.Drawing.Size(248, 22)
        Me.def12.Text = "V.z * {6,4,2}"
        '
        'def13
        '
        Me.def13.Name = "def13"
        Me.def13.Size = New System.Drawing.Size(248, 22)
        Me.def13.Text = "[{3,2,0} ** V]"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnPrintFunctions)
        Me.Panel2.Controls.Add(Me.btnClearHistory)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 103)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.Panel2.Size = New System.Drawing.Size(418, 32)
        Me.Panel2.TabIndex = 5
        '
        'btnPrintFunctions
        '
        Me.btnPrintFunctions.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnPrintFunctions.Location = New System.Drawing.Point(100, 8)
        Me.btnPrintFunctions.Name = "btnPrintFunctions"
        Me.btnPrintFunctions.Size = New System.Drawing.Size(100, 24)
        Me.btnPrintFunctions.TabIndex = 1
        Me.btnPrintFunctions.Text = "Print Functions"
        Me.btnPrintFunctions.UseVisualStyleBackColor = True
        '
        'btnClearHistory
        '
        Me.btnClearHistory.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnClearHistory.Location = New System.Drawing.Point(0, 8)
        Me.btnClearHistory.Name = "btnClearHistory"
        Me.btnClearHistory.Size = New System.Drawing.Size(100, 24)
        Me.btnClearHistory.TabIndex = 0
        Me.btnClearHistory.Text = "Clear History"
        Me.btnClearHistory.UseVisualStyleBackColor = True
        '
        'EH_ExpressionParserTestDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(418, 475)
        Me.Controls.Add(Me.rtfResult)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EH_ExpressionParserTestDialog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Expression Parser Test Dialog"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.mnuDefaults.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents def5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents rtfResult As System.Windows.Forms.RichTextBox
    Friend WithEvents def3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents def4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents def8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents def9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents def6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents def7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnDefaults As System.Windows.Forms.Button
    Friend WithEvents txtExpression As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnEval As System.Windows.Forms.Button
    Friend WithEvents def2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents def1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDefaults As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents def10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents def11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents def12 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents def13 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblVariableInfo As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnClearHistory As System.Windows.Forms.Button
    Friend WithEvents btnPrintFunctions As System.Windows.Forms.Button
End Class
End Namespace
