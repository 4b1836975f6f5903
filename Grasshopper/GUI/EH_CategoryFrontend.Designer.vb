Namespace GUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EH_CategoryFrontend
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
        components = New System.ComponentModel.Container
        SuspendLayout()
        '
        'EH_CategoryFrontend
        '
        AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Name = "EH_CategoryFrontend"
        Padding = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Size = New System.Drawing.Size(262, 140)
        ResumeLayout(False)

    End Sub


End Class
End Namespace
