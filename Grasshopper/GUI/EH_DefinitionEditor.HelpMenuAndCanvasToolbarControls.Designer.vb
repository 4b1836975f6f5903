Namespace GUI
Partial Class EH_DefinitionEditor
    Inherits System.Windows.Forms.Form

    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuRespondToDefinitionEvents As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRespondToModelEvents As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MainPageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InterfaceExplainedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PersistentDataExplainedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VolatileDataExplainedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DatastreamMatchingExplainedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator18 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DownloadExampleFilesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CanvasSplitter As Grasshopper.GUI.EH_Splitter
    Friend WithEvents HistoryObjectsWikiPageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExpressionLanguageWikiToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSketch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCollapseWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHideDuringPickers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOpenGLSprites As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CanvasToolbar As System.Windows.Forms.ToolStrip
    Friend WithEvents btnCloseCanvasToolbar As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmbZoom As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents btnNamedViews As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents btnStoreView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator20 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnRebuildEvents As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents btnRespondToRhino As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnRespondToExplicitHistory As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnRecompute As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator21 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnFocusUL As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnFocusUR As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnFocusLL As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnFocusLR As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnBakeSelected As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPreviewSettings As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents btnNoPreview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnWireframePreview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnShadedPreview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnDefinitionProperties As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnZoomExtents As System.Windows.Forms.ToolStripButton

End Class
End Namespace
