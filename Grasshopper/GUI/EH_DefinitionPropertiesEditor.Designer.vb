Namespace GUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EH_DefinitionPropertiesEditor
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EH_DefinitionPropertiesEditor))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.tblProperties = New System.Windows.Forms.TableLayoutPanel
        Me.lblRevisions = New System.Windows.Forms.Label
        Me.txtDate = New System.Windows.Forms.TextBox
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtCopyright = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblProjectDate = New System.Windows.Forms.Label
        Me.blProjectName = New System.Windows.Forms.Label
        Me.txtProjectName = New System.Windows.Forms.TextBox
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.lstRevisions = New System.Windows.Forms.ListBox
        Me.txtRevisionTag = New System.Windows.Forms.TextBox
        Me.btnAddRevision = New System.Windows.Forms.Button
        Me.Panel1.SuspendLayout()
        Me.tblProperties.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnOK)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(3, 338)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.Panel1.Size = New System.Drawing.Size(286, 32)
        Me.Panel1.TabIndex = 0
        '
        'btnOK
        '
        Me.btnOK.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnOK.Location = New System.Drawing.Point(126, 8)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(80, 24)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnCancel.Location = New System.Drawing.Point(206, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 24)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'tblProperties
        '
        Me.tblProperties.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Inset
        Me.tblProperties.ColumnCount = 2
        Me.tblProperties.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.tblProperties.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblProperties.Controls.Add(Me.lblRevisions, 0, 4)
        Me.tblProperties.Controls.Add(Me.txtDate, 1, 1)
        Me.tblProperties.Controls.Add(Me.txtDescription, 1, 3)
        Me.tblProperties.Controls.Add(Me.Label2, 0, 3)
        Me.tblProperties.Controls.Add(Me.txtCopyright, 1, 2)
        Me.tblProperties.Controls.Add(Me.Label1, 0, 2)
        Me.tblProperties.Controls.Add(Me.lblProjectDate, 0, 1)
        Me.tblProperties.Controls.Add(Me.blProjectName, 0, 0)
        Me.tblProperties.Controls.Add(Me.txtProjectName, 1, 0)
        Me.tblProperties.Controls.Add(Me.Panel2, 1, 4)
        Me.tblProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblProperties.Location = New System.Drawing.Point(3, 3)
        Me.tblProperties.Name = "tblProperties"
        Me.tblProperties.RowCount = 5
        Me.tblProperties.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblProperties.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblProperties.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tblProperties.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.tblProperties.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblProperties.Size = New System.Drawing.Size(286, 335)
        Me.tblProperties.TabIndex = 1
        '
        'lblRevisions
        '
        Me.lblRevisions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRevisions.Location = New System.Drawing.Point(5, 190)
        Me.lblRevisions.Name = "lblRevisions"
        Me.lblRevisions.Size = New System.Drawing.Size(74, 143)
        Me.lblRevisions.TabIndex = 9
        Me.lblRevisions.Text = "Revisions"
        Me.lblRevisions.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDate
        '
        Me.txtDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDate.Location = New System.Drawing.Point(84, 24)
        Me.txtDate.Margin = New System.Windows.Forms.Padding(0)
        Me.txtDate.Name = "txtDate"
        Me.txtDate.ReadOnly = True
        Me.txtDate.Size = New System.Drawing.Size(200, 20)
        Me.txtDate.TabIndex = 8
        '
        'txtDescription
        '
        Me.txtDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDescription.Location = New System.Drawing.Point(84, 88)
        Me.txtDescription.Margin = New System.Windows.Forms.Padding(0)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(200, 100)
        Me.txtDescription.TabIndex = 7
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Location = New System.Drawing.Point(5, 88)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 100)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Description"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCopyright
        '
        Me.txtCopyright.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtCopyright.Location = New System.Drawing.Point(84, 46)
        Me.txtCopyright.Margin = New System.Windows.Forms.Padding(0)
        Me.txtCopyright.Multiline = True
        Me.txtCopyright.Name = "txtCopyright"
        Me.txtCopyright.Size = New System.Drawing.Size(200, 40)
        Me.txtCopyright.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(5, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 40)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Copyright"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblProjectDate
        '
        Me.lblProjectDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblProjectDate.Location = New System.Drawing.Point(5, 24)
        Me.lblProjectDate.Name = "lblProjectDate"
        Me.lblProjectDate.Size = New System.Drawing.Size(74, 20)
        Me.lblProjectDate.TabIndex = 2
        Me.lblProjectDate.Text = "Date"
        Me.lblProjectDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'blProjectName
        '
        Me.blProjectName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.blProjectName.Location = New System.Drawing.Point(5, 2)
        Me.blProjectName.Name = "blProjectName"
        Me.blProjectName.Size = New System.Drawing.Size(74, 20)
        Me.blProjectName.TabIndex = 0
        Me.blProjectName.Text = "Name"
        Me.blProjectName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtProjectName
        '
        Me.txtProjectName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtProjectName.Location = New System.Drawing.Point(84, 2)
        Me.txtProjectName.Margin = New System.Windows.Forms.Padding(0)
        Me.txtProjectName.Name = "txtProjectName"
        Me.txtProjectName.ReadOnly = True
        Me.txtProjectName.Size = New System.Drawing.Size(200, 20)
        Me.txtProjectName.TabIndex = 1
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.lstRevisions)
        Me.Panel2.Controls.Add(Me.txtRevisionTag)
        Me.Panel2.Controls.Add(Me.btnAddRevision)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(84, 190)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(200, 143)
        Me.Panel2.TabIndex = 10
        '
        'lstRevisions
        '
        Me.lstRevisions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstRevisions.FormattingEnabled = True
        Me.lstRevisions.IntegralHeight = False
        Me.lstRevisions.Location = New System.Drawing.Point(0, 0)
        Me.lstRevisions.Name = "lstRevisions"
        Me.lstRevisions.ScrollAlwaysVisible = True
        Me.lstRevisions.Size = New System.Drawing.Size(200, 47)
        Me.lstRevisions.TabIndex = 11
        '
        'txtRevisionTag
        '
        Me.txtRevisionTag.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.txtRevisionTag.Location = New System.Drawing.Point(0, 47)
        Me.txtRevisionTag.Margin = New System.Windows.Forms.Padding(0)
        Me.txtRevisionTag.Multiline = True
        Me.txtRevisionTag.Name = "txtRevisionTag"
        Me.txtRevisionTag.ReadOnly = True
        Me.txtRevisionTag.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtRevisionTag.Size = New System.Drawing.Size(200, 73)
        Me.txtRevisionTag.TabIndex = 11
        '
        'btnAddRevision
        '
        Me.btnAddRevision.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnAddRevision.Location = New System.Drawing.Point(0, 120)
        Me.btnAddRevision.Name = "btnAddRevision"
        Me.btnAddRevision.Size = New System.Drawing.Size(200, 23)
        Me.btnAddRevision.TabIndex = 12
        Me.btnAddRevision.Text = "Add Revision..."
        Me.btnAddRevision.UseVisualStyleBackColor = True
        '
        'EH_DefinitionPropertiesEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 373)
        Me.Controls.Add(Me.tblProperties)
        Me.Controls.Add(Me.Panel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(300, 400)
        Me.Name = "EH_DefinitionPropertiesEditor"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "<title>"
        Me.Panel1.ResumeLayout(False)
        Me.tblProperties.ResumeLayout(False)
        Me.tblProperties.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents tblProperties As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents blProjectName As System.Windows.Forms.Label
    Friend WithEvents txtProjectName As System.Windows.Forms.TextBox
    Friend WithEvents lblProjectDate As System.Windows.Forms.Label
    Friend WithEvents txtCopyright As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtDate As System.Windows.Forms.TextBox
    Friend WithEvents lblRevisions As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents lstRevisions As System.Windows.Forms.ListBox
    Friend WithEvents btnAddRevision As System.Windows.Forms.Button
    Friend WithEvents txtRevisionTag As System.Windows.Forms.TextBox
End Class
End Namespace
