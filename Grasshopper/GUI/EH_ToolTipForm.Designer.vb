Option Strict On
Option Explicit On

Namespace GUI

  ''' <summary>
  ''' Custom tooltip form
  ''' </summary>
  ''' <remarks></remarks>
  <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
  Partial Class EH_ToolTipForm
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    <DebuggerNonUserCode()> Public Sub New()
      MyBase.New()

      'This call is required by the Windows Form Designer.
      InitializeComponent()

    End Sub

    'Form overrides dispose to clean up the component list.
    <DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
      Try
        If disposing Then
          If Not (components Is Nothing) Then
            components.Dispose()
          End If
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
    <DebuggerStepThrough()> Private Sub InitializeComponent()
      Me.lblIcon = New System.Windows.Forms.Label
      Me.pnlHeader = New System.Windows.Forms.Panel
      Me.lblHeader = New EH_Label
      Me.pnlContent = New System.Windows.Forms.Panel
      Me.pnlImage = New System.Windows.Forms.Panel
      Me.lblBlock = New EH_Label
      Me.lblDescription = New EH_Label
      Me.pnlHeader.SuspendLayout()
      Me.pnlContent.SuspendLayout()
      Me.pnlImage.SuspendLayout()
      Me.SuspendLayout()
      '
      'lblIcon
      '
      Me.lblIcon.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(120, Byte), Integer))
      Me.lblIcon.Dock = System.Windows.Forms.DockStyle.Left
      Me.lblIcon.Location = New System.Drawing.Point(0, 0)
      Me.lblIcon.Name = "lblIcon"
      Me.lblIcon.Size = New System.Drawing.Size(62, 56)
      Me.lblIcon.TabIndex = 0
      '
      'pnlHeader
      '
      Me.pnlHeader.Controls.Add(Me.lblHeader)
      Me.pnlHeader.Controls.Add(Me.lblIcon)
      Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
      Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
      Me.pnlHeader.Name = "pnlHeader"
      Me.pnlHeader.Size = New System.Drawing.Size(348, 56)
      Me.pnlHeader.TabIndex = 1
      '
      'lblHeader
      '
      Me.lblHeader.AutoEllipsis = True
      Me.lblHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(120, Byte), Integer))
      Me.lblHeader.Dock = System.Windows.Forms.DockStyle.Fill
      Me.lblHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.lblHeader.Location = New System.Drawing.Point(62, 0)
      Me.lblHeader.Name = "lblHeader"
      Me.lblHeader.Size = New System.Drawing.Size(286, 56)
      Me.lblHeader.TabIndex = 4
      Me.lblHeader.Text = "<HEADER>"
      Me.lblHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      Me.lblHeader.UseMnemonic = False
      '
      'pnlContent
      '
      Me.pnlContent.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.pnlContent.Controls.Add(Me.pnlImage)
      Me.pnlContent.Controls.Add(Me.lblDescription)
      Me.pnlContent.Controls.Add(Me.pnlHeader)
      Me.pnlContent.Dock = System.Windows.Forms.DockStyle.Fill
      Me.pnlContent.Location = New System.Drawing.Point(0, 0)
      Me.pnlContent.Name = "pnlContent"
      Me.pnlContent.Size = New System.Drawing.Size(350, 288)
      Me.pnlContent.TabIndex = 2
      '
      'pnlImage
      '
      Me.pnlImage.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
      Me.pnlImage.Controls.Add(Me.lblBlock)
      Me.pnlImage.Dock = System.Windows.Forms.DockStyle.Top
      Me.pnlImage.Location = New System.Drawing.Point(0, 89)
      Me.pnlImage.Name = "pnlImage"
      Me.pnlImage.Padding = New System.Windows.Forms.Padding(10)
      Me.pnlImage.Size = New System.Drawing.Size(348, 147)
      Me.pnlImage.TabIndex = 3
      '
      'lblBlock
      '
      Me.lblBlock.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(180, Byte), Integer))
      Me.lblBlock.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.lblBlock.Dock = System.Windows.Forms.DockStyle.Fill
      Me.lblBlock.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.lblBlock.Location = New System.Drawing.Point(10, 10)
      Me.lblBlock.Name = "lblBlock"
      Me.lblBlock.Size = New System.Drawing.Size(328, 127)
      Me.lblBlock.TabIndex = 5
      Me.lblBlock.Text = "<LIST>"
      '
      'lblDescription
      '
      Me.lblDescription.AutoEllipsis = True
      Me.lblDescription.Dock = System.Windows.Forms.DockStyle.Top
      Me.lblDescription.Location = New System.Drawing.Point(0, 56)
      Me.lblDescription.Name = "lblDescription"
      Me.lblDescription.Size = New System.Drawing.Size(348, 33)
      Me.lblDescription.TabIndex = 4
      Me.lblDescription.Text = "<DESCRIPTION>"
      Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      '
      'EH_ToolTipForm
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.AutoValidate = System.Windows.Forms.AutoValidate.Disable
      Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
      Me.CausesValidation = False
      Me.ClientSize = New System.Drawing.Size(350, 288)
      Me.ControlBox = False
      Me.Controls.Add(Me.pnlContent)
      Me.DoubleBuffered = True
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
      Me.MaximizeBox = False
      Me.MinimizeBox = False
      Me.Name = "EH_ToolTipForm"
      Me.ShowIcon = False
      Me.ShowInTaskbar = False
      Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
      Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
      Me.Text = "Grasshopper Custom Tooltip"
      Me.TopMost = True
      Me.pnlHeader.ResumeLayout(False)
      Me.pnlContent.ResumeLayout(False)
      Me.pnlImage.ResumeLayout(False)
      Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblIcon As System.Windows.Forms.Label
    Friend WithEvents pnlContent As System.Windows.Forms.Panel
    Friend WithEvents pnlImage As System.Windows.Forms.Panel
    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents lblHeader As EH_Label
    Friend WithEvents lblDescription As EH_Label
    Friend WithEvents lblBlock As EH_Label

#End Region

  End Class

End Namespace
