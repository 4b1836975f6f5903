' Handles the definition editor's Edit, View, Widgets, Components and Solution menus, each handler
' acting on the active definition reached through Plugin.EH_InstanceServer and then asking for a
' canvas or full redraw. Most handlers exit at once when no definition is active, while paste
' creates one instead. The DropDownOpening handlers rebuild generated submenus and sync check
' marks just before a menu shows. Items they generate keep their target object in Tag, where the
' matching click handler reads it back. Commands that move the view add an undo record of the
' current viewport before animating to the new one.
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports RMA.UI

Namespace GUI
Partial Public Class EH_DefinitionEditor
    Inherits System.Windows.Forms.Form

#Region "Edit menu"

    ''' <summary>
    ''' Brings the clipboard contents into the active definition as a separate definition and merges
    ''' them in. If the clipboard holds nothing usable the handler stops before anything changes,
    ''' and a missing active definition is created so there is a target to merge into.
    ''' </summary>
    Private Sub mnuPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPaste.Click

        Dim io As New Kernel.EH_DefinitionIOWrapper(False)
        If Not io.PasteFromClipboard Then Exit Sub

        If Plugin.EH_InstanceServer.ActiveDefinition Is Nothing Then
            Plugin.EH_InstanceServer.DefinitionServer.CreateNewActiveDefinition()
        End If

        ' m_PasteOffset grows by 10 on every paste and is never reset here, so successive pastes
        ' land at offsets of 10, 20, 30 and so on in both X and Y, and repeated pastes do not
        ' stack exactly on top of each other.
        m_PasteOffset += 10
        io.Definition.TranslateObjects(New Drawing.Size(m_PasteOffset, m_PasteOffset), False)

        ' Selected before the merge; the DeselectAll below clears only the objects already in the
        ' active definition, so the pasted objects alone end up selected.
        io.Definition.SelectAll()
        ' Expiring and mutating happen on the pasted definition while it is still separate, so
        ' these changes are in place before its objects join the active definition.
        io.Definition.ExpireSolution()
        io.Definition.MutateAllUUIDs()

        ' DeselectAll must come before MergeDefinition; if the order were swapped it would also
        ' clear the selection on the objects just pasted.
        Plugin.EH_InstanceServer.ActiveDefinition.DeselectAll()
        Plugin.EH_InstanceServer.ActiveDefinition.MergeDefinition(io.Definition, True)
        Plugin.EH_InstanceServer.ActiveDefinition.ClearProxySources()
        ' The pasted objects were expired above; this solution computes them.
        Plugin.EH_InstanceServer.ActiveDefinition.NewSolution(False, Grasshopper.Kernel.EH_SolutionCause.CanvasEvent)

        Plugin.EH_InstanceServer.RegenCanvas()
    End Sub
    ''' <summary>
    ''' Deletes the selected objects from the active definition.
    ''' </summary>
    Private Sub mnuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
        If Not Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then Exit Sub
        Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.RemoveSelection(False)

        ' A new solution is computed only when the removal left the definition in one of these two
        ' states. In any other state the solution is left as it is and only the canvas is redrawn.
        Select Case Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.SolutionState
            Case Grasshopper.Kernel.EH_ProcessStep.PartiallyExpired, Grasshopper.Kernel.EH_ProcessStep.PreProcess
                Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.NewSolution(False, Grasshopper.Kernel.EH_SolutionCause.CanvasEvent)
            Case Else
                Plugin.EH_InstanceServer.RegenCanvas()
        End Select
    End Sub
    ''' <summary>
    ''' The selection handlers that follow all share one pattern: change the selection on the active
    ''' definition, then call RegenAll instead of RegenCanvas.
    ''' </summary>
    Private Sub mnuSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSelectAll.Click
        If Not Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then Exit Sub

        Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.SelectAll()
        Plugin.EH_InstanceServer.RegenAll()
    End Sub
    Private Sub mnuDeselectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeselectAll.Click
        If Not Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then Exit Sub

        Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.DeselectAll()
        Plugin.EH_InstanceServer.RegenAll()
    End Sub
    Private Sub mnuInvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInvertSelection.Click
        If Not Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then Exit Sub

        Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.InvertSelection()
        Plugin.EH_InstanceServer.RegenAll()
    End Sub
    Private Sub mnuGrowSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuGrowSelection.Click
        If Not Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then Exit Sub

        ' Across these handlers GrowSelection gets (True, True, True) for grow, (True, False,
        ' True) for grow upstream, (False, True, True) for grow downstream, (True, False, False)
        ' for shift upstream and (False, True, False) for shift downstream. The first two flags
        ' pick the directions, and the third is True for grow and False for shift.
        Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.GrowSelection(True, True, True)
        Plugin.EH_InstanceServer.RegenAll()
    End Sub
    Private Sub mnuGrowUpstream_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuGrowUpstream.Click
        If Not Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then Exit Sub

        Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.GrowSelection(True, False, True)
        Plugin.EH_InstanceServer.RegenAll()
    End Sub
    Private Sub mnuGrowDownstream_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuGrowDownstream.Click
        If Not Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then Exit Sub

        Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.GrowSelection(False, True, True)
        Plugin.EH_InstanceServer.RegenAll()
    End Sub
    Private Sub mnuShiftUpstream_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShiftUpstream.Click
        If Not Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then Exit Sub

        Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.GrowSelection(True, False, False)
        Plugin.EH_InstanceServer.RegenAll()
    End Sub
    Private Sub mnuShiftDownstream_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShiftDownstream.Click
        If Not Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then Exit Sub

        Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.GrowSelection(False, True, False)
        Plugin.EH_InstanceServer.RegenAll()
    End Sub

#End Region

#Region "View menu"

    ''' <summary>
    ''' Runs each time the View menu opens, so every check mark and enabled state shown is read live
    ''' at that moment and never cached.
    ''' </summary>
    Private Sub ViewToolStripMenuItem_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuView.DropDownOpening
        ' These defaults must match the ones in mnuOpenGLSprites_Click and mnuDeferredRedraw_Click,
        ' or the check mark would disagree with the setting that is in effect.
        mnuOpenGLSprites.Checked = Plugin.EH_InstanceServer.SettingsServer.GetValue("UseOpenGLExtensions", True)
        mnuDeferredRedraw.Checked = Plugin.EH_InstanceServer.SettingsServer.GetValue("DeferredRedraw", False)

        '' Restore View
        mnuRestoreView.DropDownItems.Clear()

        Dim hDef As Kernel.EH_Definition = Plugin.EH_InstanceServer.ActiveDefinition
        ' Storing a view needs an active definition. Restoring needs one that holds at least one
        ' named view, so with an empty ViewList the submenu stays disabled and has no items.
        If hDef Is Nothing Then
            '' No active definition.
            mnuStoreCurrentView.Enabled = False
            mnuRestoreView.Enabled = False
        Else
            '' Yes, we do have an active definition.
            mnuStoreCurrentView.Enabled = True

            If hDef.Properties.ViewList.Count = 0 Then
                mnuRestoreView.Enabled = False
            Else
                mnuRestoreView.Enabled = True
                Dim nViewItems As Windows.Forms.ToolStripItem
                For Each nView As Canvas.EH_NamedView In Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.Properties.ViewList
                    nViewItems = mnuRestoreView.DropDownItems.Add(nView.Name)
                    ' ItemRestoreView_Click gets the named view back from Tag, so each generated
                    ' item must carry its view there.
                    nViewItems.Tag = nView
                    AddHandler nViewItems.Click, AddressOf ItemRestoreView_Click
                Next
            End If
        End If

        '' Panels
        mnuRemoteControlPanel.Checked = MRhinoDockBarManager.IsDockBarVisible(EH_RemoteCanvasDockBar.BarID)
        mnuCategoryPanels.Checked = rbnCategories.Visible

        mnuShowCanvasToolbar.Checked = CanvasToolbar.Visible
        mnuDrawIcons.Checked = Kernel.Attributes.EH_ComponentAttributes.DrawComponentIcons
    End Sub


    ''' <summary>
    ''' Toggles the remote canvas dock bar to the opposite of its current visibility. Me.Select()
    ''' then gives focus back to the editor form.
    ''' </summary>
    Private Sub mnuRemoteControlPanel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRemoteControlPanel.Click
        Dim visible As Boolean = MRhinoDockBarManager.IsDockBarVisible(EH_RemoteCanvasDockBar.BarID)
        MRhinoDockBarManager.ShowDockBar(EH_RemoteCanvasDockBar.BarID, Not visible, False)
        Me.Select()
    End Sub
    Private Sub mnuCategoryPanels_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCategoryPanels.Click
        rbnCategories.Visible = Not rbnCategories.Visible
        ' The splitter is tied to the category ribbon's visibility, so it never shows without the
        ' panel it sizes.
        CanvasSplitter.Visible = rbnCategories.Visible
    End Sub
    Private Sub mnuShowCanvasToolbar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShowCanvasToolbar.Click
        CanvasToolbar.Visible = Not CanvasToolbar.Visible
    End Sub
    Private Sub mnuErrorLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEventLog.Click
        ' Opens the log by running a command line string through Rhino instead of calling into the
        ' log directly.
        RhUtil.RhinoApp().RunScript("_GrasshopperLog", 0)
    End Sub
    Private Sub mnuSketch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSketch.Click
        ' Replaces whatever interaction the canvas currently has with a markup interaction bound
        ' to this canvas.
        Dim sketch As New Canvas.EH_Canvas.EH_MarkupInteraction(Me.Canvas)
        Me.Canvas.ActiveInteraction = sketch
    End Sub
    Private Sub mnuOpenGLSprites_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpenGLSprites.Click
        ' The default True must match the one used when the View menu sets its check mark.
        Dim uses As Boolean = Plugin.EH_InstanceServer.SettingsServer.GetValue("UseOpenGLExtensions", True)
        Plugin.EH_InstanceServer.SettingsServer.SetValue("UseOpenGLExtensions", Not uses)

        ' Each definition that has a conduit re-reads its settings, so the change applies to all
        ' open definitions and not only the active one. The document regen then redraws the Rhino
        ' viewports with the new setting.
        For Each hDef As Kernel.EH_Definition In Plugin.EH_InstanceServer.DefinitionServer.Definitions
            If hDef.Conduit IsNot Nothing Then hDef.Conduit.ReEvaluateStickySettings()
        Next
        RhUtil.RhinoApp().ActiveDoc().Regen()
    End Sub
    Private Sub mnuDeferredRedraw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeferredRedraw.Click
        ' Only the stored setting is flipped here, and nothing else in this handler reacts to it.
        Dim uses As Boolean = Plugin.EH_InstanceServer.SettingsServer.GetValue("DeferredRedraw", False)
        Plugin.EH_InstanceServer.SettingsServer.SetValue("DeferredRedraw", Not uses)
    End Sub
    Private Sub mnuDrawTags_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDrawIcons.Click
        ' DrawComponentIcons is a shared flag on the attributes class, so flipping it affects
        ' every component's attributes at the same time.
        Kernel.Attributes.EH_ComponentAttributes.DrawComponentIcons = Not Kernel.Attributes.EH_ComponentAttributes.DrawComponentIcons

        ' Switching between icons and text can change object sizes, so each object in the active
        ' definition redoes its layout before the canvas redraws. Other definitions are not laid
        ' out again here.
        If Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then
            For Each hObj As Kernel.IEH_DefinitionObject In Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.Objects
                hObj.Attributes.PerformLayout()
            Next
        End If

        Plugin.EH_InstanceServer.RegenCanvas()
    End Sub
    Private Sub mnuStoreCurrentView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStoreCurrentView.Click
        If Not Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then Exit Sub

        ' The named view starts with an empty name and an empty point and is then filled from the
        ' active canvas viewport. The editor dialog edits this same instance, and it is the one
        ' added on OK.
        Dim nView As New Canvas.EH_NamedView(String.Empty, PointF.Empty)
        nView.LoadViewFromViewport(Plugin.EH_InstanceServer.ActiveCanvas.Viewport, False)
        Dim nvEditor As New Canvas.EH_NamedViewEditor()
        nvEditor.LoadNamedView(nView)

        ' The NamedViewChanged handler is attached only for the lifetime of the modal dialog. It
        ' is removed before Dispose so the disposed editor keeps no reference to this form.
        AddHandler nvEditor.NamedViewChanged, AddressOf NamedViewEditor_NamedViewChanged

        EH_FormPlacementUtil.CenterFormOnCursor(nvEditor, True)
        Dim result As DialogResult = nvEditor.ShowDialog(Plugin.EH_InstanceServer.DefinitionEditor)
        ' Only OK stores the view. Any other result drops it, even though the canvas may already
        ' have moved to preview it.
        If result = Windows.Forms.DialogResult.OK Then
            Plugin.EH_InstanceServer.ActiveDefinition.Properties.ViewList.Add(nView)
        End If

        RemoveHandler nvEditor.NamedViewChanged, AddressOf NamedViewEditor_NamedViewChanged
        nvEditor.Dispose()
    End Sub
    ''' <summary>
    ''' Called while the named view editor is open. The undo record must be taken before
    ''' SetToViewportSmooth so that it captures the viewport as it was, letting undo return to the
    ''' earlier view.
    ''' </summary>
    Private Sub NamedViewEditor_NamedViewChanged(ByVal sender As Canvas.EH_NamedViewEditor, ByVal nView As Canvas.EH_NamedView)
        If Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then
            Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.AddUndoRecord_ViewChanged("Set Named View", Plugin.EH_InstanceServer.ActiveCanvas.Viewport)
        End If
        nView.SetToViewportSmooth(Plugin.EH_InstanceServer.ActiveCanvas)
    End Sub

#Region "View focus"
    ''' <summary>
    ''' Frames the whole definition. The bounding box grows by 10 on each side and the screen port
    ''' shrinks by 10 on each side, and the zoom is whichever axis fits worse.
    ''' </summary>
    Private Sub mnuZoomExtents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoomExtents.Click
        If Not Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then Exit Sub

        Dim extents As Drawing.RectangleF = Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.BoundingBox(False)
        extents.Inflate(10, 10)

        ' Inflating on all sides does not move the center, so this is also the midpoint of the raw
        ' bounding box.
        Dim center As New Drawing.PointF(0.5F * (extents.Left + extents.Right), 0.5F * (extents.Top + extents.Bottom))
        Dim availablePort As Drawing.RectangleF = Plugin.EH_InstanceServer.ActiveCanvas.Viewport.ScreenPort
        availablePort.Inflate(-10, -10)

        Dim widthZoom As Single = availablePort.Width / extents.Width
        Dim heightZoom As Single = availablePort.Height / extents.Height
        ' Worked example: extents 1980 by 980 inflate to 2000 by 1000, and a 1020 by 520 screen
        ' port shrinks to 1000 by 500. Width zoom is 0.5 and height zoom is 0.5, so zoom is 0.5. A
        ' small definition giving ratios above 1 is capped at 1, so zoom extents never enlarges
        ' past 100%.
        Dim zoom As Single = Math.Min(widthZoom, heightZoom)
        If zoom > 1.0F Then zoom = 1.0F

        If Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.AddUndoRecord_ViewChanged("Zoom Extents", Plugin.EH_InstanceServer.ActiveCanvas.Viewport)
        Dim nView As New Canvas.EH_NamedView("", center, zoom, False)
        nView.SetToViewportSmooth(Plugin.EH_InstanceServer.ActiveCanvas)
    End Sub
    ''' <summary>
    ''' The four focus handlers keep the current zoom and move the view center so that the chosen
    ''' corner of the definition's bounding box sits near the matching corner of the screen.
    ''' </summary>
    Private Sub mnuFocusUpperLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFocusUpperLeft.Click
        If Not Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then Exit Sub

        Dim extents As Drawing.RectangleF = Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.BoundingBox(False)
        Dim center As New Drawing.PointF(extents.Left, extents.Top)
        ' The center is placed 0.45 of the visible width and height inward from the corner. Since
        ' the view spans half its size on each side of its center, the corner ends up 0.05 of that
        ' size from the edges. For example, with a left of 50 and a visible width of 1000, center
        ' X is 500, the view spans 0 to 1000, and the corner sits 50 in.
        center.X += 0.45F * Plugin.EH_InstanceServer.ActiveCanvas.Viewport.VisibleRegion.Width
        center.Y += 0.45F * Plugin.EH_InstanceServer.ActiveCanvas.Viewport.VisibleRegion.Height

        If Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.AddUndoRecord_ViewChanged("Focus UL", Plugin.EH_InstanceServer.ActiveCanvas.Viewport)

        Dim nView As New Canvas.EH_NamedView("", center, Plugin.EH_InstanceServer.ActiveCanvas.Viewport.Zoom, False)
        nView.SetToViewportSmooth(Plugin.EH_InstanceServer.ActiveCanvas)
    End Sub
    Private Sub mnuFocusUpperRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFocusUpperRight.Click
        If Not Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then Exit Sub

        Dim extents As Drawing.RectangleF = Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.BoundingBox(False)
        ' Mirror of the upper-left case. X now steps left from the right edge, so the right side
        ' of the bounding box lands near the right of the screen.
        Dim center As New Drawing.PointF(extents.Right, extents.Top)
        center.X -= 0.45F * Plugin.EH_InstanceServer.ActiveCanvas.Viewport.VisibleRegion.Width
        center.Y += 0.45F * Plugin.EH_InstanceServer.ActiveCanvas.Viewport.VisibleRegion.Height

        If Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.AddUndoRecord_ViewChanged("Focus UR", Plugin.EH_InstanceServer.ActiveCanvas.Viewport)

        Dim nView As New Canvas.EH_NamedView("", center, Plugin.EH_InstanceServer.ActiveCanvas.Viewport.Zoom, False)
        nView.SetToViewportSmooth(Plugin.EH_InstanceServer.ActiveCanvas)
    End Sub
    Private Sub mnuFocusLowerLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFocusLowerLeft.Click
        If Not Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then Exit Sub

        Dim extents As Drawing.RectangleF = Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.BoundingBox(False)
        ' Y steps up from the bottom edge here, which places the lower-left corner near the
        ' bottom-left of the screen.
        Dim center As New Drawing.PointF(extents.Left, extents.Bottom)
        center.X += 0.45F * Plugin.EH_InstanceServer.ActiveCanvas.Viewport.VisibleRegion.Width
        center.Y -= 0.45F * Plugin.EH_InstanceServer.ActiveCanvas.Viewport.VisibleRegion.Height

        If Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.AddUndoRecord_ViewChanged("Focus LL", Plugin.EH_InstanceServer.ActiveCanvas.Viewport)

        Dim nView As New Canvas.EH_NamedView("", center, Plugin.EH_InstanceServer.ActiveCanvas.Viewport.Zoom, False)
        nView.SetToViewportSmooth(Plugin.EH_InstanceServer.ActiveCanvas)
    End Sub
    Private Sub mnuFocusLowerRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFocusLowerRight.Click
        If Not Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then Exit Sub

        Dim extents As Drawing.RectangleF = Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.BoundingBox(False)
        ' X and Y both step inward from the right and bottom edges, which places the lower-right
        ' corner near the bottom-right of the screen.
        Dim center As New Drawing.PointF(extents.Right, extents.Bottom)
        center.X -= 0.45F * Plugin.EH_InstanceServer.ActiveCanvas.Viewport.VisibleRegion.Width
        center.Y -= 0.45F * Plugin.EH_InstanceServer.ActiveCanvas.Viewport.VisibleRegion.Height

        If Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.AddUndoRecord_ViewChanged("Focus LR", Plugin.EH_InstanceServer.ActiveCanvas.Viewport)

        Dim nView As New Canvas.EH_NamedView("", center, Plugin.EH_InstanceServer.ActiveCanvas.Viewport.Zoom, False)
        nView.SetToViewportSmooth(Plugin.EH_InstanceServer.ActiveCanvas)
    End Sub
#End Region

#End Region

#Region "Widget menu"
    ''' <summary>
    ''' Rebuilds the Widgets submenu from the canvas's widget collection each time it opens. Because
    ''' of this, check marks always show current visibility and the click handler needs no way to
    ''' refresh them.
    ''' </summary>
    Private Sub mnuWidgets_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuWidgets.DropDownOpening
        mnuWidgets.DropDownItems.Clear()

        Dim item As Windows.Forms.ToolStripMenuItem
        For Each hWidget As Widgets.IEH_CanvasWidget In Me.Canvas.Widgets
            item = New Windows.Forms.ToolStripMenuItem(hWidget.Name)
            AddHandler item.Click, AddressOf WidgetMenu_Click
            item.Tag = hWidget
            item.Checked = hWidget.Visible
            mnuWidgets.DropDownItems.Add(item)
        Next
    End Sub
    ''' <summary>
    ''' Hooked only to items built in mnuWidgets_DropDownOpening, so the sender is always one of
    ''' those items and its Tag holds the widget to toggle.
    ''' </summary>
    Private Sub WidgetMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim menu As Windows.Forms.ToolStripMenuItem = DirectCast(sender, Windows.Forms.ToolStripMenuItem)
        Dim hWidget As Widgets.IEH_CanvasWidget = DirectCast(menu.Tag, Widgets.IEH_CanvasWidget)

        hWidget.Visible = Not hWidget.Visible
        Plugin.EH_InstanceServer.RegenCanvas()
    End Sub
#End Region

#Region "Components Menu"
    ''' <summary>
    ''' Every handler in this region builds its object list with the same FilterObjects arguments
    ''' and does nothing when that list is empty.
    ''' </summary>
    Private Sub mnuBringToFront_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBringToFront.Click
        Dim hDef As Kernel.EH_Definition = Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition
        If hDef Is Nothing Then Exit Sub

        Dim hObjects As List(Of Kernel.IEH_DefinitionObject) = hDef.FilterObjects(Kernel.EH_FilterTristate.Exclude, Kernel.EH_FilterTristate.Include, Kernel.EH_FilterTristate.DontCare, Kernel.EH_FilterTristate.DontCare)
        If hObjects.Count = 0 Then Exit Sub

        ' ArrangeAttributes is called once for each object, one at a time, in the order the filter
        ' returned them.
        For Each hObj As Kernel.IEH_DefinitionObject In hObjects
            hDef.ArrangeAttributes(hObj.Attributes, Kernel.EH_ArrangeMotion.BringToFront)
        Next
        Plugin.EH_InstanceServer.RegenCanvas()
    End Sub
    Private Sub mnuPutToBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPutToBack.Click
        Dim hDef As Kernel.EH_Definition = Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition
        If hDef Is Nothing Then Exit Sub

        Dim hObjects As List(Of Kernel.IEH_DefinitionObject) = hDef.FilterObjects(Kernel.EH_FilterTristate.Exclude, Kernel.EH_FilterTristate.Include, Kernel.EH_FilterTristate.DontCare, Kernel.EH_FilterTristate.DontCare)
        If hObjects.Count = 0 Then Exit Sub

        For Each hObj As Kernel.IEH_DefinitionObject In hObjects
            hDef.ArrangeAttributes(hObj.Attributes, Kernel.EH_ArrangeMotion.PutToBack)
        Next
        Plugin.EH_InstanceServer.RegenCanvas()
    End Sub

    Private Sub mnuMakeCluster_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMakeCluster.Click
        Dim hDef As Kernel.EH_Definition = Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition
        If hDef Is Nothing Then Exit Sub

        Dim hObjects As List(Of Kernel.IEH_DefinitionObject) = hDef.FilterObjects(Kernel.EH_FilterTristate.Exclude, Kernel.EH_FilterTristate.Include, Kernel.EH_FilterTristate.DontCare, Kernel.EH_FilterTristate.DontCare)
        If hObjects.Count = 0 Then Exit Sub

        ' The whole filtered list is passed in a single call, so all those objects go into one
        ' cluster.
        Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.MakeCluster(hObjects)
        Plugin.EH_InstanceServer.RegenCanvas()
    End Sub
    Private Sub mnuBreakCluster_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBreakCluster.Click
        Dim hDef As Kernel.EH_Definition = Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition
        If hDef Is Nothing Then Exit Sub

        Dim hObjects As List(Of Kernel.IEH_DefinitionObject) = hDef.FilterObjects(Kernel.EH_FilterTristate.Exclude, Kernel.EH_FilterTristate.Include, Kernel.EH_FilterTristate.DontCare, Kernel.EH_FilterTristate.DontCare)
        If hObjects.Count = 0 Then Exit Sub

        Dim hCluster As Kernel.Specialized.EH_ClusterObject
        ' Objects in the list that are not clusters are skipped. The canvas is still redrawn even
        ' if none of them was a cluster.
        For Each hObject As Kernel.IEH_DefinitionObject In hObjects
            If TypeOf hObject Is Kernel.Specialized.EH_ClusterObject Then
                hCluster = DirectCast(hObject, Kernel.Specialized.EH_ClusterObject)
                Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.BreakCluster(hCluster)
            End If
        Next

        Plugin.EH_InstanceServer.RegenCanvas()
    End Sub

    ''' <summary>
    ''' Arranges objects with a sorting network. Targets become the nodes, and the context list
    ''' comes from the same filter with its second argument relaxed from Include to DontCare.
    ''' </summary>
    Private Sub mnuSortSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSortSelection.Click
        Dim hDef As Kernel.EH_Definition = Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition
        If hDef Is Nothing Then Exit Sub

        Dim hTargets As List(Of Kernel.IEH_DefinitionObject) = hDef.FilterObjects(Kernel.EH_FilterTristate.Exclude, Kernel.EH_FilterTristate.Include, Kernel.EH_FilterTristate.DontCare, Kernel.EH_FilterTristate.DontCare)
        If hTargets.Count = 0 Then Exit Sub

        Dim hContext As List(Of Kernel.IEH_DefinitionObject) = hDef.FilterObjects(Kernel.EH_FilterTristate.Exclude, Kernel.EH_FilterTristate.DontCare, Kernel.EH_FilterTristate.DontCare, Kernel.EH_FilterTristate.DontCare)
        If hContext.Count = 0 Then Exit Sub

        Dim hNetwork As New Kernel.Sorting.EH_Network()
        hNetwork.CreateNodeList(hTargets)
        hNetwork.CreateContext(hContext)

        ' The network runs a fixed 1000 sort passes with the same two parameters each time and
        ' redraws the canvas after every pass. The pass count is the only stopping rule here.
        For i As Integer = 1 To 1000
            hNetwork.Sort(1.0F, 100.0F)
            Plugin.EH_InstanceServer.RegenCanvas()
        Next

    End Sub
#End Region

#Region "Preview Menu"
    ''' <summary>
    ''' Syncs the two event check marks with the active definition. With no active definition the
    ''' preview items are disabled, and the check marks keep whatever state they last showed.
    ''' </summary>
    Private Sub mnuSolution_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolution.DropDownOpening
        If Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then
            mnuRespondToDefinitionEvents.Checked = Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.RespondToGrasshopperEvents
            mnuRespondToModelEvents.Checked = Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.RespondToRhinoEvents
            mnuPreviewOn.Enabled = True
            mnuPreviewOff.Enabled = True
        Else
            mnuPreviewOn.Enabled = False
            mnuPreviewOff.Enabled = False
        End If
    End Sub

    Private Sub RespondToDefinitionEventsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRespondToDefinitionEvents.Click
        If Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then
            ' Turning event response on forces a full new solution so the definition catches up on
            ' anything it ignored while off. Turning it off does not recompute.
            Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.RespondToGrasshopperEvents = Not Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.RespondToGrasshopperEvents
            If Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.RespondToGrasshopperEvents Then Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.NewSolution(True, Grasshopper.Kernel.EH_SolutionCause.ForceUpdate)
        End If
    End Sub
    Private Sub RespondToModelEventsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRespondToModelEvents.Click
        If Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then
            ' Same pattern as the Grasshopper events toggle: only switching Rhino event response
            ' back on forces a new solution.
            Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.RespondToRhinoEvents = Not Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.RespondToRhinoEvents
            If Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.RespondToRhinoEvents Then Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.NewSolution(True, Grasshopper.Kernel.EH_SolutionCause.ForceUpdate)
        End If
    End Sub
    Private Sub mnuRecompute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRecompute.Click
        ' Unlike paste and delete, which pass False with CanvasEvent, this passes True with
        ' ForceUpdate, the same call the event toggles make.
        If Plugin.EH_InstanceServer.DefinitionServer.IsActiveDefinition Then Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition.NewSolution(True, Kernel.EH_SolutionCause.ForceUpdate)
    End Sub
#End Region

End Class
End Namespace
