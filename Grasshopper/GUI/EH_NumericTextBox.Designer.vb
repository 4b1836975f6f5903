Namespace GUI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EH_NumericTextBox
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides Dispose to clean up the component list.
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

    'WARNING: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EH_NumericTextBox))
        Me.txtContent = New System.Windows.Forms.TextBox()
        Me.imgScrollIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlScroll = New EH_DoubleBufferedPanel()
        Me.SuspendLayout()
        '
        'txtContent
        '
        Me.txtContent.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtContent.Location = New System.Drawing.Point(0, 0)
        Me.txtContent.Name = "txtContent"
        Me.txtContent.Size = New System.Drawing.Size(90, 13)
        Me.txtContent.TabIndex = 0
        Me.txtContent.Text = "1.000"
        Me.txtContent.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'imgScrollIcons
        '
        Me.imgScrollIcons.ImageStream = CType(resources.GetObject("imgScrollIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgScrollIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.imgScrollIcons.Images.SetKeyName(0, "NumArrow_Down_Black.png")
        Me.imgScrollIcons.Images.SetKeyName(1, "NumArrow_Up_Black.png")
        '
        'pnlScroll
        '
        Me.pnlScroll.BackColor = System.Drawing.SystemColors.Control
        Me.pnlScroll.Location = New System.Drawing.Point(139, 0)
        Me.pnlScroll.Name = "pnlScroll"
        Me.pnlScroll.Size = New System.Drawing.Size(16, 16)
        Me.pnlScroll.TabIndex = 1
        '
        'EH_NumericTextBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.pnlScroll)
        Me.Controls.Add(Me.txtContent)
        Me.Name = "EH_NumericTextBox"
        Me.Size = New System.Drawing.Size(159, 20)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected WithEvents txtContent As System.Windows.Forms.TextBox
    Protected WithEvents pnlScroll As EH_DoubleBufferedPanel
    Friend WithEvents imgScrollIcons As System.Windows.Forms.ImageList

End Class
End Namespace
