Namespace GUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EH_RemoteCanvasDockBar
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
        Me.tlbDefAccess = New System.Windows.Forms.ToolStrip
        Me.cmbDefinitions = New System.Windows.Forms.ToolStripComboBox
        Me.btnRecompute = New System.Windows.Forms.ToolStripButton
        Me.btnRebuildEvents = New System.Windows.Forms.ToolStripDropDownButton
        Me.btnRespondToRhino = New System.Windows.Forms.ToolStripMenuItem
        Me.btnRespondToExpHis = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.btnPreviewSettings = New System.Windows.Forms.ToolStripDropDownButton
        Me.btnNoPreview = New System.Windows.Forms.ToolStripMenuItem
        Me.btnWireframePreview = New System.Windows.Forms.ToolStripMenuItem
        Me.btnShadedPreview = New System.Windows.Forms.ToolStripMenuItem
        Me.pnlControls = New System.Windows.Forms.Panel
        Me.tlbDefAccess.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlbDefAccess
        '
        Me.tlbDefAccess.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tlbDefAccess.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmbDefinitions, Me.btnRecompute, Me.btnRebuildEvents, Me.ToolStripSeparator1, Me.btnPreviewSettings})
        Me.tlbDefAccess.Location = New System.Drawing.Point(0, 0)
        Me.tlbDefAccess.Name = "tlbDefAccess"
        Me.tlbDefAccess.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tlbDefAccess.Size = New System.Drawing.Size(221, 27)
        Me.tlbDefAccess.TabIndex = 0
        Me.tlbDefAccess.Text = "DockBar Toolstrip"
        '
        'cmbDefinitions
        '
        Me.cmbDefinitions.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.cmbDefinitions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDefinitions.Enabled = False
        Me.cmbDefinitions.Name = "cmbDefinitions"
        Me.cmbDefinitions.Size = New System.Drawing.Size(120, 27)
        Me.cmbDefinitions.ToolTipText = "Active Definition"
        '
        'btnRecompute
        '
        Me.btnRecompute.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRecompute.Enabled = False
        Me.btnRecompute.Image = Global.Grasshopper.My.Resources.Resources.RecomputeSolution
        Me.btnRecompute.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnRecompute.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRecompute.Name = "btnRecompute"
        Me.btnRecompute.Size = New System.Drawing.Size(24, 24)
        Me.btnRecompute.Text = "Rebuild solution"
        '
        'btnRebuildEvents
        '
        Me.btnRebuildEvents.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRebuildEvents.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnRespondToRhino, Me.btnRespondToExpHis})
        Me.btnRebuildEvents.Enabled = False
        Me.btnRebuildEvents.Image = Global.Grasshopper.My.Resources.Resources.EventResponder
        Me.btnRebuildEvents.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnRebuildEvents.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRebuildEvents.Name = "btnRebuildEvents"
        Me.btnRebuildEvents.Size = New System.Drawing.Size(33, 24)
        Me.btnRebuildEvents.Text = "Auto rebuild events"
        '
        'btnRespondToRhino
        '
        Me.btnRespondToRhino.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnRespondToRhino.Name = "btnRespondToRhino"
        Me.btnRespondToRhino.Size = New System.Drawing.Size(200, 22)
        Me.btnRespondToRhino.Text = "Respond to Rhino events"
        '
        'btnRespondToExpHis
        '
        Me.btnRespondToExpHis.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnRespondToExpHis.Name = "btnRespondToExpHis"
        Me.btnRespondToExpHis.Size = New System.Drawing.Size(200, 22)
        Me.btnRespondToExpHis.Text = "Respond to ExpHis events"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 27)
        '
        'btnPreviewSettings
        '
        Me.btnPreviewSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPreviewSettings.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNoPreview, Me.btnWireframePreview, Me.btnShadedPreview})
        Me.btnPreviewSettings.Enabled = False
        Me.btnPreviewSettings.Image = Global.Grasshopper.My.Resources.Resources.PreviewGeometry
        Me.btnPreviewSettings.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnPreviewSettings.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPreviewSettings.Name = "btnPreviewSettings"
        Me.btnPreviewSettings.Size = New System.Drawing.Size(33, 24)
        Me.btnPreviewSettings.Text = "Preview Mode"
        '
        'btnNoPreview
        '
        Me.btnNoPreview.Image = Global.Grasshopper.My.Resources.Resources.PreviewDisabled
        Me.btnNoPreview.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnNoPreview.Name = "btnNoPreview"
        Me.btnNoPreview.Size = New System.Drawing.Size(169, 26)
        Me.btnNoPreview.Text = "No preview"
        '
        'btnWireframePreview
        '
        Me.btnWireframePreview.Image = Global.Grasshopper.My.Resources.Resources.PreviewWireFrame
        Me.btnWireframePreview.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnWireframePreview.Name = "btnWireframePreview"
        Me.btnWireframePreview.Size = New System.Drawing.Size(169, 26)
        Me.btnWireframePreview.Text = "Wireframe preview"
        '
        'btnShadedPreview
        '
        Me.btnShadedPreview.Image = Global.Grasshopper.My.Resources.Resources.PreviewGeometry
        Me.btnShadedPreview.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnShadedPreview.Name = "btnShadedPreview"
        Me.btnShadedPreview.Size = New System.Drawing.Size(169, 26)
        Me.btnShadedPreview.Text = "Shaded preview"
        '
        'pnlControls
        '
        Me.pnlControls.AutoScroll = True
        Me.pnlControls.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlControls.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlControls.Location = New System.Drawing.Point(0, 27)
        Me.pnlControls.Name = "pnlControls"
        Me.pnlControls.Size = New System.Drawing.Size(221, 272)
        Me.pnlControls.TabIndex = 1
        '
        'EH_RemoteCanvasDockBar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlControls)
        Me.Controls.Add(Me.tlbDefAccess)
        Me.Name = "EH_RemoteCanvasDockBar"
        Me.Padding = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.Size = New System.Drawing.Size(221, 302)
        Me.tlbDefAccess.ResumeLayout(False)
        Me.tlbDefAccess.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tlbDefAccess As System.Windows.Forms.ToolStrip
    Friend WithEvents pnlControls As System.Windows.Forms.Panel
    Friend WithEvents cmbDefinitions As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents btnRecompute As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnRebuildEvents As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents btnRespondToRhino As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnRespondToExpHis As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnPreviewSettings As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents btnNoPreview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnWireframePreview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnShadedPreview As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
