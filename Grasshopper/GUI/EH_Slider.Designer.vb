Namespace GUI
  Partial Class EH_Slider
    Inherits UserControl

    Private components As System.ComponentModel.IContainer = Nothing

    '''<summary>
    '''Clean up any resources being used.
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(disposing As Boolean)
      Try
        If disposing AndAlso components IsNot Nothing Then
          components.Dispose()
        End If
      Finally
        MyBase.Dispose(disposing)
      End Try
    End Sub

    '''<summary>
    '''Required method for Designer support 
    '''DO NOT change the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
      Me.SuspendLayout()
      '
      'EH_Slider
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.DoubleBuffered = True
      Me.Name = "EH_Slider"
      Me.Size = New System.Drawing.Size(255, 29)
      Me.ResumeLayout(False)

    End Sub

  End Class
End Namespace
