Namespace GUI

Partial Class EH_DefinitionEditor
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code"
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuObjectBrowser As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEventLog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFocusUpperLeft As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFocusUpperRight As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator22 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuZoomExtents As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFocusLowerLeft As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFocusLowerRight As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnStartSketch As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuPreviewSolutionGeometry As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShadeSolutionGeometry As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmbDefinitions As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSeparator23 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuShowCanvasToolbar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBlankWidgetItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCategoryPanels As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRemoteControlPanel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NoNamedViewsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuArrange As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBringToFront As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMoveForwards As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMoveBackwards As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPutToBack As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuMakeCluster As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBreakCluster As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator25 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSortSelection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnMakeCluster As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnBreakCluster As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuCloseHelpForms As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator24 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuPreviewOn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPreviewOff As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDrawIcons As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents rbnCategories As RibbonControl.EH_RibbonControl
    Friend WithEvents mnuDeferredRedraw As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuGrasshopperGoogleGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblRSS As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblStatusSeparator As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents mnuUndoMarker As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUndoServerRecords As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRecentFiles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMRU As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents NoRecentFilesToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMergeDefinition As System.Windows.Forms.ToolStripMenuItem
#End Region
End Class

End Namespace
