Namespace GUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EH_ASSERT_DIALOG
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlControls = New System.Windows.Forms.Panel
        Me.btnOK = New System.Windows.Forms.Button
        Me.pnlMessage = New System.Windows.Forms.Panel
        Me.lblMessage = New System.Windows.Forms.Label
        Me.pnlIcon = New System.Windows.Forms.Panel
        Me.lblStackInfo = New System.Windows.Forms.Label
        Me.lstStack = New System.Windows.Forms.ListView
        Me.colMethod = New System.Windows.Forms.ColumnHeader
        Me.colFile = New System.Windows.Forms.ColumnHeader
        Me.pnlControls.SuspendLayout()
        Me.pnlMessage.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlControls
        '
        Me.pnlControls.Controls.Add(Me.btnOK)
        Me.pnlControls.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlControls.Location = New System.Drawing.Point(5, 315)
        Me.pnlControls.Name = "pnlControls"
        Me.pnlControls.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.pnlControls.Size = New System.Drawing.Size(757, 32)
        Me.pnlControls.TabIndex = 0
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnOK.Location = New System.Drawing.Point(677, 8)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(80, 24)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "Close"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'pnlMessage
        '
        Me.pnlMessage.Controls.Add(Me.lblMessage)
        Me.pnlMessage.Controls.Add(Me.pnlIcon)
        Me.pnlMessage.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlMessage.Location = New System.Drawing.Point(5, 5)
        Me.pnlMessage.Name = "pnlMessage"
        Me.pnlMessage.Size = New System.Drawing.Size(757, 50)
        Me.pnlMessage.TabIndex = 1
        '
        'lblMessage
        '
        Me.lblMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMessage.Location = New System.Drawing.Point(55, 0)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(702, 50)
        Me.lblMessage.TabIndex = 1
        Me.lblMessage.Text = "Assert message"
        '
        'pnlIcon
        '
        Me.pnlIcon.BackgroundImage = Global.Grasshopper.My.Resources.Resources.Error_40x40
        Me.pnlIcon.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.pnlIcon.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlIcon.Location = New System.Drawing.Point(0, 0)
        Me.pnlIcon.Name = "pnlIcon"
        Me.pnlIcon.Size = New System.Drawing.Size(55, 50)
        Me.pnlIcon.TabIndex = 0
        '
        'lblStackInfo
        '
        Me.lblStackInfo.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblStackInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStackInfo.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.lblStackInfo.Location = New System.Drawing.Point(5, 55)
        Me.lblStackInfo.Name = "lblStackInfo"
        Me.lblStackInfo.Size = New System.Drawing.Size(757, 30)
        Me.lblStackInfo.TabIndex = 4
        Me.lblStackInfo.Text = "Breakpoint call stack information:"
        Me.lblStackInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lstStack
        '
        Me.lstStack.BackColor = System.Drawing.SystemColors.Window
        Me.lstStack.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstStack.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colMethod, Me.colFile})
        Me.lstStack.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstStack.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstStack.FullRowSelect = True
        Me.lstStack.GridLines = True
        Me.lstStack.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstStack.Location = New System.Drawing.Point(5, 85)
        Me.lstStack.MultiSelect = False
        Me.lstStack.Name = "lstStack"
        Me.lstStack.Size = New System.Drawing.Size(757, 230)
        Me.lstStack.TabIndex = 5
        Me.lstStack.UseCompatibleStateImageBehavior = False
        Me.lstStack.View = System.Windows.Forms.View.Details
        '
        'colMethod
        '
        Me.colMethod.Text = "Method"
        Me.colMethod.Width = 230
        '
        'colFile
        '
        Me.colFile.Text = "File"
        Me.colFile.Width = 450
        '
        'EH_ASSERT_DIALOG
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(767, 352)
        Me.Controls.Add(Me.lstStack)
        Me.Controls.Add(Me.lblStackInfo)
        Me.Controls.Add(Me.pnlMessage)
        Me.Controls.Add(Me.pnlControls)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(300, 200)
        Me.Name = "EH_ASSERT_DIALOG"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Grasshopper breakpoint"
        Me.pnlControls.ResumeLayout(False)
        Me.pnlMessage.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlControls As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents pnlMessage As System.Windows.Forms.Panel
    Friend WithEvents pnlIcon As System.Windows.Forms.Panel
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents lblStackInfo As System.Windows.Forms.Label
    Friend WithEvents lstStack As System.Windows.Forms.ListView
    Friend WithEvents colMethod As System.Windows.Forms.ColumnHeader
    Friend WithEvents colFile As System.Windows.Forms.ColumnHeader
End Class
End Namespace
