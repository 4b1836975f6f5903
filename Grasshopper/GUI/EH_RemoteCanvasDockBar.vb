' Dockable panel that mirrors the active definition held by EH_InstanceServer.DefinitionServer. It
' offers a toolbar for recomputing, event-response toggles and preview mode, a combo box of all
' definitions, and a panel of remote controls for the number sliders and boolean switches in that
' definition. On load it subscribes to the server's active-definition and list-changed events,
' then runs NewActiveDefinition once by hand. Each change of active definition moves the object
' event subscriptions from the previous definition to the new one, refreshes the combo and
' toolbar, and rebuilds the control panel from scratch. Between rebuilds the panel is patched
' incrementally as sliders and switches are added, unhidden, deleted or hidden.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Specialized
Imports Grasshopper.Plugin
Imports Grasshopper.Display

Namespace GUI
Public Class EH_RemoteCanvasDockBar


  ''' <summary>
  ''' Builds a new Guid from a constant string, so every call returns an equal value.
  ''' </summary>
  Public Shared Function BarID() As Guid
    BarID = New Guid("{7F21A56A-5176-4ff2-8574-18C4ACC05703}")
  End Function

  Sub New()
    MyBase.New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

  Private Sub EH_RemoteCanvasDockBar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    AddHandler EH_InstanceServer.DefinitionServer.NewActiveDefinition, AddressOf NewActiveDefinition
    AddHandler EH_InstanceServer.DefinitionServer.DefinitionListChanged, AddressOf DefinitionListChanged

    Call EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)

    ' As on a change of active definition: hooks, definition list, toolbar and remote controls,
    ' so a bar first shown after definitions exist lists them too.
    NewActiveDefinition(EH_InstanceServer.DefinitionServer, EH_InstanceServer.ActiveDefinition, Nothing)

  End Sub

  ''' <summary>
  ''' Each time the bar is shown or hidden, the definition server is asked to re-evaluate its
  ''' conduit state.
  ''' </summary>
  Private Sub EH_RemoteCanvasDockBar_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
    EH_InstanceServer.DefinitionServer.EvaluateConduitValidity()
  End Sub


  ''' <summary>
  ''' When False, RecreateRemoteControlCollection returns at once and leaves the panel as it is.
  ''' Incremental register and unregister calls from definition events are not affected.
  ''' </summary>
  Public Property Active() As Boolean
    Get
      Return m_Active
    End Get
    Set(ByVal value As Boolean)
      m_Active = value
    End Set
  End Property
  ''' <summary>
  ''' Starts as True, so a freshly created bar builds its controls on load.
  ''' </summary>
  Protected m_Active As Boolean = True

  ''' <summary>
  ''' The definition combo is switched along with the buttons. DefinitionListChanged may set it
  ''' again according to whether any definitions exist.
  ''' </summary>
  Private Sub EnableToolbar(ByVal bEnable As Boolean)

    btnRecompute.Enabled = bEnable
    btnRebuildEvents.Enabled = bEnable
    btnPreviewSettings.Enabled = bEnable
    cmbDefinitions.Enabled = bEnable

  End Sub

  ''' <summary>
  ''' Rebuilds the combo from the server's list and re-selects the active definition. Setting
  ''' SelectedItem after the Clear changes the index from -1, which raises
  ''' cmbDefinitions_SelectedIndexChanged. That handler then assigns the same definition back to the
  ''' server. The handler's Nothing check covers the cleared state.
  ''' </summary>
  Private Sub DefinitionListChanged(ByVal sender As EH_DefinitionServer)

    cmbDefinitions.Items.Clear()

    If sender.Definitions.Count = 0 Then

      cmbDefinitions.Enabled = False

    Else

      cmbDefinitions.Enabled = True

      For Each d As EH_Definition In sender.Definitions
        cmbDefinitions.Items.Add(d)
      Next

      If sender.ActiveDefinition IsNot Nothing Then
        cmbDefinitions.SelectedItem = sender.ActiveDefinition
      End If

    End If


  End Sub

  ''' <summary>
  ''' Runs for each change of active definition and once from Load with no previous definition.
  ''' Subscriptions must move before the panel is rebuilt, so that object events from the old
  ''' definition no longer reach this bar.
  ''' </summary>
  Private Sub NewActiveDefinition(ByVal sender As EH_DefinitionServer, ByVal nDef As EH_Definition, ByVal nPrevDef As EH_Definition)

    ReleaseHandlers(nPrevDef)
    CreateHandlers(nDef)

    DefinitionListChanged(sender)

    If nDef Is Nothing Then

      EnableToolbar(False)

    Else

      EnableToolbar(True)

      ' The icon chosen here matches the one set by the three preview-mode click handlers, so the
      ' button shows the same state however the mode was reached.
      Select Case nDef.PreviewMode

        Case EH_ConduitMode.disabled
          btnPreviewSettings.Image = My.Resources.PreviewDisabled

        Case EH_ConduitMode.wireframe
          btnPreviewSettings.Image = My.Resources.PreviewWireFrame

        Case EH_ConduitMode.shaded
          btnPreviewSettings.Image = My.Resources.PreviewGeometry

      End Select

    End If

    ' Called even when nDef is Nothing, so the old controls are unregistered and disposed and the
    ' toolbar is disabled.
    RecreateRemoteControlCollection(nDef)

  End Sub

  ''' <summary>
  ''' Releasing first keeps each handler attached at most once, even if the same definition is
  ''' passed twice in a row. RemoveHandler for a delegate that was never added does nothing.
  ''' </summary>
  Private Sub CreateHandlers(ByVal source As EH_Definition)

    ReleaseHandlers(source)
    If source Is Nothing Then Exit Sub

    AddHandler source.ObjectAdded, AddressOf Definition_ObjectAdded
    AddHandler source.ObjectUnHidden, AddressOf Definition_ObjectUnHidden
    AddHandler source.ObjectDeleted, AddressOf Definition_ObjectDeleted
    ' A hidden object is routed to the delete handler, so its remote control is removed just as if
    ' the object were gone.
    AddHandler source.ObjectHidden, AddressOf Definition_ObjectDeleted

  End Sub
  Private Sub ReleaseHandlers(ByVal source As EH_Definition)

    If source Is Nothing Then Exit Sub

    RemoveHandler source.ObjectAdded, AddressOf Definition_ObjectAdded
    RemoveHandler source.ObjectUnHidden, AddressOf Definition_ObjectUnHidden
    RemoveHandler source.ObjectDeleted, AddressOf Definition_ObjectDeleted
    RemoveHandler source.ObjectHidden, AddressOf Definition_ObjectDeleted

  End Sub

  ''' <summary>
  ''' Hidden objects get no control. Objects that are neither slider nor switch are ignored.
  ''' </summary>
  Private Sub Definition_ObjectAdded(ByVal sender As EH_Definition, ByVal nObject As IEH_DefinitionObject, ByVal bAttributes As System.Collections.Generic.List(Of IEH_Attributes), ByVal bHidden As Boolean)

    If bHidden Then Exit Sub
    If nObject Is Nothing Then Exit Sub

    If TypeOf nObject Is EH_NumberSlider Then
      RegisterSlider(CType(nObject, EH_NumberSlider))
    End If

    If TypeOf nObject Is EH_BooleanSwitch Then
      RegisterSwitch(CType(nObject, EH_BooleanSwitch))
    End If

  End Sub
  ''' <summary>
  ''' Unhiding is treated as an add with bHidden forced to False, so the object regains its control.
  ''' </summary>
  Private Sub Definition_ObjectUnHidden(ByVal sender As EH_Definition, ByVal nObject As IEH_DefinitionObject, ByVal bAttributes As System.Collections.Generic.List(Of IEH_Attributes))

    If nObject Is Nothing Then Exit Sub
    Call Definition_ObjectAdded(sender, nObject, bAttributes, False)

  End Sub
  ''' <summary>
  ''' Removes only the first control bound to the object; see UnregisterSlider and UnregisterSwitch.
  ''' </summary>
  Private Sub Definition_ObjectDeleted(ByVal sender As EH_Definition, ByVal nObject As IEH_DefinitionObject, ByVal bAttributes As System.Collections.Generic.List(Of IEH_Attributes))

    If nObject Is Nothing Then Exit Sub

    If TypeOf nObject Is EH_NumberSlider Then
      UnregisterSlider(CType(nObject, EH_NumberSlider))
    End If

    If TypeOf nObject Is EH_BooleanSwitch Then
      UnregisterSwitch(CType(nObject, EH_BooleanSwitch))
    End If

  End Sub

  ''' <summary>
  ''' Recompute is ignored when no definition is active.
  ''' </summary>
  Private Sub btnRecompute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRecompute.Click

    If EH_InstanceServer.DefinitionServer.IsActiveDefinition Then
      EH_InstanceServer.DefinitionServer.ActiveDefinition.NewSolution(True, EH_SolutionCause.ForceUpdate)
    End If


  End Sub


  ''' <summary>
  ''' The icons are refreshed just before the menu opens, so they show the active definition's
  ''' current flags rather than those of whichever definition was active earlier.
  ''' </summary>
  Private Sub btnRebuildEvents_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRebuildEvents.DropDownOpening

    If EH_InstanceServer.DefinitionServer.IsActiveDefinition = False Then Exit Sub

    If EH_InstanceServer.DefinitionServer.ActiveDefinition.RespondToGrasshopperEvents Then
      btnRespondToExpHis.Image = My.Resources.ExpHisEventHandler
    Else
      btnRespondToExpHis.Image = My.Resources.ExpHisEventHandler_Disabled
    End If

    If EH_InstanceServer.DefinitionServer.ActiveDefinition.RespondToRhinoEvents Then
      btnRespondToRhino.Image = My.Resources.RhinoEventHandler
    Else
      btnRespondToRhino.Image = My.Resources.RhinoEventHandler_Disabled
    End If

  End Sub


  ''' <summary>
  ''' Flips the flag. Only when it becomes True is a forced solution run, so the definition catches
  ''' up on events it may have missed while off.
  ''' </summary>
  Private Sub btnRespondToExpHis_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRespondToExpHis.Click

    If EH_InstanceServer.DefinitionServer.IsActiveDefinition = False Then Exit Sub
    EH_InstanceServer.DefinitionServer.ActiveDefinition.RespondToGrasshopperEvents = Not EH_InstanceServer.DefinitionServer.ActiveDefinition.RespondToGrasshopperEvents
    If EH_InstanceServer.DefinitionServer.ActiveDefinition.RespondToGrasshopperEvents Then EH_InstanceServer.DefinitionServer.ActiveDefinition.NewSolution(True, EH_SolutionCause.ForceUpdate)

  End Sub

  ''' <summary>
  ''' Same pattern as the Grasshopper-events toggle, applied to the Rhino-events flag.
  ''' </summary>
  Private Sub btnRespondToRhino_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRespondToRhino.Click

    If EH_InstanceServer.DefinitionServer.IsActiveDefinition = False Then Exit Sub
    EH_InstanceServer.DefinitionServer.ActiveDefinition.RespondToRhinoEvents = Not EH_InstanceServer.DefinitionServer.ActiveDefinition.RespondToRhinoEvents
    If EH_InstanceServer.DefinitionServer.ActiveDefinition.RespondToRhinoEvents Then EH_InstanceServer.DefinitionServer.ActiveDefinition.NewSolution(True, EH_SolutionCause.ForceUpdate)

  End Sub

  ''' <summary>
  ''' Created on first use from tlbDefAccess.Font at that moment, then reused. A later change to the
  ''' toolbar font does not update it.
  ''' </summary>
  Private m_bold_toolbar_font As System.Drawing.Font
  Private Function BoldToolbarFont() As System.Drawing.Font
    If (m_bold_toolbar_font Is Nothing) Then m_bold_toolbar_font = New System.Drawing.Font(tlbDefAccess.Font, FontStyle.Bold)
    Return m_bold_toolbar_font
  End Function

  ''' <summary>
  ''' Marks the current preview mode by making its menu item bold and giving the other two the plain
  ''' toolbar font.
  ''' </summary>
  Private Sub btnPreviewSettings_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPreviewSettings.DropDownOpening

    Dim iDef As EH_Definition = EH_InstanceServer.DefinitionServer.ActiveDefinition
    If iDef Is Nothing Then Exit Sub

    Select Case iDef.PreviewMode
      Case EH_ConduitMode.disabled
        btnNoPreview.Font = BoldToolbarFont()
        btnWireframePreview.Font = tlbDefAccess.Font
        btnShadedPreview.Font = tlbDefAccess.Font
      Case EH_ConduitMode.wireframe
        btnNoPreview.Font = tlbDefAccess.Font
        btnWireframePreview.Font = BoldToolbarFont()
        btnShadedPreview.Font = tlbDefAccess.Font
      Case EH_ConduitMode.shaded
        btnNoPreview.Font = tlbDefAccess.Font
        btnWireframePreview.Font = tlbDefAccess.Font
        btnShadedPreview.Font = BoldToolbarFont()
    End Select

  End Sub

  ''' <summary>
  ''' After the mode changes, the active Rhino document is regenerated so viewports redraw with the
  ''' new preview setting.
  ''' </summary>
  Private Sub btnNoPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNoPreview.Click

    If EH_InstanceServer.DefinitionServer.IsActiveDefinition = False Then Exit Sub

    EH_InstanceServer.DefinitionServer.ActiveDefinition.PreviewMode = EH_ConduitMode.disabled
    RMA.Rhino.RhUtil.RhinoApp.ActiveDoc.Regen()

    btnPreviewSettings.Image = My.Resources.PreviewDisabled

  End Sub
  Private Sub btnWireframePreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWireframePreview.Click

    If EH_InstanceServer.DefinitionServer.IsActiveDefinition = False Then Exit Sub

    EH_InstanceServer.DefinitionServer.ActiveDefinition.PreviewMode = EH_ConduitMode.wireframe
    RMA.Rhino.RhUtil.RhinoApp.ActiveDoc.Regen()
    btnPreviewSettings.Image = My.Resources.PreviewWireFrame

  End Sub
  Private Sub btnShadedPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShadedPreview.Click

    If EH_InstanceServer.DefinitionServer.IsActiveDefinition = False Then Exit Sub

    EH_InstanceServer.DefinitionServer.ActiveDefinition.PreviewMode = EH_ConduitMode.shaded
    RMA.Rhino.RhUtil.RhinoApp.ActiveDoc.Regen()
    btnPreviewSettings.Image = My.Resources.PreviewGeometry

  End Sub

  ''' <summary>
  ''' A Nothing selection, as during a list rebuild, is skipped so the server's active definition is
  ''' not overwritten.
  ''' </summary>
  Private Sub cmbDefinitions_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDefinitions.SelectedIndexChanged

    Dim iDef As Object = cmbDefinitions.SelectedItem
    If iDef Is Nothing Then Exit Sub

    EH_InstanceServer.DefinitionServer.ActiveDefinition = CType(iDef, EH_Definition)

  End Sub

  ''' <summary>
  ''' Convenience overload that rebuilds for the instance server's current active definition.
  ''' </summary>
  Public Sub RecreateRemoteControlCollection()
    Call RecreateRemoteControlCollection(EH_InstanceServer.ActiveDefinition)
  End Sub
  ''' <summary>
  ''' Discards every remote control and creates new ones for the sliders and switches of source.
  ''' Layout is suspended so the panel does not reflow after each add or remove.
  ''' </summary>
  Public Sub RecreateRemoteControlCollection(ByVal source As EH_Definition)

    If Not Me.Active Then Exit Sub

    pnlControls.SuspendLayout()
    ' The controls are copied to an array before the panel is cleared, so disposing them does not
    ' modify the collection being iterated. With 0 controls the bound is -1, which gives an empty
    ' array.
    Dim oldCtrls(pnlControls.Controls.Count - 1) As Control
    pnlControls.Controls.CopyTo(oldCtrls, 0)
    pnlControls.Controls.Clear()
    For Each oCtrl As Control In oldCtrls
      ' Slider and switch controls are detached from their targets before disposal so they stop
      ' tracking the old objects.
      If TypeOf oCtrl Is EH_RemoteSliderControl Then
        CType(oCtrl, EH_RemoteSliderControl).UnregisterTarget()
        oCtrl.Dispose()
      ElseIf TypeOf oCtrl Is EH_RemoteSwitchControl Then
        CType(oCtrl, EH_RemoteSwitchControl).UnregisterTarget()
        oCtrl.Dispose()
      End If
    Next

    ' ResumeLayout is still called on this early exit to balance the SuspendLayout above.
    If source Is Nothing Then
      tlbDefAccess.Enabled = False
      pnlControls.ResumeLayout()
      Exit Sub
    End If

    tlbDefAccess.Enabled = True
    Dim bSliders As List(Of EH_NumberSlider) = FindSliders(source)
    Dim bSwitches As List(Of EH_BooleanSwitch) = FindSwitches(source)

    ' Switch controls are added before slider controls. Hidden state is not checked here, unlike
    ' in Definition_ObjectAdded.
    For Each iSw As EH_BooleanSwitch In bSwitches
      RegisterSwitch(iSw)
    Next
    For Each iSl As EH_NumberSlider In bSliders
      RegisterSlider(iSl)
    Next

    pnlControls.ResumeLayout()

  End Sub

  ''' <summary>
  ''' Always returns True. Calling it twice for the same switch adds two controls.
  ''' </summary>
  Protected Function RegisterSwitch(ByVal iSwitch As EH_BooleanSwitch) As Boolean

    Dim nControl As New EH_RemoteSwitchControl
    nControl.RegisterTarget(iSwitch)
    nControl.Dock = DockStyle.Top

    pnlControls.Controls.Add(nControl)
    Return True

  End Function
  ''' <summary>
  ''' The loop returns straight after Remove, so the enumerator never advances over the modified
  ''' collection. Returns False when no control targets the switch.
  ''' </summary>
  Protected Function UnregisterSwitch(ByVal iSwitch As EH_BooleanSwitch) As Boolean

    For Each oCtrl As Control In pnlControls.Controls
      If TypeOf oCtrl Is EH_RemoteSwitchControl Then
        Dim sCtrl As EH_RemoteSwitchControl = CType(oCtrl, EH_RemoteSwitchControl)
        If sCtrl.IsTarget(iSwitch) Then
          sCtrl.UnregisterTarget()
          pnlControls.Controls.Remove(oCtrl)
          oCtrl.Dispose()
          Return True
        End If
      End If
    Next
    Return False

  End Function
  ''' <summary>
  ''' Always returns True, with the same behaviour as RegisterSwitch.
  ''' </summary>
  Protected Function RegisterSlider(ByVal iSlider As EH_NumberSlider) As Boolean
    Dim nControl As New EH_RemoteSliderControl
    nControl.RegisterTarget(iSlider)
    nControl.Dock = DockStyle.Top

    pnlControls.Controls.Add(nControl)
    Return True
  End Function
  ''' <summary>
  ''' Mirrors UnregisterSwitch for slider controls: the first match is detached, removed and
  ''' disposed.
  ''' </summary>
  Protected Function UnregisterSlider(ByVal iSlider As EH_NumberSlider) As Boolean

    For Each oCtrl As Control In pnlControls.Controls
      If TypeOf oCtrl Is EH_RemoteSliderControl Then
        Dim sCtrl As EH_RemoteSliderControl = CType(oCtrl, EH_RemoteSliderControl)
        If sCtrl.IsTarget(iSlider) Then
          sCtrl.UnregisterTarget()
          pnlControls.Controls.Remove(oCtrl)
          oCtrl.Dispose()
          Return True
        End If
      End If
    Next
    Return False

  End Function

  ''' <summary>
  ''' Returns an empty list rather than Nothing when iDef is Nothing, so callers can loop without a
  ''' check.
  ''' </summary>
  Protected Function FindSliders(ByVal iDef As EH_Definition) As List(Of EH_NumberSlider)

    Dim rc As New List(Of EH_NumberSlider)
    If iDef Is Nothing Then Return rc

    For Each o As IEH_DefinitionObject In iDef.Objects
      If TypeOf o Is EH_NumberSlider Then
        rc.Add(CType(o, EH_NumberSlider))
      End If
    Next
    Return rc

  End Function
  ''' <summary>
  ''' Same filter as FindSliders, keeping only boolean switches in the order they appear in the
  ''' definition's Objects.
  ''' </summary>
  Protected Function FindSwitches(ByVal iDef As EH_Definition) As List(Of EH_BooleanSwitch)

    Dim rc As New List(Of EH_BooleanSwitch)
    If iDef Is Nothing Then Return rc

    For Each o As IEH_DefinitionObject In iDef.Objects
      If TypeOf o Is EH_BooleanSwitch Then
        rc.Add(CType(o, EH_BooleanSwitch))
      End If
    Next
    Return rc

  End Function

End Class
End Namespace
