Imports System.IO
Imports System.ComponentModel
Imports Grasshopper.GUI.RibbonControl
Imports Grasshopper.Display
Imports Grasshopper.GUI.MRU
Imports Grasshopper.Kernel
Imports Grasshopper.Plugin
Imports Grasshopper.Kernel.Special
Imports RMA.Rhino
Namespace GUI
Partial Public Class EH_DefinitionEditor
    Inherits System.Windows.Forms.Form

#Region "on dialog show -> populate and set view parameters"
    ''' <summary>
    ''' Handles Event when Definition Editor gets loaded. It creates and populates the Uiobjects in the toolbox and asks for default view parameters
    ''' </summary>
    Private Sub DefinitionEditorForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        'This communicates to windows that this form is double buffered and should be handled accordingly
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)

        EH_InstanceServer.EnforceInvariantCulture()
        Call EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)

        'this function creates all UI objects from the proxy objects in the server instance
        Call PopulateRibbon()
        'this function restores all user settings for the definition editor widget
        Call RestoreDialogPositionData()

        'store expanded height for later
        m_ExpandedHeight = Me.Height

        ' The toolbar starts in a state that matches whether a definition is active, before the
        ' definition events are wired up.
        EnableCanvasToolbar(EH_InstanceServer.DefinitionServer.IsActiveDefinition)

        'wire new canvasses into the event call stack of the main canvas views
        Call NewActiveDefinition(EH_InstanceServer.DefinitionServer, EH_InstanceServer.DefinitionServer.ActiveDefinition, Nothing)
        'get events from new active definition object
        AddHandler EH_InstanceServer.DefinitionServer.NewActiveDefinition, AddressOf NewActiveDefinition
        'get events from list of definitions
        AddHandler EH_InstanceServer.DefinitionServer.DefinitionListChanged, AddressOf DefinitionListChanged

    End Sub

#End Region

#Region "on dialog close -> store dimension settings"

    ''' <summary>
    ''' This Event Handler is fired as the Definition Editor is about to close. It is responsible to decide whether the window gets closed or should just be hidden
    ''' </summary>
    Private Sub DefinitionEditorForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Settings are stored on every close attempt, including the ones that are cancelled below
        ' and only hide the form.
        Call StoreDialogPositionData()
        Call Me.Canvas.StoreAllPersistentWidgetSettings()

        ' Only owner, application or Windows shutdown lets the close go ahead. Every other reason
        ' is cancelled and the form is hidden, so the instance and its state survive for FadeIn or
        ' Show.
        Select Case e.CloseReason
            Case CloseReason.ApplicationExitCall, _
                CloseReason.FormOwnerClosing, _
                CloseReason.WindowsShutDown
                RemoveHandler EH_InstanceServer.DefinitionServer.NewActiveDefinition, AddressOf Me.NewActiveDefinition
            Case CloseReason.UserClosing, _
                 CloseReason.None, _
                 CloseReason.TaskManagerClosing, _
                 CloseReason.MdiFormClosing
                ' because we are a child window, we have to ban the definition editor from
                ' being closed on the users side
                e.Cancel = True
                Me.Hide()
        End Select

        ' Focus goes back to the host main window in both branches, so keyboard input lands in
        ' Rhino once the editor is gone.
        ' Win32 call: under Mono it throws (no user32), so a failure is skipped.
        Try : Call SetFocus(RhUtil.RhinoApp.MainWnd.Handle) : Catch : End Try

    End Sub

    ''' <summary>
    ''' size and location are stored in the central settings server
    ''' </summary>
    Private Sub StoreDialogPositionData()

        Call EH_LogServer.AddMessage("Storing Definition Editor Dialog settings", EH_RuntimeMessageType.Info, "EH_DefinitionEditor::StoreDialogPositionData()")
        Call EH_InstanceServer.SettingsServer.SetValue("DefEditor.State", CInt(Me.WindowState))

        Call EH_InstanceServer.SettingsServer.SetValue("DefEditor.Location.X", Me.Location.X)
        Call EH_InstanceServer.SettingsServer.SetValue("DefEditor.Location.Y", Me.Location.Y)

        Call EH_InstanceServer.SettingsServer.SetValue("DefEditor.Size.W", Me.Size.Width)
        ' While collapsed, Height is only the title bar. The expanded height is saved instead so
        ' the next session opens at full size.
        If Not m_Collapsed Then
            Call EH_InstanceServer.SettingsServer.SetValue("DefEditor.Size.H", Me.Size.Height)
        Else
            Call EH_InstanceServer.SettingsServer.SetValue("DefEditor.Size.H", m_ExpandedHeight)
        End If

        Call EH_InstanceServer.SettingsServer.SetValue("DefEditor.RibbonPanel.H", Me.rbnCategories.Height)
        Call EH_LogServer.AddMessage("Finished storing Definition Editor Dialog settings", EH_RuntimeMessageType.Info, "EH_DefinitionEditor::StoreDialogPositionData()")

    End Sub

    Private Sub RestoreDialogPositionData()

        Call EH_LogServer.AddMessage("Retrieving Definition Editor Dialog settings", EH_RuntimeMessageType.Info, "EH_DefinitionEditor::RestoreDialogPositionData()")

        Dim nWindowState As Integer = EH_InstanceServer.SettingsServer.GetValue("DefEditor.State", CInt(FormWindowState.Normal))
        Select Case nWindowState
            ' A window that was closed minimized does not reopen minimized. The stored bounds are
            ' reset to the defaults (100,100, 720x450), and the normal branch below then reads
            ' them back.
            Case FormWindowState.Minimized
                EH_InstanceServer.SettingsServer.SetValue("DefEditor.Location.X", 100)
                EH_InstanceServer.SettingsServer.SetValue("DefEditor.Location.Y", 100)
                EH_InstanceServer.SettingsServer.SetValue("DefEditor.Size.W", 720)
                EH_InstanceServer.SettingsServer.SetValue("DefEditor.Size.H", 450)
            Case FormWindowState.Maximized
                ' A maximized window skips reading the stored location and size but still goes
                ' through the clamping below.
                WindowState = FormWindowState.Maximized
                GoTo DialogReadingDone
        End Select

        Me.WindowState = FormWindowState.Normal
        Me.Location = New Point( _
                    EH_InstanceServer.SettingsServer.GetValue("DefEditor.Location.X", 100), _
                    EH_InstanceServer.SettingsServer.GetValue("DefEditor.Location.Y", 100))

        Me.Size = New Size( _
            EH_InstanceServer.SettingsServer.GetValue("DefEditor.Size.W", 720), _
            EH_InstanceServer.SettingsServer.GetValue("DefEditor.Size.H", 450))

DialogReadingDone:

        ' The location is clamped to the working area of the screen that contains it. With a right
        ' edge of 1920 and a width of 720, X = 1500 becomes 1200.
        Dim r As Rectangle = Screen.GetWorkingArea(Me.Location)
        If Me.Location.X < r.Left Then
            Me.Location = New Point(r.Left, _
                                    Me.Location.Y)
        End If
        If Me.Location.Y < r.Top Then
            Me.Location = New Point(Me.Location.X, _
                                    r.Top)
        End If
        If Me.Location.X > r.Right - Me.Width Then
            Me.Location = New Point(r.Right - Me.Width, _
                                    Me.Location.Y)
        End If
        If Me.Location.Y > r.Bottom - Me.Height Then
            Me.Location = New Point(Me.Location.X, _
                                    r.Bottom - Me.Height)
        End If

        ' The stored ribbon height is snapped to the nearest height the ribbon supports. It
        ' defaults to 100.
        rbnCategories.Height = rbnCategories.NearestHeight(EH_InstanceServer.SettingsServer.GetValue("DefEditor.RibbonPanel.H", 100))
        Call EH_LogServer.AddMessage("Finished retrieving Definition Editor Dialog settings", EH_RuntimeMessageType.Info, "EH_DefinitionEditor::RestoreDialogPositionData()")

    End Sub

#End Region

#Region "populate toolbar functions"
    ''' <summary>
    ''' Go through all definition types and add a UI widget for each one
    ''' </summary>
    Public Sub PopulateRibbon()

        Call EH_LogServer.AddMessage("Commencing ribbon population", EH_RuntimeMessageType.Info, "EH_DefinitionEditor::PopulateRibbon()")
        Dim l_proxies As List(Of EH_ObjectProxy)

        'add a new ribbontab with a certain name to the commandribbon

        Dim l_tabs As New List(Of EH_RibbonTab)
        ' These fixed tabs come first and in this order. Tabs for other categories are appended
        ' after them in the order their first proxy is met.
        l_tabs.Add(New EH_RibbonTab(Me.rbnCategories, "Params"))
        l_tabs.Add(New EH_RibbonTab(Me.rbnCategories, "Logic"))
        l_tabs.Add(New EH_RibbonTab(Me.rbnCategories, "Scalar"))
        l_tabs.Add(New EH_RibbonTab(Me.rbnCategories, "Vector"))
        l_tabs.Add(New EH_RibbonTab(Me.rbnCategories, "Curve"))
        l_tabs.Add(New EH_RibbonTab(Me.rbnCategories, "Surface"))
        l_tabs.Add(New EH_RibbonTab(Me.rbnCategories, "Mesh"))
        l_tabs.Add(New EH_RibbonTab(Me.rbnCategories, "Intersect"))
        l_tabs.Add(New EH_RibbonTab(Me.rbnCategories, "XForm"))

        For Each l_new_tab As EH_RibbonTab In l_tabs
            ' add created tab
            Call rbnCategories.AddTab(l_new_tab)
        Next

        l_tabs(0).Visible = True

        'obtain all UI enabled types
        l_proxies = EH_InstanceServer.ComponentServer.ObjectProxyCache
        Call EH_LogServer.AddMessage(String.Format("Collected {0} Grasshopper UI objects", l_proxies.Count), EH_RuntimeMessageType.Info, "EH_DefinitionEditor::PopulateRibbon()")

        For Each l_proxy As EH_ObjectProxy In l_proxies

            ' if proxy has not extends on UI, skip it
            If Not l_proxy.ExposeInUI Then Continue For

            Dim l_rgcat_found As Boolean = False
            For Each tabby As EH_RibbonTab In l_tabs
                ' check whether proxies are specifying an existing category

                If tabby.Name = l_proxy.category Then
                    tabby.RegisterItem(l_proxy)
                    l_rgcat_found = True
                    ' Each proxy is registered in the first matching tab only.
                    Exit For
                End If
            Next

            ' unknown categories get a tab of their own
            If Not l_rgcat_found Then
                Dim l_tab As New EH_RibbonTab(Me.rbnCategories, l_proxy.category)
                Call rbnCategories.AddTab(l_tab)
                ' Adding the new tab to l_tabs lets later proxies with the same unknown category
                ' find it, so each category gets exactly one tab.
                l_tabs.Add(l_tab)
                l_tab.RegisterItem(l_proxy)
            End If

        Next

        ' Sorting walks rbnCategories.Tabs after all items are registered, so tabs created for
        ' unknown categories are sorted too.
        For Each l_rib_tab As EH_RibbonTab In rbnCategories.Tabs
            l_rib_tab.Sort()
        Next

        Call EH_LogServer.AddMessage("Finished populating ribbon", EH_RuntimeMessageType.Info, "EH_DefinitionEditor::PopulateRibbon()")

    End Sub

    ''' <summary>
    ''' enable a toolstrip
    ''' </summary>
    ''' <param name="bEnable">bool, True -> enable items</param>
    Public Sub EnableCanvasToolbar(ByVal bEnable As Boolean)

        btnDefinitionProperties.Enabled = bEnable
        cmbZoom.Enabled = bEnable
        btnNamedViews.Enabled = bEnable
        btnZoomExtents.Enabled = bEnable
        btnFocusUL.Enabled = bEnable
        btnFocusUR.Enabled = bEnable
        btnFocusLL.Enabled = bEnable
        btnFocusLR.Enabled = bEnable
        btnRecompute.Enabled = bEnable
        btnRebuildEvents.Enabled = bEnable
        btnMakeCluster.Enabled = bEnable
        btnBreakCluster.Enabled = bEnable
        btnBakeSelected.Enabled = bEnable
        btnPreviewSettings.Enabled = bEnable

    End Sub

#End Region

#Region "visibility handling"
    ''' <summary>
    ''' This property lets us decide whether Grasshopper will fade the editor out and in if Rhino needs to swap views or perform other window operations
    ''' </summary>
    Public Shared Property RespondToFadeEvent() As Boolean
        Get
            Return EH_InstanceServer.SettingsServer.GetValue("DefEditor.RespondToFade", True)
        End Get
        Set(ByVal value As Boolean)
            Call EH_InstanceServer.SettingsServer.SetValue("DefEditor.RespondToFade", value)
        End Set
    End Property

    ''' <summary>
    ''' This function will not only fade the definition editor out but also disable non-persited conduits attached to the document in order to save performance
    ''' </summary>
    Public Sub FadeOut()

        If Not Me.Visible Then Return
        ' This reads the same key and default as RespondToFadeEvent. If the key changes, both
        ' places must change.
        If Not EH_InstanceServer.SettingsServer.GetValue("DefEditor.RespondToFade", True) Then Return
        ' Conduits are suspended before Hide because the VisibleChanged handler re-evaluates
        ' conduit validity, and it should already see them suspended.
        Call EH_InstanceServer.DefinitionServer.SuspendConduitEvaluation()
        Call Me.Hide()
        ' Win32 call: under Mono it throws (no user32), so a failure is skipped.
        Try : Call SetFocus(RhUtil.RhinoApp.MainWnd.Handle) : Catch : End Try

    End Sub

    ''' <summary>
    ''' This function fades Grasshopper back in after the user is done working inside Rhino. It also resumes the operation of sleeping conduits.
    ''' </summary>
    Public Sub FadeIn()

        If Me.Visible Then Return
        ' Conduits are resumed before Show for the same reason: the VisibleChanged evaluation then
        ' sees them running. FadeIn does not check DefEditor.RespondToFade, so it shows the editor
        ' whenever it is hidden.
        Call EH_InstanceServer.DefinitionServer.ResumeConduitEvaluation()
        Call Me.Show()
        Call Me.Select()

    End Sub

#End Region

#Region "collapse and expand form"
    ''' <summary>
    ''' Since the commmand ribbon can eat up quite some sceen estate the user is allowed to minimize it by double clicking
    ''' Its restored by double clicking again
    ''' </summary>
    Public Sub CollapseForm()

        If m_Collapsed Then Return

        ' store current height in case we want to get our size back
        m_ExpandedHeight = Math.Max(Me.Height, 200)

        ' calculate height of collapsed window (window border + margins)
        If m_CollapsedHeight < 0 Then
            m_CollapsedHeight = Me.Height - Me.ClientRectangle.Height
        End If

        Me.Height = m_CollapsedHeight
        m_Collapsed = True

    End Sub

    ''' <summary>
    ''' This function is used to restore form bounds after it was collapsed
    ''' </summary>
    Public Sub ExpandForm()

        If Not m_Collapsed Then Return

        Me.Height = m_ExpandedHeight
        m_Collapsed = False

    End Sub

    ''' <summary>
    ''' Switches the form between its collapsed and expanded state
    ''' </summary>
    Public Sub ToggleForm()
        If m_Collapsed Then
            Call ExpandForm()
        Else
            Call CollapseForm()
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        Const WM_SYSCOMMAND As Integer = &H112

        ' window magic
        Const SC_MAXIMIZE As Integer = &HF030
        Const SC_MINIMIZE As Integer = &HF020
        Const SC_CLOSE As Integer = &HF060
        Const SC_MAXIMIZE_DBLCLK As Integer = &HF032

        If m.Msg = WM_SYSCOMMAND Then
            ' A double-click on the title bar arrives as this system command. Returning without
            ' calling the base WndProc stops the window from maximizing and toggles collapse
            ' instead. The maximize button sends SC_MAXIMIZE, which is not intercepted and still
            ' maximizes.
            If m.WParam.ToInt32() = SC_MAXIMIZE_DBLCLK Then
                Call ToggleForm()
                Return
            End If
        End If
        MyBase.WndProc(m)

    End Sub
#End Region

#Region "grab menu events"
    Private Sub ExplicitNetworkEditorForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' When the editor is collapsed, hidden or minimized, keystrokes are passed on to Rhino and
        ' marked handled instead of being mapped to menu shortcuts.
        If m_Collapsed OrElse Not Me.Visible OrElse Me.WindowState = FormWindowState.Minimized Then
            Call EH_GrasshopperPlugin.SendKeyCodeToRhino(e.KeyValue)
            e.Handled = True
        Else
            Call EH_MenuShortcutWrapper.GenerateShortcutCommand(e.KeyData, mnuMain)
        End If

    End Sub
#End Region

#Region "visibility handling"
    Private Sub EH_DefinitionEditor_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Every show and hide, including fades and the hide on close, re-evaluates conduit
        ' validity.
        Call EH_InstanceServer.DefinitionServer.EvaluateConduitValidity()
    End Sub
#End Region

#Region "definition hookup management"
    Private Sub DefinitionListChanged(ByVal sender As EH_DefinitionServer)

        ' The ModifiedChanged subscription is swapped only when the active definition differs from
        ' the tracked one. This keeps at most one definition subscribed, and the title is
        ' refreshed straight away.
        If m_last_used_def IsNot sender.ActiveDefinition Then
            If m_last_used_def IsNot Nothing Then
                RemoveHandler m_last_used_def.ModifiedChanged, AddressOf Me.DefinitionModifiedChanged
                m_last_used_def = Nothing
            End If
            If sender.ActiveDefinition IsNot Nothing Then
                m_last_used_def = sender.ActiveDefinition
                AddHandler m_last_used_def.ModifiedChanged, AddressOf Me.DefinitionModifiedChanged
                Call Me.DefinitionModifiedChanged(m_last_used_def, m_last_used_def.IsModified)
            End If
        End If

        ' The combo box is rebuilt from scratch on every change. With no definitions it is
        ' disabled and the toolbar state is left as it is.
        Me.cmbDefinitions.Items.Clear()
        If sender.Definitions.Count = 0 Then
            Me.cmbDefinitions.Enabled = False
        Else
            Me.cmbDefinitions.Enabled = True
            For Each lDef As EH_Definition In sender.Definitions
                Me.cmbDefinitions.Items.Add(lDef)
            Next

            If sender.ActiveDefinition IsNot Nothing Then
                Me.cmbDefinitions.SelectedItem = sender.ActiveDefinition
                EnableCanvasToolbar(True)
            Else
                EnableCanvasToolbar(False)
            End If
        End If

    End Sub

    Private Sub NewActiveDefinition(ByVal sender As EH_DefinitionServer, ByVal nDef As EH_Definition, ByVal nPrevDef As EH_Definition)

        Call cmbZoom_SetCanvasZoom()

        If m_last_used_def IsNot nDef Then
            If m_last_used_def IsNot Nothing Then
                RemoveHandler m_last_used_def.ModifiedChanged, AddressOf Me.DefinitionModifiedChanged
                m_last_used_def = Nothing
            End If
            If nDef IsNot Nothing Then
                ' The tracked definition is taken from sender.ActiveDefinition, not from nDef.
                m_last_used_def = sender.ActiveDefinition
                AddHandler m_last_used_def.ModifiedChanged, AddressOf Me.DefinitionModifiedChanged
            End If
        End If

        If nPrevDef IsNot Nothing Then
            ' Removing a handler that is not attached does nothing, so this is harmless when the
            ' previous definition was already unsubscribed above.
            RemoveHandler nPrevDef.ModifiedChanged, AddressOf Me.DefinitionModifiedChanged
        End If
        Call DefinitionModifiedChanged(nDef, False)
        ' m_last_used_def already matches the active definition here, so this call only refreshes
        ' the combo box and the title.
        Call DefinitionListChanged(sender)
        If nDef Is Nothing Then
            EnableCanvasToolbar(False)
        Else
            EnableCanvasToolbar(True)
            ' Any other preview mode leaves the current button image unchanged.
            Select Case nDef.PreviewMode
                Case EH_ConduitMode.disabled
                    btnPreviewSettings.Image = My.Resources.PreviewDisabled
                Case EH_ConduitMode.wireframe
                    btnPreviewSettings.Image = My.Resources.PreviewWireFrame
                Case EH_ConduitMode.shaded
                    btnPreviewSettings.Image = My.Resources.PreviewGeometry
            End Select
        End If

        Call EH_InstanceServer.RegenAll()

    End Sub

    ''' <summary>
    ''' update name of definition editor
    ''' </summary>
    ''' <param name="sender">sender of update request</param>
    ''' <param name="bModified">flag if definition is modified, which might update name</param>
    Private Sub DefinitionModifiedChanged(ByVal sender As EH_Definition, ByVal bModified As Boolean)

        ' The title depends only on the file name; bModified does not change it.
        If sender Is Nothing Then
            Me.Text = "Grasshopper - No definition…"
        Else
            Me.Text = "Grasshopper - " & sender.FileNameProxy
        End If

    End Sub

#End Region

    Private Sub mnuFile_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFile.DropDownClosed

    End Sub

#Region "file menu"

    ''' <summary>
    ''' Fires as the user clicks the 'File' menu of the definition editor toolstrip
    ''' </summary>
    Private Sub mnuFile_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles mnuFile.DropDownOpening

        ' Menu enablement is recomputed on each opening from whether a definition is active.
        If EH_InstanceServer.DefinitionServer.IsActiveDefinition Then
            Me.mnuSaveDefinition.Enabled = True
            Me.mnuSaveDefinitionAs.Enabled = True
            Me.mnuSaveCopy.Enabled = True
            Me.mnuMergeDefinition.Enabled = True
            Me.mnuDefinitionProperties.Enabled = True
            Me.mnuClose.Enabled = True
            Me.mnuClose.Text = String.Format("Close {0}", EH_InstanceServer.DefinitionServer.ActiveDefinition.FileNameProxy)
        Else
            Me.mnuSaveDefinition.Enabled = False
            Me.mnuSaveDefinitionAs.Enabled = False
            Me.mnuSaveCopy.Enabled = False
            Me.mnuMergeDefinition.Enabled = False
            Me.mnuDefinitionProperties.Enabled = False
            Me.mnuClose.Enabled = False
            Me.mnuClose.Text = "Close"
        End If

        If EH_InstanceServer.MRU_Server.MRURecordCount = 0 Then
            mnuRecentFiles.Enabled = False
        Else
            mnuRecentFiles.Enabled = True
        End If

    End Sub


    Private Sub mnuNewDefinition_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuNewDefinition.Click

        Call EH_InstanceServer.DefinitionServer.CreateNewActiveDefinition()

    End Sub

    Private Sub mnuOpenDefinition_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuOpenDefinition.Click

        Dim lDefIo As New EH_DefinitionIOWrapper(False)
        If Not lDefIo.ReadFromFile Then Return

        ' since the parser spawns a watcher thread, we can loose
        ' focus, so refresh it here
        Call Application.DoEvents()

        EH_InstanceServer.DefinitionServer.ActiveDefinition = lDefIo.Definition
        ' The loaded definition is solved with a forced update as soon as it becomes active.
        EH_InstanceServer.DefinitionServer.ActiveDefinition.NewSolution(True, EH_SolutionCause.ForceUpdate)
        lDefIo.Definition = Nothing
        lDefIo = Nothing
        Call EH_InstanceServer.RegenCanvas()
        ' The modified flag is cleared last, after solving and regenerating, so a freshly opened
        ' file shows as unmodified.
        EH_InstanceServer.ActiveDefinition.IsModified = False

    End Sub

    Private Sub mnuSaveDefinition_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuSaveDefinition.Click

        If EH_InstanceServer.ActiveDefinition Is Nothing Then Return
        Dim lDefIo As EH_DefinitionIOWrapper = New EH_DefinitionIOWrapper(True)
        lDefIo.SaveToFile()
        ' The list is refreshed after saving so the combo box shows the current file name. Saving
        ' a copy does not refresh it.
        DefinitionListChanged(EH_InstanceServer.DefinitionServer)

    End Sub

    Private Sub mnuSaveDefinitionAs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSaveDefinitionAs.Click

        If EH_InstanceServer.ActiveDefinition Is Nothing Then Return
        Dim lDefIo As New EH_DefinitionIOWrapper(True)
        lDefIo.SaveAsToFile()
        DefinitionListChanged(EH_InstanceServer.DefinitionServer)

    End Sub

    Private Sub mnuSaveCopy_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuSaveCopy.Click

        If EH_InstanceServer.ActiveDefinition Is Nothing Then Return
        Dim lDefIo As EH_DefinitionIOWrapper = New EH_DefinitionIOWrapper(True)
        lDefIo.SaveAsCopyToFile()

    End Sub

    Private Sub mnuRecentFiles_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRecentFiles.DropDownOpening

        If EH_InstanceServer.MRU_Server.MRURecordCount = 0 Then Return

        ' The MRU drop-down and its timeline browser are rebuilt on every opening, and the
        ' file-picked handler is attached to the new browser. The old items are disposed (which
        ' removes them), not left to the finalizer.
        Do While mnuMRU.Items.Count > 0
            mnuMRU.Items(0).Dispose()
        Loop

        mnuMRU.AutoSize = False
        mnuMRU.Width = 250
        mnuMRU.Height = 450
        mnuMRU.AutoClose = True

        ' Create timeline browser and initialize it
        Dim lTimelineBrowser As New EH_MRU_TimeLine
        lTimelineBrowser.SetupTimeline()
        ' Mono's menu layout sizes the drop-down to its items' preferred sizes, so the timeline's
        ' preferred size is pinned to the size set above: at least 250 wide and 450 high.
        lTimelineBrowser.MinimumSize = New Size(250, 450)
        lTimelineBrowser.MaximumSize = New Size(0, 450)
        AddHandler lTimelineBrowser.MRU_BrowserFilePicked, AddressOf Me.MRU_BrowserFilePicked

        ' Add timeline as MRU item

        EH_DefinitionObject.Menu_AppendGenericCustomItem(mnuMRU, lTimelineBrowser, True, 250, False)

        ' Fix the timeline item's size
        Dim lItem As ToolStripControlHost = mnuMRU.Items.Item(0)
        lItem.AutoSize = False
        ' The 2 px margin keeps the hosted timeline inside the drop-down's display rectangle.
        lItem.Width = mnuMRU.DisplayRectangle.Width - 2
        lItem.Height = mnuMRU.DisplayRectangle.Height - 2


    End Sub

    Private Sub MRU_BrowserFilePicked(ByVal sender As EH_MRU_TimeLine, ByVal path As String)

        ' Both menu levels are closed before DoEvents so they are gone from the screen while a
        ' possibly slow read runs.
        mnuRecentFiles.HideDropDown()
        mnuRecentFiles.DropDown.Close()
        mnuFile.HideDropDown()
        mnuFile.DropDown.Close()
        ' Close the MRU Builder and file menu.. the response might take time, we don't want to have
        ' a menu dangling, right?
        Call Windows.Forms.Application.DoEvents()

        Dim lDefIo As New EH_DefinitionIOWrapper(False)

        If Not lDefIo.ReadFromFile(path) Then
            ' On a failed read the File drop-down is closed as well.
            mnuFile.DropDown.Close(ToolStripDropDownCloseReason.AppClicked)
            Return
        End If

        EH_InstanceServer.DefinitionServer.ActiveDefinition = lDefIo.Definition
        EH_InstanceServer.DefinitionServer.ActiveDefinition.NewSolution(True, EH_SolutionCause.ForceUpdate)
        lDefIo.Definition = Nothing
        lDefIo = Nothing
        EH_InstanceServer.RegenCanvas()
        ' Focus moves to the canvas once the menus are closed and the file is loaded.
        EH_InstanceServer.ActiveCanvas.Select()
        ' reset modified status
        EH_InstanceServer.ActiveDefinition.IsModified = False

    End Sub

    Private Sub mnuMergeDefinition_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuMergeDefinition.Click

        Dim lDefIo As New EH_DefinitionIOWrapper(False)
        If Not lDefIo.ReadFromFile Then Exit Sub
        ' since the parser spawns a watcher thread, we can loose
        ' focus, so refresh it here
        Call Application.DoEvents()
        lDefIo.Definition.ExpireSolution()
        ' With no active definition, merging behaves like opening and leaves the result
        ' unmodified.
        If Not EH_InstanceServer.DefinitionServer.IsActiveDefinition Then
            EH_InstanceServer.DefinitionServer.ActiveDefinition = lDefIo.Definition
            EH_InstanceServer.DefinitionServer.ActiveDefinition.NewSolution(True, EH_SolutionCause.ForceUpdate)
            EH_InstanceServer.ActiveDefinition.IsModified = False
        Else
            ' Existing objects are deselected and all incoming ones selected before the merge, so
            ' selection afterwards marks the merged objects.
            EH_InstanceServer.DefinitionServer.ActiveDefinition.DeselectAll()
            lDefIo.Definition.SelectAll()
            EH_InstanceServer.DefinitionServer.ActiveDefinition.MergeDefinition(lDefIo.Definition, True)
            EH_InstanceServer.DefinitionServer.ActiveDefinition.NewSolution(False, EH_SolutionCause.ForceUpdate)
            ' Unlike opening, a merge marks the target definition as modified.
            EH_InstanceServer.DefinitionServer.ActiveDefinition.Modified()
        End If

        lDefIo.Definition = Nothing
        lDefIo = Nothing
        Call EH_InstanceServer.RegenCanvas()

    End Sub

    Private Sub EmbedDefinitionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuEmbedDefinition.Click

        MsgBox("Embed the definition data into the Rhino document.", MsgBoxStyle.OkOnly, "Planned feature")

    End Sub

    Private Sub DefinitionPropertiesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuDefinitionProperties.Click

        If EH_InstanceServer.ActiveDefinition Is Nothing Then Return
        EH_InstanceServer.ActiveDefinition.Properties.DisplayProperties()

    End Sub

    Private Sub CloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuClose.Click

        If EH_InstanceServer.DefinitionServer.IsActiveDefinition Then
            If EH_InstanceServer.DefinitionServer.ActiveDefinition.IsModified Then
                Select Case MsgBox(String.Format("The definition {0} has been modified.", EH_InstanceServer.DefinitionServer.ActiveDefinition.FileNameProxy) & vbCrLf & "Do you want to save the changes?", CType(MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Question, MsgBoxStyle), "Grasshopper")
                    Case MsgBoxResult.Yes
                        Dim lDefIo As New EH_DefinitionIOWrapper(True)
                        lDefIo.SaveToFile()
                    Case MsgBoxResult.No
                        ' skip and close
                    Case MsgBoxResult.Cancel
                        Return
                End Select
            End If

            ' if we get til here, remove definition
            Call EH_InstanceServer.DefinitionServer.RemoveDefinition(EH_InstanceServer.DefinitionServer.ActiveDefinition)
            ' All views are regenerated after the definition is removed.
            EH_InstanceServer.RegenAll()
        End If

    End Sub

#End Region

#Region "edit menu"

    Private Sub mnuEdit_DropDownClosed(ByVal sender As Object, ByVal e As EventArgs) Handles mnuEdit.DropDownClosed
        ' Undo and Redo are disabled while the Edit menu is open and enabled again when it closes.
        Me.mnuUndo.Enabled = True
        Me.mnuRedo.Enabled = True
    End Sub

    Private Sub mnuEdit_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles mnuEdit.DropDownOpening

        Me.mnuUndo.Enabled = False
        Me.mnuRedo.Enabled = False
        Me.mnuUndoMarker.Visible = False
        Me.mnuUndoServerRecords.Visible = False

    End Sub

    Private Sub mnuUndo_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuUndo.Click

    End Sub

    Private Sub mnuRedo_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuRedo.Click

    End Sub

    Private Sub mnuUndoMarker_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuUndoMarker.Click

    End Sub

    Private Sub mnuUndoServerRecords_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuUndoServerRecords.Click

    End Sub

    Private Sub mnuCopy_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuCopy.Click

        If EH_InstanceServer.ActiveDefinition Is Nothing Then Return
        Dim lDefIo As EH_DefinitionIOWrapper = New EH_DefinitionIOWrapper(True)
        lDefIo.CopyToClipboard(True)
        m_PasteOffset = 0

    End Sub

    Private Sub mnuCut_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuCut.Click

        If EH_InstanceServer.ActiveDefinition Is Nothing Then Return
        Dim lDefIo As EH_DefinitionIOWrapper = New EH_DefinitionIOWrapper(True)
        ' If the copy fails, nothing is removed, so a cut never loses objects that did not reach
        ' the clipboard.
        If Not lDefIo.CopyToClipboard(True) Then Return
        lDefIo.Definition.RemoveSelection(False)
        lDefIo.Definition.NewSolution(False, EH_SolutionCause.CanvasEvent)
        ' Cut leaves the paste offset at -10 where copy leaves 0.
        m_PasteOffset = -10

    End Sub

#End Region

End Class
End Namespace
