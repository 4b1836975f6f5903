Namespace GUI
Partial Class EH_DefinitionEditor
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnuMain As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolution As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents barStatus As System.Windows.Forms.StatusStrip
    Friend WithEvents lblMessage As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents mnuUndo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRedo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSelectAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeselectAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuInvertSelection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuShiftUpstream As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShiftDownstream As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuGrowUpstream As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuGrowDownstream As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuGrowSelection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRecompute As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBakeSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Canvas As Grasshopper.GUI.Canvas.EH_Canvas
    Friend WithEvents mnuNewDefinition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuOpenDefinition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSaveDefinition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSaveDefinitionAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEmbedDefinition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSaveCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuDefinitionProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuExplicitHistoryWiki As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuStoreCurrentView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRestoreView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuWidgets As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
