' This partial form class connects the editor's main menu, help menu, status bar, zoom box and
' canvas toolbar to the active definition held by EH_InstanceServer.DefinitionServer and to the
' active Rhino document. Most toolbar buttons only call PerformClick on a menu item, so the real
' behaviour sits in those menu handlers. The status bar shows one runtime message at a time. A
' timer re-arms itself with a coarser interval as the message ages and clears the message once it
' is more than five minutes old. The zoom box and the canvas viewport stay in step through two
' methods: one turns typed text into a clamped zoom, the other writes the viewport zoom back as
' text.
Imports System.Drawing.Drawing2D

Imports Grasshopper.Kernel
Imports Grasshopper.Plugin
Imports Grasshopper.Display
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.GUI.HTML
Imports UrlHistoryLibrary
Imports Grasshopper.RSS

Imports RMA.Rhino

Namespace GUI
Partial Public Class EH_DefinitionEditor : Inherits Form

#Region " Controls "

#End Region

#Region " Main menu items "

  ''' <summary>
  ''' Bakes every selected active object of the active definition into the active Rhino document.
  ''' The whole loop sits inside one undo record, so a single undo in Rhino removes everything baked
  ''' by this click.
  ''' </summary>
  Private Sub mnuBake_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBakeSelected.Click

    If (EH_InstanceServer.DefinitionServer.ActiveDefinition IsNot Nothing) Then
      RhUtil.RhinoApp().ActiveDoc().BeginUndoRecord("GrasshopperBake")
      ' BeginUndoRecord and EndUndoRecord must stay paired around this loop; adding an early exit
      ' inside it would leave the record open.
      For Each obj As IEH_ActiveObject In EH_InstanceServer.DefinitionServer.ActiveDefinition.ActiveObjects()
        If (obj.Attributes.Selected) Then
          obj.BakeGeometry(RhUtil.RhinoApp().ActiveDoc(), Nothing)
        End If
      Next
      RhUtil.RhinoApp().ActiveDoc().EndUndoRecord()
    End If
    RhUtil.RhinoApp().ActiveDoc().Regen()

  End Sub
  ''' <summary>
  ''' Returns quietly when no definition is active. Otherwise it switches preview on through
  ''' SetPreviewFlags and calls RegenAll so the change is visible at once. The Off handler below
  ''' mirrors it with False.
  ''' </summary>
  Private Sub mnuPreviewOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPreviewOn.Click

    If (EH_InstanceServer.DefinitionServer.IsActiveDefinition = False) Then Return

    EH_InstanceServer.DefinitionServer.ActiveDefinition.SetPreviewFlags(True)
    EH_InstanceServer.RegenAll()

  End Sub
  Private Sub mnuPreviewOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPreviewOff.Click

    If (EH_InstanceServer.DefinitionServer.IsActiveDefinition = False) Then Return

    EH_InstanceServer.DefinitionServer.ActiveDefinition.SetPreviewFlags(False)
    EH_InstanceServer.RegenAll()

  End Sub
  Private Sub PreviewSolutionGeometryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPreviewSolutionGeometry.Click

  End Sub
  Private Sub ShadeSolutionGeometryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShadeSolutionGeometry.Click

  End Sub

  ''' <summary>
  ''' Pairs with the DropDownOpening handler: definition entries are added each time the menu opens
  ''' and removed here, so they never pile up. Only items whose Tag is an EH_Definition are removed,
  ''' so static entries survive. Matches are gathered into a separate list first because removing
  ''' from Items while a For Each is walking it would throw.
  ''' </summary>
  Private Sub WindowToolStripMenuItem_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuWindow.DropDownClosed

    'Remove all definition items from the window menu.
    Dim definition_items As New List(Of ToolStripItem)
    For Each item As ToolStripItem In mnuWindow.DropDown.Items
      If (item.Tag Is Nothing) Then Continue For
      If (TypeOf item.Tag Is EH_Definition) Then definition_items.Add(item)
    Next

    For Each item As ToolStripItem In definition_items
      mnuWindow.DropDown.Items.Remove(item)
    Next

  End Sub
  Private Sub WindowToolStripMenuItem_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuWindow.DropDownOpening

    ' The check mark is read from RespondToFadeEvent each time the menu opens, so toggling the
    ' flag elsewhere shows up here.
    mnuHideDuringPickers.Checked = RespondToFadeEvent

    'Add an item for each open definition.
    For Each definition As EH_Definition In EH_InstanceServer.DefinitionServer.Definitions
      ' Each entry carries its definition in Tag, which SelectDefinitionToolStripMenuItem_Click
      ' reads back. The active definition gets the check mark.
      Dim item As New ToolStripMenuItem(definition.FileNameProxy)
      item.Tag = definition
      If (EH_InstanceServer.DefinitionServer.ActiveDefinition Is definition) Then item.Checked = True
      AddHandler item.Click, AddressOf SelectDefinitionToolStripMenuItem_Click
      mnuWindow.DropDown.Items.Add(item)
    Next

  End Sub
  Private Sub mnuCollapseWindow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCollapseWindow.Click

    CollapseForm()

  End Sub
  Private Sub mnuHideDuringPickers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHideDuringPickers.Click

    RespondToFadeEvent = Not RespondToFadeEvent

  End Sub
  Private Sub mnuBrowseDefinitions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    MsgBox("Display definition browser dialog", MsgBoxStyle.Information, "ToDo")

  End Sub
  ''' <summary>
  ''' The sender must be one of the Window menu entries built on opening. DirectCast throws if its
  ''' Tag is not an EH_Definition. After the definition is made active, RegenAll redraws everything
  ''' for it.
  ''' </summary>
  Private Sub SelectDefinitionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    Dim item As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
    Dim definition As EH_Definition = DirectCast(item.Tag, EH_Definition)
    EH_InstanceServer.DefinitionServer.ActiveDefinition = definition
    EH_InstanceServer.RegenAll()

  End Sub

#End Region

#Region " Help menu items "

  Private Sub HelpToolStripMenuItem_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelp.DropDownOpening

    ' The item is enabled only while at least one help popup is registered, so with zero popups it
    ' is greyed out.
    mnuCloseHelpForms.Enabled = (EH_HtmlHelpPopup.RegisteredForms.Count > 0)

  End Sub
  Private Sub mnuCloseHelpForms_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCloseHelpForms.Click

    EH_HtmlHelpPopup.CloseAllPopupDialogs()

  End Sub
  ''' <summary>
  ''' Each help entry opens its page through Process.Start. Any exception, for example when no
  ''' handler is registered for the address, is caught and ignored so the click never surfaces an
  ''' error.
  ''' </summary>
  Private Sub MainPageToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MainPageToolStripMenuItem.Click

    Try
      Process.Start("http://wiki.example/default.aspx/Docs/ExplicitHistoryPluginMainPage.html")
    Catch ex As Exception
    End Try

  End Sub
  Private Sub InterfaceExplainedToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InterfaceExplainedToolStripMenuItem.Click

    Try
      Process.Start("http://wiki.example/default.aspx/Docs/ExplicitHistoryPluginInterfaceExplained.html")
    Catch ex As Exception
    End Try

  End Sub
  Private Sub PersistentDataExplainedToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PersistentDataExplainedToolStripMenuItem.Click

    Try
      Process.Start("http://wiki.example/default.aspx/Docs/ExplicitHistoryPersistentDataRecordManagement.html")
    Catch ex As Exception
    End Try

  End Sub
  Private Sub VolatileDataExplainedToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VolatileDataExplainedToolStripMenuItem.Click

    Try
      Process.Start("http://wiki.example/default.aspx/Docs/ExplicitHistoryVolatileDataInheritance.html")
    Catch ex As Exception
    End Try

  End Sub
  Private Sub DatastreamMatchingExplainedToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DatastreamMatchingExplainedToolStripMenuItem.Click

    Try
      Process.Start("http://wiki.example/default.aspx/Docs/ExplicitHistoryDataStreamMatchingAlgorithms.html")
    Catch ex As Exception
    End Try

  End Sub
  Private Sub HistoryObjectsWikiPageToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HistoryObjectsWikiPageToolStripMenuItem.Click

    Try
      Process.Start("http://wiki.example/default.aspx/Docs/ExplicitHistoryPluginObjectsExplained.html")
    Catch ex As Exception
    End Try

  End Sub
  Private Sub ExpressionLanguageWikiToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExpressionLanguageWikiToolStripMenuItem.Click

    Try
      Process.Start("http://wiki.example/default.aspx/Docs/ExplicitHistoryPluginExpressionLanguage.html")
    Catch ex As Exception
    End Try

  End Sub
  Private Sub ComponentOverviewWikiToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    Try
      Process.Start("http://wiki.example/default.aspx/Docs/ExplicitHistoryPluginComponentsOverview.html")
    Catch ex As Exception
    End Try

  End Sub
  Private Sub DownloadExampleFilesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DownloadExampleFilesToolStripMenuItem.Click

    Try
      Process.Start("http://wiki.example/default.aspx/Docs/ExplicitHistoryExamples.html")
    Catch ex As Exception
    End Try

  End Sub

#End Region

#Region " Statusbar stuff "

  ''' <summary>
  ''' Passing Nothing clears the bar. Otherwise the message is stored and the timer is restarted
  ''' with a 1 ms interval. The label is then painted on the next tick by EventTimerExpired rather
  ''' than here, and restarting the timer replaces any tick still pending for the previous message.
  ''' </summary>
  Public Sub SetStatusBarEvent(ByVal [event] As EH_RuntimeMessage)

    'A new event has been passed, so we halt the timer, store the event and restart the timer.
    Me.m_statusbar_timer.Stop()
    If ([event] Is Nothing) Then
      ClearStatusBar()
    Else
      Me.m_statusbar_message = [event]
      Me.m_statusbar_timer.Interval = 1
      Me.m_statusbar_timer.Start()
    End If

  End Sub
  ''' <summary>
  ''' The timer is stopped first so a pending tick cannot repaint the old message after it is
  ''' erased. Refresh forces an immediate repaint instead of waiting for the next paint cycle.
  ''' </summary>
  Public Sub ClearStatusBar()

    'Stop the timer.
    Me.m_statusbar_timer.Stop()
    'Erase message.
    Me.m_statusbar_message = Nothing
    'Revert to "No message".
    Me.lblMessage.Image = Nothing
    Me.lblMessage.Text = "..."
    'Refresh.
    Me.barStatus.Refresh()

  End Sub
  ''' <summary>
  ''' Shows the stored message with its age and picks when to tick next. The age is rounded to whole
  ''' seconds. Up to 60 s it shows exact seconds and ticks every second. From 61 to 300 s it rounds
  ''' to the nearest ten and ticks every 10 s. Beyond that the bar is cleared and the timer stays
  ''' stopped.
  ''' </summary>
  Protected Sub EventTimerExpired(ByVal sender As Object, ByVal e As EventArgs) Handles m_statusbar_timer.Tick

    ' Stopping first keeps the timer from firing again during the update. It is restarted at the
    ' end with the newly chosen interval.
    Me.m_statusbar_timer.Stop()
    Dim item As EH_RuntimeMessage = Me.m_statusbar_message
    If (item Is Nothing) Then
      'No message, clear statusbar, do nothing, let's wait for a message.
      Me.ClearStatusBar()
      Return
    End If

    Dim diff As System.TimeSpan = DateTime.Now - item.Event
    Dim ndifs As Integer = Convert.ToInt32(diff.TotalSeconds)
    Dim nextstep As Integer = -1

    ' Worked example: at 42 s the label reads "42 seconds ago" and the next tick comes in 1000 ms.
    ' At 137 s, 13.7 rounds to 14, so the label reads 140 and the next tick comes in 10000 ms.
    ' Convert.ToInt32 rounds halves to even, so 145 s shows as 140. A negative age also falls into
    ' the first case.
    Select Case ndifs
      Case Is <= 60
        nextstep = 1000
      Case 61 To 60 * 5
        nextstep = 10000
        ndifs = 10 * Convert.ToInt32(ndifs / 10.0)
      Case Else
        Me.ClearStatusBar()
        Return
    End Select

    Me.lblMessage.Text = String.Format("{0} ({1} seconds ago)", item.Message, ndifs)
    ' Errors and warnings get their own icons; every other type, including Unset, gets the info
    ' icon.
    Select Case item.Type
      Case EH_RuntimeMessageType.Error
        Me.lblMessage.Image = My.Resources.Log_Error
      Case EH_RuntimeMessageType.Warning
        Me.lblMessage.Image = My.Resources.Log_Warning
      Case Else
        Me.lblMessage.Image = My.Resources.Log_Info
    End Select

    Me.barStatus.Refresh()
    Me.m_statusbar_timer.Interval = nextstep
    Me.m_statusbar_timer.Start()

  End Sub
#End Region

#Region " Canvas Handler "

  ''' <summary>
  ''' Keeps the zoom box text matching the viewport whenever the canvas viewport changes, however
  ''' the change was made.
  ''' </summary>
  Private Sub Canvas_ViewportChanged(ByVal sender As EH_Canvas, ByVal VP As EH_Viewport) Handles Canvas.ViewportChanged

    cmbZoom_SetCanvasZoom()

  End Sub

#End Region

#Region " User menu items "

  Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click

    ' AutoHide is turned off so the banner stays until the user closes it. ShowDialog blocks the
    ' editor until then.
    Dim banner As New EH_Banner : banner.AutoHide = False : EH_FormPlacementUtil.CenterFormOnScreen(banner, True)
    banner.ShowDialog()

  End Sub
  ''' <summary>
  ''' A left click dismisses the current status message. A right click pops up a list of logged
  ''' errors and warnings at the cursor, newest first.
  ''' </summary>
  Private Sub lblMessage_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblMessage.MouseDown

    Select Case e.Button
      Case Windows.Forms.MouseButtons.Left
        Me.ClearStatusBar()
      Case Windows.Forms.MouseButtons.Right

        ' With an empty log no popup is built at all.
        If (EH_LogServer.MessageLog.Count = 0) Then Return
        Dim dropdown As New ToolStripDropDown

        Dim upper_index As Integer = EH_LogServer.MessageLog.Count - 1
        ' Walks the log from the newest entry backwards. Unset and Info entries are skipped, so
        ' only errors and warnings are listed. The count check after each add stops the loop once
        ' 51 entries are shown.
        For i As Integer = upper_index To 0 Step -1
          Dim img As Image = Nothing
          Select Case EH_LogServer.MessageLog.Item(i).Type
            Case EH_RuntimeMessageType.Unset, EH_RuntimeMessageType.Info
              Continue For
            Case EH_RuntimeMessageType.Error
              img = My.Resources.Log_Error
            Case EH_RuntimeMessageType.Warning
              img = My.Resources.Log_Warning
          End Select
          ' The tripled braces produce literal braces around the time text, followed by the
          ' message.
          dropdown.Items.Add(String.Format("{{{0}}} {1}", EH_LogServer.MessageLog.Item(i).Event.ToLongTimeString, EH_LogServer.MessageLog.Item(i).Message), img)
          If (dropdown.Items.Count > 50) Then Exit For
        Next
        dropdown.Show(Cursor.Position)

    End Select

  End Sub
  ''' <summary>
  ''' Left and right clicks both fetch the message feed and show its posts in a dropdown above the
  ''' status bar. A wait cursor is attached while the feed loads and is reset on both the completed
  ''' and the aborted path.
  ''' </summary>
  Private Sub lblRSS_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblRSS.MouseDown

    Select Case e.Button
      Case Windows.Forms.MouseButtons.Left, Windows.Forms.MouseButtons.Right

        EH_InstanceServer.CursorServer.AttachCursor(Me, "EH_RSSWait")
        Dim feed As New EH_RSS_Feed(EH_RSS_Channel.EH_Messages, True)

        'Get list of read posts again.
        Dim readlist As List(Of String)
        ' If the list of visited links cannot be read, an empty list is used, so every post is
        ' then shown as unread.
        Try
          readlist = URL_Helper.GetGoogleGroupUrlHistory()
        Catch ex As Exception
          readlist = New List(Of String)
        End Try

        ' Polls the feed every 50 ms through RhinoApp().Wait. Idle and Busy keep looping; the loop
        ' ends only when the feed reports Completed or Aborted.
        While True

          RhUtil.RhinoApp().Wait(50)
          Select Case feed.State
            Case EH_RSS_State.Idle
              Continue While
            Case EH_RSS_State.Busy
              Continue While
            Case EH_RSS_State.Completed
              Exit While
            Case EH_RSS_State.Aborted
              EH_InstanceServer.CursorServer.ResetCursor(Me)
              Return
          End Select

        End While
        EH_InstanceServer.CursorServer.ResetCursor(Me)

        Dim items As List(Of EH_RSS_Item) = feed.Items
        ' Nothing is shown when the feed produced no item list or an empty one.
        If (items Is Nothing) Then Return
        If (items.Count = 0) Then Return

        Dim dropdown As New ToolStripDropDownMenu
        dropdown.Width = 700
        dropdown.BackColor = SystemColors.Window
        dropdown.ShowCheckMargin = False
        dropdown.ShowImageMargin = False

        For Each item As EH_RSS_Item In items
          ' Each post is wrapped in a custom menu control, marked as read when its link appears in
          ' the visited list.
          Dim control As New EH_RssMenuItem(item, readlist.Contains(item.Link))
          EH_DefinitionObject.Menu_AppendGenericCustomItem(dropdown, control, Nothing, True, 500, False)
        Next

        dropdown.Show(Me.barStatus, 0, 0)

    End Select

  End Sub
#End Region

#Region " cmbZoom "

#Region " Process user input "

  ''' <summary>
  ''' Enter applies the typed zoom. Escape or Cancel throws the typed text away and shows the
  ''' current canvas zoom again. Setting Handled marks the key as consumed so the combo does not
  ''' process it further.
  ''' </summary>
  Private Sub cmbZoom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbZoom.KeyDown

    Select Case e.KeyCode
      Case Keys.Enter, Keys.Enter
        Me.cmbZoom_SetUserZoom()
        e.Handled = True
      Case Keys.Escape, Keys.Cancel
        Me.cmbZoom_SetCanvasZoom()
        e.Handled = True
      Case Else
        e.Handled = False
    End Select

  End Sub
  ''' <summary>
  ''' Leaving the box applies whatever was typed, the same as pressing Enter.
  ''' </summary>
  Private Sub cmbZoom_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbZoom.LostFocus

    Me.cmbZoom_SetUserZoom()

  End Sub
  Private Sub cmbZoom_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbZoom.SelectedIndexChanged

    Me.cmbZoom_SetUserZoom()

  End Sub
  ''' <summary>
  ''' Turns the zoom box text into a viewport zoom. Percent signs and spaces are stripped and the
  ''' number is divided by 100, then clamped to 0.05 through 10. For example "150 %" becomes 1.5,
  ''' "2" becomes 0.02 and is raised to 0.05, and "5000%" becomes 50 and is lowered to 10. Text that
  ''' does not parse is replaced by the current zoom.
  ''' </summary>
  Private Sub cmbZoom_SetUserZoom()

    Dim text As String = cmbZoom.Text
    text = text.Replace("%", "")
    text = text.Replace(" ", "")
    Dim val As Single = Single.NaN
    ' TryParse accepts the text "NaN", so the IsNaN test is needed to reject it. Or evaluates both
    ' sides here, which is harmless because neither side has side effects.
    If (Not Single.TryParse(text, val) Or Single.IsNaN(val)) Then
      cmbZoom_SetCanvasZoom()
      Return
    End If
    val *= 0.01
    val = Math.Max(val, 0.05)
    val = Math.Min(val, 10.0)
    If (Me.Canvas.Viewport.Zoom = val) Then Return

    ' The canvas midpoint is saved before zooming and restored afterwards, so the zoom happens
    ' about the centre of the view instead of moving the visible area.
    Dim cam As PointF = Me.Canvas.Viewport.CanvasMidPoint
    Me.Canvas.Viewport.Zoom(False) = val
    Me.Canvas.Viewport.CanvasMidPoint = cam
    Me.Canvas.Regen()

    ' Rewrites the text in normal form, so a clamped value shows what was actually applied, for
    ' example "5%" for an input of 2.
    Me.cmbZoom_SetCanvasZoom()

  End Sub

#End Region
#Region " Update when necessary "

  ''' <summary>
  ''' Shows the viewport zoom as a whole percentage, for example 1.237 becomes "124%". When the text
  ''' already matches, it returns without touching the control, so no needless refresh happens.
  ''' </summary>
  Private Sub cmbZoom_SetCanvasZoom()

    Dim value As Double = Me.Canvas.Viewport.Zoom * 100.0
    Dim text As String = String.Format("{0:0}%", value)
    If (cmbZoom.Text = text) Then Return
    cmbZoom.Text = text
    cmbZoom.Control.Refresh()

  End Sub

#End Region

#End Region

#Region " Itembar "

  Private Sub cmbDefinitions_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDefinitions.SelectedIndexChanged

    ' A cleared selection is ignored. Any other selected item must be an EH_Definition, or
    ' DirectCast throws.
    Dim active As Object = Me.cmbDefinitions.SelectedItem
    If (active Is Nothing) Then Return

    EH_InstanceServer.DefinitionServer.ActiveDefinition = DirectCast(active, EH_Definition)

  End Sub

#Region " Likely handlers "

  Private Sub btnDefProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDefinitionProperties.Click

    ' PerformClick does nothing on a disabled menu item, so the item is enabled first to make sure
    ' the click goes through.
    Me.mnuDefinitionProperties.Enabled = True
    Me.mnuDefinitionProperties.PerformClick()

  End Sub

  Private Sub btnStartSketch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartSketch.Click

    Me.mnuSketch.PerformClick()

  End Sub

#Region " Named views "

  ''' <summary>
  ''' Rebuilds the named view list each time the dropdown opens. The first two dropdown items are
  ''' fixed and kept. Items from index 2 onward are removed from the end backwards so the remaining
  ''' indexes stay valid while removing. A disabled placeholder is shown when the active definition
  ''' has no views.
  ''' </summary>
  Private Sub btnNamedViews_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNamedViews.DropDownOpening

    'If there are no named views, we should disable the menu.
    'Rebuild named views list.

    If (EH_InstanceServer.DefinitionServer.IsActiveDefinition = False) Then Return

    'Clear out the named view items.
    If (Me.btnNamedViews.DropDownItems.Count > 2) Then
      For i As Integer = Me.btnNamedViews.DropDownItems.Count - 1 To 2 Step -1
        Me.btnNamedViews.DropDownItems.RemoveAt(i)
      Next
    End If

    Dim named_view As EH_NamedView
    If (EH_InstanceServer.DefinitionServer.ActiveDefinition.Properties.ViewList.Count = 0) Then
      Dim item As ToolStripItem = Me.btnNamedViews.DropDownItems.Add("No named views...")
      item.Enabled = False
    Else
      For Each named_view In EH_InstanceServer.DefinitionServer.ActiveDefinition.Properties.ViewList
        Dim item As ToolStripItem = Me.btnNamedViews.DropDownItems.Add(named_view.Name)
        ' The view is stored in Tag so ItemRestoreView_Click can retrieve it.
        item.Tag = named_view
        item.Image = My.Resources.Log_Error
        AddHandler item.Click, AddressOf ItemRestoreView_Click
      Next named_view
    End If

  End Sub
  Private Sub mnuSaveView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStoreView.Click

    Me.mnuStoreCurrentView.PerformClick()

  End Sub
  ''' <summary>
  ''' Restores the clicked named view on the active canvas. A click within 30 pixels of the menu's
  ''' left edge first asks whether to delete the view. Only Yes deletes it; No or Cancel falls
  ''' through and restores the view instead.
  ''' </summary>
  Private Sub ItemRestoreView_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    Dim item As ToolStripItem = DirectCast(sender, ToolStripItem)
    If (item.Tag Is Nothing) Then Return
    Dim named_view As EH_NamedView = DirectCast(item.Tag, EH_NamedView)
    Dim canvas As EH_Canvas = EH_InstanceServer.ActiveCanvas
    If (canvas Is Nothing) Then Return
    If (EH_InstanceServer.DefinitionServer.IsActiveDefinition = False) Then Return

    'Check if we should delete this view.
    Dim pos As Point = item.GetCurrentParent.PointToClient(Cursor.Position)
    If (pos.X < 30) AndAlso (MessageBox.Show("Do you want to delete this named view?", "View: " & named_view.Name, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes) Then
      'User clicked in the left part of the menu item and confirmed the removal.
      EH_InstanceServer.DefinitionServer.ActiveDefinition.Properties.ViewList.Remove(named_view)
      Return
    End If

    ' The undo record captures the viewport before the smooth transition starts, so undo returns
    ' to the view the user had before the click.
    EH_InstanceServer.DefinitionServer.ActiveDefinition.AddUndoRecord_ViewChanged("Set Named View", EH_InstanceServer.ActiveCanvas.Viewport)
    named_view.SetToViewportSmooth(canvas)
    EH_InstanceServer.RegenCanvas()

  End Sub

#End Region
#Region " Zoom tools "

  Private Sub btnZoomAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZoomExtents.Click

    Me.mnuZoomExtents.PerformClick()

  End Sub
  Private Sub btnFocusUL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFocusUL.Click

    Me.mnuFocusUpperLeft.PerformClick()

  End Sub
  Private Sub btnFocusUR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFocusUR.Click

    Me.mnuFocusUpperRight.PerformClick()

  End Sub
  Private Sub btnFocusLL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFocusLL.Click

    Me.mnuFocusLowerLeft.PerformClick()

  End Sub
  Private Sub btnFocusLR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFocusLR.Click

    Me.mnuFocusLowerRight.PerformClick()

  End Sub

#End Region

#Region " Recompute "

  Private Sub btnRecompute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRecompute.Click

    Me.mnuRecompute.PerformClick()

  End Sub
  ''' <summary>
  ''' Icons are refreshed on every opening from the active definition's two response flags, because
  ''' the menu items below can change those flags at any time.
  ''' </summary>
  Private Sub btnRebuildEvents_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRebuildEvents.DropDownOpening

    If (EH_InstanceServer.DefinitionServer.IsActiveDefinition = False) Then Return

    If (EH_InstanceServer.DefinitionServer.ActiveDefinition.RespondToGrasshopperEvents) Then
      Me.btnRespondToExplicitHistory.Image = My.Resources.ExpHisEventHandler
    Else
      Me.btnRespondToExplicitHistory.Image = My.Resources.ExpHisEventHandler_Disabled
    End If
    If (EH_InstanceServer.DefinitionServer.ActiveDefinition.RespondToRhinoEvents) Then
      Me.btnRespondToRhino.Image = My.Resources.RhinoEventHandler
    Else
      Me.btnRespondToRhino.Image = My.Resources.RhinoEventHandler_Disabled
    End If


  End Sub
  Private Sub mnuRespondToRhino_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRespondToRhino.Click

    Me.mnuRespondToModelEvents.PerformClick()

  End Sub
  Private Sub mnuRespondToExplicitHistory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRespondToExplicitHistory.Click

    Me.mnuRespondToDefinitionEvents.PerformClick()

  End Sub

#End Region

#Region " Clustering "

  Private Sub btnMakeCluster_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMakeCluster.Click

    Me.mnuMakeCluster.PerformClick()

  End Sub
  Private Sub btnBreakCluster_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBreakCluster.Click

    Me.mnuBreakCluster.PerformClick()

  End Sub

#End Region

#Region " Baking "

  Private Sub btnBakeSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBakeSelected.Click

    Me.mnuBakeSelected.PerformClick()

  End Sub

#End Region

#Region " Preview modes "

  Private m_bold_toolbar_font As Drawing.Font
  ''' <summary>
  ''' The bold font is created once, on first use, from the toolbar font at that moment, and then
  ''' reused for every highlight.
  ''' </summary>
  Private Function BoldToolbarFont() As Drawing.Font
    If (m_bold_toolbar_font Is Nothing) Then m_bold_toolbar_font = New Drawing.Font(CanvasToolbar.Font, Drawing.FontStyle.Bold)
    Return m_bold_toolbar_font
  End Function

  ''' <summary>
  ''' The entry for the active definition's current preview mode is shown in bold; the other two
  ''' entries use the plain toolbar font.
  ''' </summary>
  Private Sub btnPreviewSettings_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreviewSettings.DropDownOpening

    Dim definition As EH_Definition = EH_InstanceServer.DefinitionServer.ActiveDefinition
    If (definition Is Nothing) Then Return

    Select Case definition.PreviewMode
      Case EH_ConduitMode.disabled
        Me.btnNoPreview.Font = BoldToolbarFont()
        Me.btnWireframePreview.Font = CanvasToolbar.Font
        Me.btnShadedPreview.Font = CanvasToolbar.Font
      Case EH_ConduitMode.wireframe
        Me.btnNoPreview.Font = CanvasToolbar.Font
        Me.btnWireframePreview.Font = BoldToolbarFont()
        Me.btnShadedPreview.Font = CanvasToolbar.Font
      Case EH_ConduitMode.shaded
        Me.btnNoPreview.Font = CanvasToolbar.Font
        Me.btnWireframePreview.Font = CanvasToolbar.Font
        Me.btnShadedPreview.Font = BoldToolbarFont()
    End Select

  End Sub

  ''' <summary>
  ''' Each preview handler sets the mode on the active definition and redraws the Rhino document. It
  ''' then changes the dropdown button's image to match the new mode. Nothing changes when no
  ''' definition is active.
  ''' </summary>
  Private Sub mnuNoPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNoPreview.Click

    If (EH_InstanceServer.DefinitionServer.IsActiveDefinition = False) Then Return

    EH_InstanceServer.DefinitionServer.ActiveDefinition.PreviewMode = EH_ConduitMode.disabled
    RhUtil.RhinoApp().ActiveDoc().Regen()
    btnPreviewSettings.Image = My.Resources.PreviewDisabled

  End Sub
  Private Sub mnuWireframePreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWireframePreview.Click

    If (EH_InstanceServer.DefinitionServer.IsActiveDefinition = False) Then Return

    EH_InstanceServer.DefinitionServer.ActiveDefinition.PreviewMode = EH_ConduitMode.wireframe
    RhUtil.RhinoApp().ActiveDoc().Regen()
    btnPreviewSettings.Image = My.Resources.PreviewWireFrame

  End Sub
  Private Sub mnuShadedPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShadedPreview.Click

    If (EH_InstanceServer.DefinitionServer.IsActiveDefinition = False) Then Return

    EH_InstanceServer.DefinitionServer.ActiveDefinition.PreviewMode = EH_ConduitMode.shaded
    RhUtil.RhinoApp().ActiveDoc().Regen()
    btnPreviewSettings.Image = My.Resources.PreviewGeometry

  End Sub

#End Region

  Private Sub btnCloseCanvasToolbar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCloseCanvasToolbar.Click

    ' The toolbar is only hidden, not disposed, so it can be shown again later.
    Me.CanvasToolbar.Hide()

  End Sub

#End Region

#End Region


End Class
End Namespace
