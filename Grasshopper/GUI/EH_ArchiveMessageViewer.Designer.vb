Namespace GUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EH_ArchiveMessageViewer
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
    Me.components = New System.ComponentModel.Container()
    Me.Panel1 = New System.Windows.Forms.Panel()
    Me.btnClose = New System.Windows.Forms.Button()
    Me.lstMessages = New System.Windows.Forms.ListView()
    Me.colType = New System.Windows.Forms.ColumnHeader()
    Me.colMessage = New System.Windows.Forms.ColumnHeader()
    Me.imgTypeIcons = New System.Windows.Forms.ImageList(Me.components)
    Me.Panel1.SuspendLayout()
    Me.SuspendLayout()
    '
    'Panel1
    '
    Me.Panel1.Controls.Add(Me.btnClose)
    Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.Panel1.Location = New System.Drawing.Point(5, 115)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
    Me.Panel1.Size = New System.Drawing.Size(617, 32)
    Me.Panel1.TabIndex = 0
    '
    'btnClose
    '
    Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.btnClose.Dock = System.Windows.Forms.DockStyle.Right
    Me.btnClose.Location = New System.Drawing.Point(537, 8)
    Me.btnClose.Name = "btnClose"
    Me.btnClose.Size = New System.Drawing.Size(80, 24)
    Me.btnClose.TabIndex = 0
    Me.btnClose.Text = "Close"
    Me.btnClose.UseVisualStyleBackColor = True
    '
    'lstMessages
    '
    Me.lstMessages.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colType, Me.colMessage})
    Me.lstMessages.Dock = System.Windows.Forms.DockStyle.Fill
    Me.lstMessages.Location = New System.Drawing.Point(5, 5)
    Me.lstMessages.Name = "lstMessages"
    Me.lstMessages.Size = New System.Drawing.Size(617, 110)
    Me.lstMessages.SmallImageList = Me.imgTypeIcons
    Me.lstMessages.TabIndex = 1
    Me.lstMessages.UseCompatibleStateImageBehavior = False
    Me.lstMessages.View = System.Windows.Forms.View.Details
    '
    'colType
    '
    Me.colType.Text = "Type"
    Me.colType.Width = 95
    '
    'colMessage
    '
    Me.colMessage.Text = "Message"
    Me.colMessage.Width = 511
    '
    'imgTypeIcons
    '
    Me.imgTypeIcons.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
    Me.imgTypeIcons.ImageSize = New System.Drawing.Size(16, 16)
    Me.imgTypeIcons.TransparentColor = System.Drawing.Color.Transparent
    '
    'EH_ArchiveMessageViewer
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(627, 152)
    Me.Controls.Add(Me.lstMessages)
    Me.Controls.Add(Me.Panel1)
    Me.KeyPreview = True
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "EH_ArchiveMessageViewer"
    Me.Padding = New System.Windows.Forms.Padding(5)
    Me.ShowIcon = False
    Me.ShowInTaskbar = False
    Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Archive Messages"
    Me.Panel1.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents Panel1 As System.Windows.Forms.Panel
  Friend WithEvents btnClose As System.Windows.Forms.Button
  Friend WithEvents lstMessages As System.Windows.Forms.ListView
  Friend WithEvents colType As System.Windows.Forms.ColumnHeader
  Friend WithEvents colMessage As System.Windows.Forms.ColumnHeader
  Friend WithEvents imgTypeIcons As System.Windows.Forms.ImageList
End Class
End Namespace
