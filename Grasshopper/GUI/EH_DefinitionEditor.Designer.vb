Namespace GUI
Partial Class EH_DefinitionEditor
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EH_DefinitionEditor))
        Me.mnuMain = New System.Windows.Forms.MenuStrip
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuNewDefinition = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuOpenDefinition = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRecentFiles = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuMRU = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.NoRecentFilesToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSaveDefinition = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSaveDefinitionAs = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSaveCopy = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEmbedDefinition = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuDefinitionProperties = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuClose = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEdit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuUndo = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRedo = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuUndoServerRecords = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuUndoMarker = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuCut = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCopy = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuPaste = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuSelectAll = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDeselectAll = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuInvertSelection = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuGrowSelection = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuGrowUpstream = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuGrowDownstream = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuShiftUpstream = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuShiftDownstream = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuView = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRemoteControlPanel = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCategoryPanels = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuShowCanvasToolbar = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuObjectBrowser = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEventLog = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuStoreCurrentView = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRestoreView = New System.Windows.Forms.ToolStripMenuItem
        Me.NoNamedViewsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator22 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuZoomExtents = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFocusUpperLeft = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFocusUpperRight = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFocusLowerLeft = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFocusLowerRight = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuSketch = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuOpenGLSprites = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDeferredRedraw = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDrawIcons = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuWidgets = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuBlankWidgetItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuArrange = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuBringToFront = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuMoveForwards = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuMoveBackwards = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuPutToBack = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator19 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuMakeCluster = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuBreakCluster = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator25 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuSortSelection = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSolution = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRecompute = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuRespondToDefinitionEvents = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRespondToModelEvents = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuBakeSelected = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuPreviewOn = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuPreviewOff = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuPreviewSolutionGeometry = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuShadeSolutionGeometry = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuWindow = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCollapseWindow = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHideDuringPickers = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator24 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCloseHelpForms = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuExplicitHistoryWiki = New System.Windows.Forms.ToolStripMenuItem
        Me.MainPageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.InterfaceExplainedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HistoryObjectsWikiPageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PersistentDataExplainedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.VolatileDataExplainedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DatastreamMatchingExplainedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExpressionLanguageWikiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator18 = New System.Windows.Forms.ToolStripSeparator
        Me.DownloadExampleFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuGrasshopperGoogleGroup = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem
        Me.cmbDefinitions = New System.Windows.Forms.ToolStripComboBox
        Me.barStatus = New System.Windows.Forms.StatusStrip
        Me.lblRSS = New System.Windows.Forms.ToolStripStatusLabel
        Me.lblStatusSeparator = New System.Windows.Forms.ToolStripStatusLabel
        Me.lblMessage = New System.Windows.Forms.ToolStripStatusLabel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Canvas = New Grasshopper.GUI.Canvas.EH_Canvas
        Me.CanvasToolbar = New System.Windows.Forms.ToolStrip
        Me.btnDefinitionProperties = New System.Windows.Forms.ToolStripButton
        Me.btnStartSketch = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator23 = New System.Windows.Forms.ToolStripSeparator
        Me.cmbZoom = New System.Windows.Forms.ToolStripComboBox
        Me.btnZoomExtents = New System.Windows.Forms.ToolStripButton
        Me.btnFocusUL = New System.Windows.Forms.ToolStripButton
        Me.btnFocusUR = New System.Windows.Forms.ToolStripButton
        Me.btnFocusLL = New System.Windows.Forms.ToolStripButton
        Me.btnFocusLR = New System.Windows.Forms.ToolStripButton
        Me.btnCloseCanvasToolbar = New System.Windows.Forms.ToolStripButton
        Me.btnNamedViews = New System.Windows.Forms.ToolStripDropDownButton
        Me.btnStoreView = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripSeparator20 = New System.Windows.Forms.ToolStripSeparator
        Me.btnRecompute = New System.Windows.Forms.ToolStripButton
        Me.btnRebuildEvents = New System.Windows.Forms.ToolStripDropDownButton
        Me.btnRespondToRhino = New System.Windows.Forms.ToolStripMenuItem
        Me.btnRespondToExplicitHistory = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator21 = New System.Windows.Forms.ToolStripSeparator
        Me.btnMakeCluster = New System.Windows.Forms.ToolStripButton
        Me.btnBreakCluster = New System.Windows.Forms.ToolStripButton
        Me.btnBakeSelected = New System.Windows.Forms.ToolStripButton
        Me.btnPreviewSettings = New System.Windows.Forms.ToolStripDropDownButton
        Me.btnNoPreview = New System.Windows.Forms.ToolStripMenuItem
        Me.btnWireframePreview = New System.Windows.Forms.ToolStripMenuItem
        Me.btnShadedPreview = New System.Windows.Forms.ToolStripMenuItem
        Me.CanvasSplitter = New Grasshopper.GUI.EH_Splitter
        Me.rbnCategories = New Grasshopper.GUI.RibbonControl.EH_RibbonControl
        Me.mnuMergeDefinition = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuMain.SuspendLayout()
        Me.mnuMRU.SuspendLayout()
        Me.barStatus.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.CanvasToolbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.AccessibleRole = System.Windows.Forms.AccessibleRole.MenuBar
        Me.mnuMain.GripMargin = New System.Windows.Forms.Padding(0)
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuEdit, Me.mnuView, Me.mnuArrange, Me.mnuSolution, Me.mnuWindow, Me.mnuHelp, Me.cmbDefinitions})
        Me.mnuMain.Location = New System.Drawing.Point(0, 0)
        Me.mnuMain.Name = "mnuMain"
        Me.mnuMain.Size = New System.Drawing.Size(655, 25)
        Me.mnuMain.TabIndex = 3
        Me.mnuMain.Text = "MainMenu"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuNewDefinition, Me.ToolStripSeparator1, Me.mnuOpenDefinition, Me.mnuRecentFiles, Me.mnuSaveDefinition, Me.mnuSaveDefinitionAs, Me.mnuSaveCopy, Me.mnuMergeDefinition, Me.mnuEmbedDefinition, Me.ToolStripSeparator8, Me.mnuDefinitionProperties, Me.ToolStripSeparator7, Me.mnuClose})
        Me.mnuFile.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(38, 21)
        Me.mnuFile.Text = " File"
        '
        'mnuNewDefinition
        '
        Me.mnuNewDefinition.Image = Global.Grasshopper.My.Resources.Resources.File_New
        Me.mnuNewDefinition.Name = "mnuNewDefinition"
        Me.mnuNewDefinition.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.mnuNewDefinition.Size = New System.Drawing.Size(241, 22)
        Me.mnuNewDefinition.Text = "New Definition..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(238, 6)
        '
        'mnuOpenDefinition
        '
        Me.mnuOpenDefinition.Name = "mnuOpenDefinition"
        Me.mnuOpenDefinition.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.mnuOpenDefinition.Size = New System.Drawing.Size(241, 22)
        Me.mnuOpenDefinition.Text = "Open Definition..."
        '
        'mnuRecentFiles
        '
        Me.mnuRecentFiles.DropDown = Me.mnuMRU
        Me.mnuRecentFiles.Name = "mnuRecentFiles"
        Me.mnuRecentFiles.Size = New System.Drawing.Size(241, 22)
        Me.mnuRecentFiles.Text = "Recent Files"
        '
        'mnuMRU
        '
        Me.mnuMRU.AutoSize = False
        Me.mnuMRU.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NoRecentFilesToolStripMenuItem1})
        Me.mnuMRU.Name = "mnuMRU"
        Me.mnuMRU.OwnerItem = Me.mnuRecentFiles
        Me.mnuMRU.ShowItemToolTips = False
        Me.mnuMRU.Size = New System.Drawing.Size(250, 450)
        '
        'NoRecentFilesToolStripMenuItem1
        '
        Me.NoRecentFilesToolStripMenuItem1.Enabled = False
        Me.NoRecentFilesToolStripMenuItem1.Name = "NoRecentFilesToolStripMenuItem1"
        Me.NoRecentFilesToolStripMenuItem1.Size = New System.Drawing.Size(160, 22)
        Me.NoRecentFilesToolStripMenuItem1.Text = "No Recent Files..."
        '
        'mnuSaveDefinition
        '
        Me.mnuSaveDefinition.Image = Global.Grasshopper.My.Resources.Resources.File_Save
        Me.mnuSaveDefinition.Name = "mnuSaveDefinition"
        Me.mnuSaveDefinition.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.mnuSaveDefinition.Size = New System.Drawing.Size(241, 22)
        Me.mnuSaveDefinition.Text = "Save Definition"
        '
        'mnuSaveDefinitionAs
        '
        Me.mnuSaveDefinitionAs.Image = Global.Grasshopper.My.Resources.Resources.File_SaveAs
        Me.mnuSaveDefinitionAs.Name = "mnuSaveDefinitionAs"
        Me.mnuSaveDefinitionAs.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.mnuSaveDefinitionAs.Size = New System.Drawing.Size(241, 22)
        Me.mnuSaveDefinitionAs.Text = "Save Definition As..."
        '
        'mnuSaveCopy
        '
        Me.mnuSaveCopy.Name = "mnuSaveCopy"
        Me.mnuSaveCopy.Size = New System.Drawing.Size(241, 22)
        Me.mnuSaveCopy.Text = "Save Copy..."
        '
        'mnuEmbedDefinition
        '
        Me.mnuEmbedDefinition.Enabled = False
        Me.mnuEmbedDefinition.Name = "mnuEmbedDefinition"
        Me.mnuEmbedDefinition.Size = New System.Drawing.Size(241, 22)
        Me.mnuEmbedDefinition.Text = "Embed Definition..."
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(238, 6)
        '
        'mnuDefinitionProperties
        '
        Me.mnuDefinitionProperties.Name = "mnuDefinitionProperties"
        Me.mnuDefinitionProperties.Size = New System.Drawing.Size(241, 22)
        Me.mnuDefinitionProperties.Text = "Definition Properties..."
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(238, 6)
        '
        'mnuClose
        '
        Me.mnuClose.Image = Global.Grasshopper.My.Resources.Resources.Log_Error
        Me.mnuClose.Name = "mnuClose"
        Me.mnuClose.Size = New System.Drawing.Size(241, 22)
        Me.mnuClose.Text = "Close {0}"
        '
        'mnuEdit
        '
        Me.mnuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuUndo, Me.mnuRedo, Me.mnuUndoServerRecords, Me.mnuUndoMarker, Me.ToolStripSeparator3, Me.mnuCut, Me.mnuCopy, Me.mnuPaste, Me.mnuDelete, Me.ToolStripSeparator4, Me.mnuSelectAll, Me.mnuDeselectAll, Me.mnuInvertSelection, Me.ToolStripSeparator5, Me.mnuGrowSelection, Me.mnuGrowUpstream, Me.mnuGrowDownstream, Me.ToolStripSeparator10, Me.mnuShiftUpstream, Me.mnuShiftDownstream})
        Me.mnuEdit.Name = "mnuEdit"
        Me.mnuEdit.Size = New System.Drawing.Size(37, 21)
        Me.mnuEdit.Text = "Edit"
        '
        'mnuUndo
        '
        Me.mnuUndo.Image = Global.Grasshopper.My.Resources.Resources.Edit_Undo
        Me.mnuUndo.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuUndo.Name = "mnuUndo"
        Me.mnuUndo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.mnuUndo.Size = New System.Drawing.Size(246, 22)
        Me.mnuUndo.Text = "Undo"
        '
        'mnuRedo
        '
        Me.mnuRedo.Image = Global.Grasshopper.My.Resources.Resources.Edit_Redo
        Me.mnuRedo.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuRedo.Name = "mnuRedo"
        Me.mnuRedo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Y), System.Windows.Forms.Keys)
        Me.mnuRedo.Size = New System.Drawing.Size(246, 22)
        Me.mnuRedo.Text = "Redo"
        '
        'mnuUndoServerRecords
        '
        Me.mnuUndoServerRecords.Name = "mnuUndoServerRecords"
        Me.mnuUndoServerRecords.Size = New System.Drawing.Size(246, 22)
        Me.mnuUndoServerRecords.Text = "Undo Server Records..."
        '
        'mnuUndoMarker
        '
        Me.mnuUndoMarker.Name = "mnuUndoMarker"
        Me.mnuUndoMarker.Size = New System.Drawing.Size(246, 22)
        Me.mnuUndoMarker.Text = "Create Undo Marker..."
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(243, 6)
        '
        'mnuCut
        '
        Me.mnuCut.Image = Global.Grasshopper.My.Resources.Resources.Edit_Cut
        Me.mnuCut.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuCut.Name = "mnuCut"
        Me.mnuCut.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.mnuCut.Size = New System.Drawing.Size(246, 22)
        Me.mnuCut.Text = "Cut"
        '
        'mnuCopy
        '
        Me.mnuCopy.Image = Global.Grasshopper.My.Resources.Resources.Edit_Copy
        Me.mnuCopy.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuCopy.Name = "mnuCopy"
        Me.mnuCopy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.mnuCopy.Size = New System.Drawing.Size(246, 22)
        Me.mnuCopy.Text = "Copy"
        '
        'mnuPaste
        '
        Me.mnuPaste.Image = Global.Grasshopper.My.Resources.Resources.Edit_Paste
        Me.mnuPaste.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuPaste.Name = "mnuPaste"
        Me.mnuPaste.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.mnuPaste.Size = New System.Drawing.Size(246, 22)
        Me.mnuPaste.Text = "Paste"
        '
        'mnuDelete
        '
        Me.mnuDelete.Image = Global.Grasshopper.My.Resources.Resources.Log_Error
        Me.mnuDelete.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuDelete.Name = "mnuDelete"
        Me.mnuDelete.ShortcutKeys = System.Windows.Forms.Keys.Delete
        Me.mnuDelete.Size = New System.Drawing.Size(246, 22)
        Me.mnuDelete.Text = "Delete"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(243, 6)
        '
        'mnuSelectAll
        '
        Me.mnuSelectAll.Image = Global.Grasshopper.My.Resources.Resources.RuntimeInfo
        Me.mnuSelectAll.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuSelectAll.Name = "mnuSelectAll"
        Me.mnuSelectAll.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.mnuSelectAll.Size = New System.Drawing.Size(246, 22)
        Me.mnuSelectAll.Text = "Select All"
        '
        'mnuDeselectAll
        '
        Me.mnuDeselectAll.Image = Global.Grasshopper.My.Resources.Resources.NoRuntimeMessage
        Me.mnuDeselectAll.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuDeselectAll.Name = "mnuDeselectAll"
        Me.mnuDeselectAll.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.mnuDeselectAll.Size = New System.Drawing.Size(246, 22)
        Me.mnuDeselectAll.Text = "Deselect All"
        '
        'mnuInvertSelection
        '
        Me.mnuInvertSelection.Image = Global.Grasshopper.My.Resources.Resources.Edit_InvertSelection
        Me.mnuInvertSelection.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuInvertSelection.Name = "mnuInvertSelection"
        Me.mnuInvertSelection.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.I), System.Windows.Forms.Keys)
        Me.mnuInvertSelection.Size = New System.Drawing.Size(246, 22)
        Me.mnuInvertSelection.Text = "Invert Selection"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(243, 6)
        '
        'mnuGrowSelection
        '
        Me.mnuGrowSelection.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuGrowSelection.Name = "mnuGrowSelection"
        Me.mnuGrowSelection.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.mnuGrowSelection.Size = New System.Drawing.Size(246, 22)
        Me.mnuGrowSelection.Text = "Grow Selection"
        '
        'mnuGrowUpstream
        '
        Me.mnuGrowUpstream.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuGrowUpstream.Name = "mnuGrowUpstream"
        Me.mnuGrowUpstream.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Left), System.Windows.Forms.Keys)
        Me.mnuGrowUpstream.Size = New System.Drawing.Size(246, 22)
        Me.mnuGrowUpstream.Text = "Grow Upstream"
        '
        'mnuGrowDownstream
        '
        Me.mnuGrowDownstream.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuGrowDownstream.Name = "mnuGrowDownstream"
        Me.mnuGrowDownstream.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Right), System.Windows.Forms.Keys)
        Me.mnuGrowDownstream.Size = New System.Drawing.Size(246, 22)
        Me.mnuGrowDownstream.Text = "Grow Downstream"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(243, 6)
        '
        'mnuShiftUpstream
        '
        Me.mnuShiftUpstream.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuShiftUpstream.Name = "mnuShiftUpstream"
        Me.mnuShiftUpstream.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.Left), System.Windows.Forms.Keys)
        Me.mnuShiftUpstream.Size = New System.Drawing.Size(246, 22)
        Me.mnuShiftUpstream.Text = "Shift Upstream"
        '
        'mnuShiftDownstream
        '
        Me.mnuShiftDownstream.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuShiftDownstream.Name = "mnuShiftDownstream"
        Me.mnuShiftDownstream.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.Right), System.Windows.Forms.Keys)
        Me.mnuShiftDownstream.Size = New System.Drawing.Size(246, 22)
        Me.mnuShiftDownstream.Text = "Shift Downstream"
        '
        'mnuView
        '
        Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRemoteControlPanel, Me.mnuCategoryPanels, Me.mnuShowCanvasToolbar, Me.mnuObjectBrowser, Me.mnuEventLog, Me.ToolStripSeparator12, Me.mnuStoreCurrentView, Me.mnuRestoreView, Me.ToolStripSeparator22, Me.mnuZoomExtents, Me.mnuFocusUpperLeft, Me.mnuFocusUpperRight, Me.mnuFocusLowerLeft, Me.mnuFocusLowerRight, Me.ToolStripSeparator14, Me.mnuSketch, Me.ToolStripSeparator11, Me.mnuOpenGLSprites, Me.mnuDeferredRedraw, Me.mnuDrawIcons, Me.mnuWidgets})
        Me.mnuView.Name = "mnuView"
        Me.mnuView.Size = New System.Drawing.Size(41, 21)
        Me.mnuView.Text = "View"
        '
        'mnuRemoteControlPanel
        '
        Me.mnuRemoteControlPanel.Name = "mnuRemoteControlPanel"
        Me.mnuRemoteControlPanel.Size = New System.Drawing.Size(178, 22)
        Me.mnuRemoteControlPanel.Text = "Remote Control Panel"
        '
        'mnuCategoryPanels
        '
        Me.mnuCategoryPanels.Name = "mnuCategoryPanels"
        Me.mnuCategoryPanels.Size = New System.Drawing.Size(178, 22)
        Me.mnuCategoryPanels.Text = "Category Panels"
        '
        'mnuShowCanvasToolbar
        '
        Me.mnuShowCanvasToolbar.Name = "mnuShowCanvasToolbar"
        Me.mnuShowCanvasToolbar.Size = New System.Drawing.Size(178, 22)
        Me.mnuShowCanvasToolbar.Text = "Canvas Toolbar"
        '
        'mnuObjectBrowser
        '
        Me.mnuObjectBrowser.Enabled = False
        Me.mnuObjectBrowser.Name = "mnuObjectBrowser"
        Me.mnuObjectBrowser.Size = New System.Drawing.Size(178, 22)
        Me.mnuObjectBrowser.Text = "Object Browser..."
        '
        'mnuEventLog
        '
        Me.mnuEventLog.Image = Global.Grasshopper.My.Resources.Resources.View_EventLog
        Me.mnuEventLog.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuEventLog.Name = "mnuEventLog"
        Me.mnuEventLog.Size = New System.Drawing.Size(178, 22)
        Me.mnuEventLog.Text = "Event Log..."
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(175, 6)
        '
        'mnuStoreCurrentView
        '
        Me.mnuStoreCurrentView.Name = "mnuStoreCurrentView"
        Me.mnuStoreCurrentView.Size = New System.Drawing.Size(178, 22)
        Me.mnuStoreCurrentView.Text = "Store Current View..."
        '
        'mnuRestoreView
        '
        Me.mnuRestoreView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NoNamedViewsToolStripMenuItem})
        Me.mnuRestoreView.Name = "mnuRestoreView"
        Me.mnuRestoreView.Size = New System.Drawing.Size(178, 22)
        Me.mnuRestoreView.Text = "Restore Named View"
        '
        'NoNamedViewsToolStripMenuItem
        '
        Me.NoNamedViewsToolStripMenuItem.Enabled = False
        Me.NoNamedViewsToolStripMenuItem.Name = "NoNamedViewsToolStripMenuItem"
        Me.NoNamedViewsToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.NoNamedViewsToolStripMenuItem.Text = "No Named Views..."
        '
        'ToolStripSeparator22
        '
        Me.ToolStripSeparator22.Name = "ToolStripSeparator22"
        Me.ToolStripSeparator22.Size = New System.Drawing.Size(175, 6)
        '
        'mnuZoomExtents
        '
        Me.mnuZoomExtents.Image = Global.Grasshopper.My.Resources.Resources.Zoom_All_16
        Me.mnuZoomExtents.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuZoomExtents.Name = "mnuZoomExtents"
        Me.mnuZoomExtents.Size = New System.Drawing.Size(178, 22)
        Me.mnuZoomExtents.Text = "Zoom Extents"
        '
        'mnuFocusUpperLeft
        '
        Me.mnuFocusUpperLeft.Image = Global.Grasshopper.My.Resources.Resources.Zoom_UpperLeft_16
        Me.mnuFocusUpperLeft.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuFocusUpperLeft.Name = "mnuFocusUpperLeft"
        Me.mnuFocusUpperLeft.Size = New System.Drawing.Size(178, 22)
        Me.mnuFocusUpperLeft.Text = "Focus Upper-Left"
        '
        'mnuFocusUpperRight
        '
        Me.mnuFocusUpperRight.Image = Global.Grasshopper.My.Resources.Resources.Zoom_UpperRight_16
        Me.mnuFocusUpperRight.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuFocusUpperRight.Name = "mnuFocusUpperRight"
        Me.mnuFocusUpperRight.Size = New System.Drawing.Size(178, 22)
        Me.mnuFocusUpperRight.Text = "Focus Upper-Right"
        '
        'mnuFocusLowerLeft
        '
        Me.mnuFocusLowerLeft.Image = Global.Grasshopper.My.Resources.Resources.Zoom_LowerLeft_16
        Me.mnuFocusLowerLeft.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuFocusLowerLeft.Name = "mnuFocusLowerLeft"
        Me.mnuFocusLowerLeft.Size = New System.Drawing.Size(178, 22)
        Me.mnuFocusLowerLeft.Text = "Focus Lower-Left"
        '
        'mnuFocusLowerRight
        '
        Me.mnuFocusLowerRight.Image = Global.Grasshopper.My.Resources.Resources.Zoom_LowerRight_16
        Me.mnuFocusLowerRight.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuFocusLowerRight.Name = "mnuFocusLowerRight"
        Me.mnuFocusLowerRight.Size = New System.Drawing.Size(178, 22)
        Me.mnuFocusLowerRight.Text = "Focus Lower-Right"
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(175, 6)
        '
        'mnuSketch
        '
        Me.mnuSketch.Image = Global.Grasshopper.My.Resources.Resources.View_Sketch
        Me.mnuSketch.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuSketch.Name = "mnuSketch"
        Me.mnuSketch.Size = New System.Drawing.Size(178, 22)
        Me.mnuSketch.Text = "Sketch"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(175, 6)
        '
        'mnuOpenGLSprites
        '
        Me.mnuOpenGLSprites.Image = Global.Grasshopper.My.Resources.Resources.View_OpenGLSprites
        Me.mnuOpenGLSprites.Name = "mnuOpenGLSprites"
        Me.mnuOpenGLSprites.Size = New System.Drawing.Size(178, 22)
        Me.mnuOpenGLSprites.Text = "Use OpenGL Sprites"
        '
        'mnuDeferredRedraw
        '
        Me.mnuDeferredRedraw.Image = Global.Grasshopper.My.Resources.Resources.View_DeferredRedraw
        Me.mnuDeferredRedraw.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuDeferredRedraw.Name = "mnuDeferredRedraw"
        Me.mnuDeferredRedraw.Size = New System.Drawing.Size(178, 22)
        Me.mnuDeferredRedraw.Text = "Delay Rhino Updates"
        '
        'mnuDrawIcons
        '
        Me.mnuDrawIcons.Name = "mnuDrawIcons"
        Me.mnuDrawIcons.Size = New System.Drawing.Size(178, 22)
        Me.mnuDrawIcons.Text = "Draw Icons"
        '
        'mnuWidgets
        '
        Me.mnuWidgets.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuBlankWidgetItem})
        Me.mnuWidgets.Name = "mnuWidgets"
        Me.mnuWidgets.Size = New System.Drawing.Size(178, 22)
        Me.mnuWidgets.Text = "Widgets"
        '
        'mnuBlankWidgetItem
        '
        Me.mnuBlankWidgetItem.Enabled = False
        Me.mnuBlankWidgetItem.Name = "mnuBlankWidgetItem"
        Me.mnuBlankWidgetItem.Size = New System.Drawing.Size(174, 22)
        Me.mnuBlankWidgetItem.Text = "No widgets loaded..."
        '
        'mnuArrange
        '
        Me.mnuArrange.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuBringToFront, Me.mnuMoveForwards, Me.mnuMoveBackwards, Me.mnuPutToBack, Me.ToolStripSeparator19, Me.mnuMakeCluster, Me.mnuBreakCluster, Me.ToolStripSeparator25, Me.mnuSortSelection})
        Me.mnuArrange.Name = "mnuArrange"
        Me.mnuArrange.Size = New System.Drawing.Size(58, 21)
        Me.mnuArrange.Text = "Arrange"
        '
        'mnuBringToFront
        '
        Me.mnuBringToFront.Image = Global.Grasshopper.My.Resources.Resources.Arrange_BringToFront
        Me.mnuBringToFront.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuBringToFront.Name = "mnuBringToFront"
        Me.mnuBringToFront.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.mnuBringToFront.Size = New System.Drawing.Size(222, 22)
        Me.mnuBringToFront.Text = "Bring To Front"
        '
        'mnuMoveForwards
        '
        Me.mnuMoveForwards.Enabled = False
        Me.mnuMoveForwards.Image = Global.Grasshopper.My.Resources.Resources.Arrange_MoveForwards
        Me.mnuMoveForwards.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuMoveForwards.Name = "mnuMoveForwards"
        Me.mnuMoveForwards.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.mnuMoveForwards.Size = New System.Drawing.Size(222, 22)
        Me.mnuMoveForwards.Text = "Move Forwards"
        '
        'mnuMoveBackwards
        '
        Me.mnuMoveBackwards.Enabled = False
        Me.mnuMoveBackwards.Image = Global.Grasshopper.My.Resources.Resources.Arrange_MoveBackwards
        Me.mnuMoveBackwards.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuMoveBackwards.Name = "mnuMoveBackwards"
        Me.mnuMoveBackwards.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.B), System.Windows.Forms.Keys)
        Me.mnuMoveBackwards.Size = New System.Drawing.Size(222, 22)
        Me.mnuMoveBackwards.Text = "Move Backwards"
        '
        'mnuPutToBack
        '
        Me.mnuPutToBack.Image = Global.Grasshopper.My.Resources.Resources.Arrange_PutToBack
        Me.mnuPutToBack.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuPutToBack.Name = "mnuPutToBack"
        Me.mnuPutToBack.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.B), System.Windows.Forms.Keys)
        Me.mnuPutToBack.Size = New System.Drawing.Size(222, 22)
        Me.mnuPutToBack.Text = "Put To Back"
        '
        'ToolStripSeparator19
        '
        Me.ToolStripSeparator19.Name = "ToolStripSeparator19"
        Me.ToolStripSeparator19.Size = New System.Drawing.Size(219, 6)
        '
        'mnuMakeCluster
        '
        Me.mnuMakeCluster.Name = "mnuMakeCluster"
        Me.mnuMakeCluster.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.G), System.Windows.Forms.Keys)
        Me.mnuMakeCluster.Size = New System.Drawing.Size(222, 22)
        Me.mnuMakeCluster.Text = "Make Cluster"
        '
        'mnuBreakCluster
        '
        Me.mnuBreakCluster.Name = "mnuBreakCluster"
        Me.mnuBreakCluster.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.U), System.Windows.Forms.Keys)
        Me.mnuBreakCluster.Size = New System.Drawing.Size(222, 22)
        Me.mnuBreakCluster.Text = "Break Cluster"
        '
        'ToolStripSeparator25
        '
        Me.ToolStripSeparator25.Name = "ToolStripSeparator25"
        Me.ToolStripSeparator25.Size = New System.Drawing.Size(219, 6)
        '
        'mnuSortSelection
        '
        Me.mnuSortSelection.Name = "mnuSortSelection"
        Me.mnuSortSelection.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.W), System.Windows.Forms.Keys)
        Me.mnuSortSelection.Size = New System.Drawing.Size(222, 22)
        Me.mnuSortSelection.Text = "Sort Selection"
        '
        'mnuSolution
        '
        Me.mnuSolution.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRecompute, Me.ToolStripSeparator16, Me.mnuRespondToDefinitionEvents, Me.mnuRespondToModelEvents, Me.ToolStripSeparator15, Me.mnuBakeSelected, Me.mnuPreviewOn, Me.mnuPreviewOff, Me.ToolStripSeparator17, Me.mnuPreviewSolutionGeometry, Me.mnuShadeSolutionGeometry})
        Me.mnuSolution.Name = "mnuSolution"
        Me.mnuSolution.Size = New System.Drawing.Size(57, 21)
        Me.mnuSolution.Text = "Solution"
        '
        'mnuRecompute
        '
        Me.mnuRecompute.Image = Global.Grasshopper.My.Resources.Resources.Solution_Solve
        Me.mnuRecompute.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuRecompute.Name = "mnuRecompute"
        Me.mnuRecompute.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.mnuRecompute.Size = New System.Drawing.Size(245, 22)
        Me.mnuRecompute.Text = "Recompute"
        '
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        Me.ToolStripSeparator16.Size = New System.Drawing.Size(242, 6)
        '
        'mnuRespondToDefinitionEvents
        '
        Me.mnuRespondToDefinitionEvents.Checked = True
        Me.mnuRespondToDefinitionEvents.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuRespondToDefinitionEvents.Name = "mnuRespondToDefinitionEvents"
        Me.mnuRespondToDefinitionEvents.Size = New System.Drawing.Size(245, 22)
        Me.mnuRespondToDefinitionEvents.Text = "Grasshopper Events"
        '
        'mnuRespondToModelEvents
        '
        Me.mnuRespondToModelEvents.Checked = True
        Me.mnuRespondToModelEvents.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuRespondToModelEvents.Name = "mnuRespondToModelEvents"
        Me.mnuRespondToModelEvents.Size = New System.Drawing.Size(245, 22)
        Me.mnuRespondToModelEvents.Text = "Rhino Events"
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripSeparator15.Size = New System.Drawing.Size(242, 6)
        '
        'mnuBakeSelected
        '
        Me.mnuBakeSelected.Image = Global.Grasshopper.My.Resources.Resources.Solution_Bake
        Me.mnuBakeSelected.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuBakeSelected.Name = "mnuBakeSelected"
        Me.mnuBakeSelected.ShortcutKeyDisplayString = "Insert"
        Me.mnuBakeSelected.ShortcutKeys = System.Windows.Forms.Keys.Insert
        Me.mnuBakeSelected.Size = New System.Drawing.Size(245, 22)
        Me.mnuBakeSelected.Text = "Bake Selected"
        '
        'mnuPreviewOn
        '
        Me.mnuPreviewOn.Name = "mnuPreviewOn"
        Me.mnuPreviewOn.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Q), System.Windows.Forms.Keys)
        Me.mnuPreviewOn.Size = New System.Drawing.Size(245, 22)
        Me.mnuPreviewOn.Text = "Preview Selected On"
        '
        'mnuPreviewOff
        '
        Me.mnuPreviewOff.Name = "mnuPreviewOff"
        Me.mnuPreviewOff.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.Q), System.Windows.Forms.Keys)
        Me.mnuPreviewOff.Size = New System.Drawing.Size(245, 22)
        Me.mnuPreviewOff.Text = "Preview Selected Off"
        '
        'ToolStripSeparator17
        '
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        Me.ToolStripSeparator17.Size = New System.Drawing.Size(242, 6)
        '
        'mnuPreviewSolutionGeometry
        '
        Me.mnuPreviewSolutionGeometry.Name = "mnuPreviewSolutionGeometry"
        Me.mnuPreviewSolutionGeometry.Size = New System.Drawing.Size(245, 22)
        Me.mnuPreviewSolutionGeometry.Text = "Enable Preview"
        '
        'mnuShadeSolutionGeometry
        '
        Me.mnuShadeSolutionGeometry.Name = "mnuShadeSolutionGeometry"
        Me.mnuShadeSolutionGeometry.Size = New System.Drawing.Size(245, 22)
        Me.mnuShadeSolutionGeometry.Text = "Enable Shading"
        '
        'mnuWindow
        '
        Me.mnuWindow.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCollapseWindow, Me.mnuHideDuringPickers, Me.ToolStripSeparator24})
        Me.mnuWindow.Name = "mnuWindow"
        Me.mnuWindow.Size = New System.Drawing.Size(57, 21)
        Me.mnuWindow.Text = "Window"
        '
        'mnuCollapseWindow
        '
        Me.mnuCollapseWindow.Name = "mnuCollapseWindow"
        Me.mnuCollapseWindow.Size = New System.Drawing.Size(157, 22)
        Me.mnuCollapseWindow.Text = "Collapse"
        '
        'mnuHideDuringPickers
        '
        Me.mnuHideDuringPickers.Name = "mnuHideDuringPickers"
        Me.mnuHideDuringPickers.Size = New System.Drawing.Size(157, 22)
        Me.mnuHideDuringPickers.Text = "Hide while picking"
        '
        'ToolStripSeparator24
        '
        Me.ToolStripSeparator24.Name = "ToolStripSeparator24"
        Me.ToolStripSeparator24.Size = New System.Drawing.Size(154, 6)
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCloseHelpForms, Me.mnuExplicitHistoryWiki, Me.mnuGrasshopperGoogleGroup, Me.ToolStripSeparator9, Me.mnuAbout})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(40, 21)
        Me.mnuHelp.Text = "Help"
        '
        'mnuCloseHelpForms
        '
        Me.mnuCloseHelpForms.Image = Global.Grasshopper.My.Resources.Resources.Help_ClosePopups
        Me.mnuCloseHelpForms.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuCloseHelpForms.Name = "mnuCloseHelpForms"
        Me.mnuCloseHelpForms.Size = New System.Drawing.Size(167, 22)
        Me.mnuCloseHelpForms.Text = "Close Help Panels"
        '
        'mnuExplicitHistoryWiki
        '
        Me.mnuExplicitHistoryWiki.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MainPageToolStripMenuItem, Me.InterfaceExplainedToolStripMenuItem, Me.HistoryObjectsWikiPageToolStripMenuItem, Me.PersistentDataExplainedToolStripMenuItem, Me.VolatileDataExplainedToolStripMenuItem, Me.DatastreamMatchingExplainedToolStripMenuItem, Me.ExpressionLanguageWikiToolStripMenuItem, Me.ToolStripSeparator18, Me.DownloadExampleFilesToolStripMenuItem})
        Me.mnuExplicitHistoryWiki.Image = Global.Grasshopper.My.Resources.Resources.Help_Wiki
        Me.mnuExplicitHistoryWiki.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuExplicitHistoryWiki.Name = "mnuExplicitHistoryWiki"
        Me.mnuExplicitHistoryWiki.Size = New System.Drawing.Size(167, 22)
        Me.mnuExplicitHistoryWiki.Text = "Grasshopper Wiki"
        '
        'MainPageToolStripMenuItem
        '
        Me.MainPageToolStripMenuItem.Image = Global.Grasshopper.My.Resources.Resources.Help_Wiki
        Me.MainPageToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.MainPageToolStripMenuItem.Name = "MainPageToolStripMenuItem"
        Me.MainPageToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
        Me.MainPageToolStripMenuItem.Text = "Main Wiki Page"
        '
        'InterfaceExplainedToolStripMenuItem
        '
        Me.InterfaceExplainedToolStripMenuItem.Image = Global.Grasshopper.My.Resources.Resources.Help_Wiki
        Me.InterfaceExplainedToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.InterfaceExplainedToolStripMenuItem.Name = "InterfaceExplainedToolStripMenuItem"
        Me.InterfaceExplainedToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
        Me.InterfaceExplainedToolStripMenuItem.Text = "Interface Wiki"
        '
        'HistoryObjectsWikiPageToolStripMenuItem
        '
        Me.HistoryObjectsWikiPageToolStripMenuItem.Image = Global.Grasshopper.My.Resources.Resources.Help_Wiki
        Me.HistoryObjectsWikiPageToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.HistoryObjectsWikiPageToolStripMenuItem.Name = "HistoryObjectsWikiPageToolStripMenuItem"
        Me.HistoryObjectsWikiPageToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
        Me.HistoryObjectsWikiPageToolStripMenuItem.Text = "History Objects Wiki"
        '
        'PersistentDataExplainedToolStripMenuItem
        '
        Me.PersistentDataExplainedToolStripMenuItem.Image = Global.Grasshopper.My.Resources.Resources.Help_Wiki
        Me.PersistentDataExplainedToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PersistentDataExplainedToolStripMenuItem.Name = "PersistentDataExplainedToolStripMenuItem"
        Me.PersistentDataExplainedToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
        Me.PersistentDataExplainedToolStripMenuItem.Text = "Persistent Data Wiki"
        '
        'VolatileDataExplainedToolStripMenuItem
        '
        Me.VolatileDataExplainedToolStripMenuItem.Image = Global.Grasshopper.My.Resources.Resources.Help_Wiki
        Me.VolatileDataExplainedToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.VolatileDataExplainedToolStripMenuItem.Name = "VolatileDataExplainedToolStripMenuItem"
        Me.VolatileDataExplainedToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
        Me.VolatileDataExplainedToolStripMenuItem.Text = "Volatile Data Wiki"
        '
        'DatastreamMatchingExplainedToolStripMenuItem
        '
        Me.DatastreamMatchingExplainedToolStripMenuItem.Image = Global.Grasshopper.My.Resources.Resources.Help_Wiki
        Me.DatastreamMatchingExplainedToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.DatastreamMatchingExplainedToolStripMenuItem.Name = "DatastreamMatchingExplainedToolStripMenuItem"
        Me.DatastreamMatchingExplainedToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
        Me.DatastreamMatchingExplainedToolStripMenuItem.Text = "Datastream Matching Wiki"
        '
        'ExpressionLanguageWikiToolStripMenuItem
        '
        Me.ExpressionLanguageWikiToolStripMenuItem.Image = Global.Grasshopper.My.Resources.Resources.Help_Wiki
        Me.ExpressionLanguageWikiToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ExpressionLanguageWikiToolStripMenuItem.Name = "ExpressionLanguageWikiToolStripMenuItem"
        Me.ExpressionLanguageWikiToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
        Me.ExpressionLanguageWikiToolStripMenuItem.Text = "Expression Language Wiki"
        '
        'ToolStripSeparator18
        '
        Me.ToolStripSeparator18.Name = "ToolStripSeparator18"
        Me.ToolStripSeparator18.Size = New System.Drawing.Size(195, 6)
        '
        'DownloadExampleFilesToolStripMenuItem
        '
        Me.DownloadExampleFilesToolStripMenuItem.Image = Global.Grasshopper.My.Resources.Resources.Help_Wiki
        Me.DownloadExampleFilesToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.DownloadExampleFilesToolStripMenuItem.Name = "DownloadExampleFilesToolStripMenuItem"
        Me.DownloadExampleFilesToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
        Me.DownloadExampleFilesToolStripMenuItem.Text = "Download example files"
        '
        'mnuGrasshopperGoogleGroup
        '
        Me.mnuGrasshopperGoogleGroup.Image = Global.Grasshopper.My.Resources.Resources.Help_Wiki
        Me.mnuGrasshopperGoogleGroup.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuGrasshopperGoogleGroup.Name = "mnuGrasshopperGoogleGroup"
        Me.mnuGrasshopperGoogleGroup.Size = New System.Drawing.Size(167, 22)
        Me.mnuGrasshopperGoogleGroup.Text = "Grasshopper Group"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(164, 6)
        '
        'mnuAbout
        '
        Me.mnuAbout.Name = "mnuAbout"
        Me.mnuAbout.Size = New System.Drawing.Size(167, 22)
        Me.mnuAbout.Text = "About..."
        '
        'cmbDefinitions
        '
        Me.cmbDefinitions.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.cmbDefinitions.AutoSize = False
        Me.cmbDefinitions.BackColor = System.Drawing.SystemColors.MenuBar
        Me.cmbDefinitions.DropDownHeight = 200
        Me.cmbDefinitions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDefinitions.DropDownWidth = 150
        Me.cmbDefinitions.Enabled = False
        Me.cmbDefinitions.IntegralHeight = False
        Me.cmbDefinitions.Margin = New System.Windows.Forms.Padding(1, 0, 2, 0)
        Me.cmbDefinitions.MaxDropDownItems = 100
        Me.cmbDefinitions.Name = "cmbDefinitions"
        Me.cmbDefinitions.Size = New System.Drawing.Size(150, 21)
        '
        'barStatus
        '
        Me.barStatus.GripMargin = New System.Windows.Forms.Padding(0)
        Me.barStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblRSS, Me.lblStatusSeparator, Me.lblMessage})
        Me.barStatus.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.barStatus.Location = New System.Drawing.Point(0, 467)
        Me.barStatus.Name = "barStatus"
        Me.barStatus.RenderMode = System.Windows.Forms.ToolStripRenderMode.ManagerRenderMode
        Me.barStatus.Size = New System.Drawing.Size(655, 22)
        Me.barStatus.TabIndex = 4
        '
        'lblRSS
        '
        Me.lblRSS.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.lblRSS.Image = Global.Grasshopper.My.Resources.Resources.Help_RSS
        Me.lblRSS.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblRSS.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.lblRSS.Margin = New System.Windows.Forms.Padding(0, 2, 2, 0)
        Me.lblRSS.Name = "lblRSS"
        Me.lblRSS.Size = New System.Drawing.Size(20, 20)
        Me.lblRSS.Text = "RSS"
        Me.lblRSS.ToolTipText = "Grasshopper Google Group RSS feed"
        '
        'lblStatusSeparator
        '
        Me.lblStatusSeparator.AutoSize = False
        Me.lblStatusSeparator.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.lblStatusSeparator.BorderStyle = System.Windows.Forms.Border3DStyle.Etched
        Me.lblStatusSeparator.Margin = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.lblStatusSeparator.Name = "lblStatusSeparator"
        Me.lblStatusSeparator.Size = New System.Drawing.Size(2, 22)
        '
        'lblMessage
        '
        Me.lblMessage.BorderStyle = System.Windows.Forms.Border3DStyle.Etched
        Me.lblMessage.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblMessage.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.lblMessage.Margin = New System.Windows.Forms.Padding(2, 2, 2, 0)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(19, 20)
        Me.lblMessage.Spring = True
        Me.lblMessage.Text = "..."
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.Canvas)
        Me.Panel1.Controls.Add(Me.CanvasToolbar)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 134)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(655, 333)
        Me.Panel1.TabIndex = 9
        '
        'Canvas
        '
        Me.Canvas.AccessibleRole = System.Windows.Forms.AccessibleRole.Pane
        Me.Canvas.ActiveInteraction = Nothing
        Me.Canvas.ActiveObject = Nothing
        Me.Canvas.ActiveWidget = Nothing
        Me.Canvas.AllowDrop = True
        Me.Canvas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Canvas.Location = New System.Drawing.Point(0, 28)
        Me.Canvas.Name = "Canvas"
        Me.Canvas.Size = New System.Drawing.Size(651, 301)
        Me.Canvas.TabIndex = 0
        Me.Canvas.TooltipDelay = 350
        '
        'CanvasToolbar
        '
        Me.CanvasToolbar.AccessibleRole = System.Windows.Forms.AccessibleRole.ToolBar
        Me.CanvasToolbar.GripMargin = New System.Windows.Forms.Padding(0)
        Me.CanvasToolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.CanvasToolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnDefinitionProperties, Me.btnStartSketch, Me.ToolStripSeparator23, Me.cmbZoom, Me.btnZoomExtents, Me.btnFocusUL, Me.btnFocusUR, Me.btnFocusLL, Me.btnFocusLR, Me.btnCloseCanvasToolbar, Me.btnNamedViews, Me.ToolStripSeparator20, Me.btnRecompute, Me.btnRebuildEvents, Me.ToolStripSeparator21, Me.btnMakeCluster, Me.btnBreakCluster, Me.btnBakeSelected, Me.btnPreviewSettings})
        Me.CanvasToolbar.Location = New System.Drawing.Point(0, 0)
        Me.CanvasToolbar.Name = "CanvasToolbar"
        Me.CanvasToolbar.Padding = New System.Windows.Forms.Padding(1, 0, 1, 1)
        Me.CanvasToolbar.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.CanvasToolbar.Size = New System.Drawing.Size(651, 28)
        Me.CanvasToolbar.TabIndex = 11
        Me.CanvasToolbar.Text = "ToolStrip1"
        '
        'btnDefinitionProperties
        '
        Me.btnDefinitionProperties.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnDefinitionProperties.Image = Global.Grasshopper.My.Resources.Resources.DefinitionProperties
        Me.btnDefinitionProperties.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnDefinitionProperties.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDefinitionProperties.Name = "btnDefinitionProperties"
        Me.btnDefinitionProperties.Size = New System.Drawing.Size(24, 24)
        Me.btnDefinitionProperties.Text = "Definition Properties"
        '
        'btnStartSketch
        '
        Me.btnStartSketch.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnStartSketch.Image = Global.Grasshopper.My.Resources.Resources.SketchInteraction
        Me.btnStartSketch.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnStartSketch.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnStartSketch.Name = "btnStartSketch"
        Me.btnStartSketch.Size = New System.Drawing.Size(24, 24)
        Me.btnStartSketch.Text = "Begin Sketch object"
        '
        'ToolStripSeparator23
        '
        Me.ToolStripSeparator23.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.ToolStripSeparator23.Name = "ToolStripSeparator23"
        Me.ToolStripSeparator23.Size = New System.Drawing.Size(6, 27)
        '
        'cmbZoom
        '
        Me.cmbZoom.AutoSize = False
        Me.cmbZoom.Items.AddRange(New Object() {"5% ", "10% ", "25% ", "50% ", "100% ", "150% ", "200% ", "500% "})
        Me.cmbZoom.Margin = New System.Windows.Forms.Padding(1, 0, 5, 1)
        Me.cmbZoom.MaxLength = 5
        Me.cmbZoom.Name = "cmbZoom"
        Me.cmbZoom.Size = New System.Drawing.Size(60, 21)
        Me.cmbZoom.Text = "100% "
        Me.cmbZoom.ToolTipText = "Zoom factor"
        '
        'btnZoomExtents
        '
        Me.btnZoomExtents.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnZoomExtents.Image = Global.Grasshopper.My.Resources.Resources.Zoom_All
        Me.btnZoomExtents.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnZoomExtents.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnZoomExtents.Name = "btnZoomExtents"
        Me.btnZoomExtents.Size = New System.Drawing.Size(24, 24)
        Me.btnZoomExtents.Text = "Focus on All objects"
        Me.btnZoomExtents.ToolTipText = "Zoom Extents"
        '
        'btnFocusUL
        '
        Me.btnFocusUL.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFocusUL.Image = Global.Grasshopper.My.Resources.Resources.Zoom_UpperLeft
        Me.btnFocusUL.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnFocusUL.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFocusUL.Name = "btnFocusUL"
        Me.btnFocusUL.Size = New System.Drawing.Size(24, 24)
        Me.btnFocusUL.Text = "Focus on Upper-Left corner"
        '
        'btnFocusUR
        '
        Me.btnFocusUR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFocusUR.Image = Global.Grasshopper.My.Resources.Resources.Zoom_UpperRight
        Me.btnFocusUR.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnFocusUR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFocusUR.Name = "btnFocusUR"
        Me.btnFocusUR.Size = New System.Drawing.Size(24, 24)
        Me.btnFocusUR.Text = "Focus on Upper-Right corner"
        '
        'btnFocusLL
        '
        Me.btnFocusLL.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFocusLL.Image = Global.Grasshopper.My.Resources.Resources.Zoom_LowerLeft
        Me.btnFocusLL.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnFocusLL.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFocusLL.Name = "btnFocusLL"
        Me.btnFocusLL.Size = New System.Drawing.Size(24, 24)
        Me.btnFocusLL.Text = "Focus on Lower-Left corner"
        '
        'btnFocusLR
        '
        Me.btnFocusLR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFocusLR.Image = Global.Grasshopper.My.Resources.Resources.Zoom_LowerRight
        Me.btnFocusLR.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnFocusLR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFocusLR.Name = "btnFocusLR"
        Me.btnFocusLR.Size = New System.Drawing.Size(24, 24)
        Me.btnFocusLR.Text = "Focus on Lower-Right corner"
        Me.btnFocusLR.ToolTipText = "Focus on Lower-Right corner"
        '
        'btnCloseCanvasToolbar
        '
        Me.btnCloseCanvasToolbar.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btnCloseCanvasToolbar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnCloseCanvasToolbar.Image = Global.Grasshopper.My.Resources.Resources.HideToolbar
        Me.btnCloseCanvasToolbar.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnCloseCanvasToolbar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCloseCanvasToolbar.Name = "btnCloseCanvasToolbar"
        Me.btnCloseCanvasToolbar.Size = New System.Drawing.Size(24, 24)
        Me.btnCloseCanvasToolbar.Text = "Hide canvas bar"
        '
        'btnNamedViews
        '
        Me.btnNamedViews.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnStoreView, Me.ToolStripSeparator13})
        Me.btnNamedViews.Margin = New System.Windows.Forms.Padding(5, 1, 0, 2)
        Me.btnNamedViews.Name = "btnNamedViews"
        Me.btnNamedViews.Size = New System.Drawing.Size(47, 24)
        Me.btnNamedViews.Text = "Views"
        '
        'btnStoreView
        '
        Me.btnStoreView.Name = "btnStoreView"
        Me.btnStoreView.Size = New System.Drawing.Size(175, 22)
        Me.btnStoreView.Text = "Store current view..."
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(172, 6)
        '
        'ToolStripSeparator20
        '
        Me.ToolStripSeparator20.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.ToolStripSeparator20.Name = "ToolStripSeparator20"
        Me.ToolStripSeparator20.Size = New System.Drawing.Size(6, 27)
        '
        'btnRecompute
        '
        Me.btnRecompute.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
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
        Me.btnRebuildEvents.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnRespondToRhino, Me.btnRespondToExplicitHistory})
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
        Me.btnRespondToRhino.Size = New System.Drawing.Size(171, 22)
        Me.btnRespondToRhino.Text = "Rhino events"
        '
        'btnRespondToExplicitHistory
        '
        Me.btnRespondToExplicitHistory.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnRespondToExplicitHistory.Name = "btnRespondToExplicitHistory"
        Me.btnRespondToExplicitHistory.Size = New System.Drawing.Size(171, 22)
        Me.btnRespondToExplicitHistory.Text = "Grasshopper events"
        '
        'ToolStripSeparator21
        '
        Me.ToolStripSeparator21.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.ToolStripSeparator21.Name = "ToolStripSeparator21"
        Me.ToolStripSeparator21.Size = New System.Drawing.Size(6, 27)
        '
        'btnMakeCluster
        '
        Me.btnMakeCluster.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnMakeCluster.Image = Global.Grasshopper.My.Resources.Resources.MakeCluster
        Me.btnMakeCluster.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnMakeCluster.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnMakeCluster.Name = "btnMakeCluster"
        Me.btnMakeCluster.Size = New System.Drawing.Size(24, 24)
        Me.btnMakeCluster.Text = "Make cluster from selection"
        Me.btnMakeCluster.ToolTipText = "Make cluster from selection"
        '
        'btnBreakCluster
        '
        Me.btnBreakCluster.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnBreakCluster.Image = Global.Grasshopper.My.Resources.Resources.BreakCluster
        Me.btnBreakCluster.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnBreakCluster.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnBreakCluster.Name = "btnBreakCluster"
        Me.btnBreakCluster.Size = New System.Drawing.Size(24, 24)
        Me.btnBreakCluster.Text = "Break selected clusters"
        '
        'btnBakeSelected
        '
        Me.btnBakeSelected.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnBakeSelected.Image = Global.Grasshopper.My.Resources.Resources.BakeSelected_egg
        Me.btnBakeSelected.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnBakeSelected.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnBakeSelected.Name = "btnBakeSelected"
        Me.btnBakeSelected.Size = New System.Drawing.Size(24, 24)
        Me.btnBakeSelected.Text = "Bake selected objects"
        '
        'btnPreviewSettings
        '
        Me.btnPreviewSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPreviewSettings.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNoPreview, Me.btnWireframePreview, Me.btnShadedPreview})
        Me.btnPreviewSettings.Image = Global.Grasshopper.My.Resources.Resources.PreviewGeometry
        Me.btnPreviewSettings.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnPreviewSettings.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPreviewSettings.Name = "btnPreviewSettings"
        Me.btnPreviewSettings.Size = New System.Drawing.Size(33, 24)
        Me.btnPreviewSettings.Text = "Preview mode"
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
        'CanvasSplitter
        '
        Me.CanvasSplitter.BackColor = System.Drawing.SystemColors.Control
        Me.CanvasSplitter.Cursor = System.Windows.Forms.Cursors.HSplit
        Me.CanvasSplitter.Dock = System.Windows.Forms.DockStyle.Top
        Me.CanvasSplitter.Location = New System.Drawing.Point(0, 129)
        Me.CanvasSplitter.MaxSize = 200
        Me.CanvasSplitter.MinSize = 50
        Me.CanvasSplitter.Name = "CanvasSplitter"
        Me.CanvasSplitter.Size = New System.Drawing.Size(655, 5)
        Me.CanvasSplitter.TabIndex = 4
        '
        'rbnCategories
        '
        Me.rbnCategories.AccessibleRole = System.Windows.Forms.AccessibleRole.PageTab
        Me.rbnCategories.ActiveObject = Nothing
        Me.rbnCategories.ActiveTab = Nothing
        Me.rbnCategories.ActiveTabIndex = -1
        Me.rbnCategories.Dock = System.Windows.Forms.DockStyle.Top
        Me.rbnCategories.Location = New System.Drawing.Point(0, 25)
        Me.rbnCategories.Name = "rbnCategories"
        Me.rbnCategories.Size = New System.Drawing.Size(655, 104)
        Me.rbnCategories.TabIndex = 10
        Me.rbnCategories.TooltipDelay = 350
        '
        'mnuMergeDefinition
        '
        Me.mnuMergeDefinition.Name = "mnuMergeDefinition"
        Me.mnuMergeDefinition.Size = New System.Drawing.Size(241, 22)
        Me.mnuMergeDefinition.Text = "Merge Definition"
        '
        'EH_DefinitionEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(655, 489)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.barStatus)
        Me.Controls.Add(Me.CanvasSplitter)
        Me.Controls.Add(Me.rbnCategories)
        Me.Controls.Add(Me.mnuMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.mnuMain
        Me.Name = "EH_DefinitionEditor"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Grasshopper - unnamed*"
        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        Me.mnuMRU.ResumeLayout(False)
        Me.barStatus.ResumeLayout(False)
        Me.barStatus.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.CanvasToolbar.ResumeLayout(False)
        Me.CanvasToolbar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
