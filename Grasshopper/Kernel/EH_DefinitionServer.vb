' Keeps the list of open definitions and tracks which one is active, moving viewport state,
' conduits and event servers between definitions whenever the active one changes. Setting
' ActiveDefinition tears down the outgoing definition's conduit and event server and saves the
' canvas target, zoom and a preview thumbnail onto it. It then builds the incoming definition's
' conduit and event server and pushes its saved target and zoom to the canvas. Creation and
' removal methods edit the list, switch definitions through that setter, then raise
' DefinitionListChanged.
Imports RMA.Rhino
Imports Grasshopper.Plugin

Namespace Kernel
    Public Class EH_DefinitionServer

#Region "Data"
        ''' <summary>
        ''' The Definitions property hands out this same list, so changes made through it raise no
        ''' events.
        ''' </summary>
        Protected m_Definitions As New List(Of EH_Definition)
        ''' <summary>
        ''' Nothing means no definition is active; the ActiveDefinition setter keeps this in step
        ''' with the canvas.
        ''' </summary>
        Protected m_CurrentDefinition As EH_Definition
#End Region

#Region "Events"
        Public Event NewActiveDefinition(ByVal sender As EH_DefinitionServer, ByVal nDefinition As EH_Definition, ByVal nPrevious As EH_Definition)
        Public Event DefinitionListChanged(ByVal sender As EH_DefinitionServer)
        ''' <summary>
        ''' The new definition is read from ActiveDefinition at raise time, so callers only pass the
        ''' one that was active before.
        ''' </summary>
        Public Sub OnNewActiveDefinition(ByVal iPrevDef As EH_Definition)
            If Not m_RaiseEvents Then Exit Sub
            Call EH_LogServer.AddMessage("RaiseEvent::NewActiveDefinition.", EH_RuntimeMessageType.Info, Nothing)
            RaiseEvent NewActiveDefinition(Me, Me.ActiveDefinition, iPrevDef)
        End Sub
        Public Sub OnDefinitionListChanged()
            If Not m_RaiseEvents Then Exit Sub
            Call EH_LogServer.AddMessage("RaiseEvent::DefinitionListChanged.", EH_RuntimeMessageType.Info, Nothing)
            RaiseEvent DefinitionListChanged(Me)
        End Sub
#End Region

        ''' <summary>
        ''' When false, both On methods return before logging or raising, but list and
        ''' active-definition changes still take effect.
        ''' </summary>
        Protected m_RaiseEvents As Boolean = True
        Public Property RaiseEvents() As Boolean
            Get
                Return m_RaiseEvents
            End Get
            Set(ByVal value As Boolean)
                m_RaiseEvents = value
            End Set
        End Property

#Region "Def Server Properties"
        Public ReadOnly Property Count() As Integer
            Get
                Return m_Definitions.Count
            End Get
        End Property
        Public ReadOnly Property Definitions() As List(Of EH_Definition)
            Get
                Return m_Definitions
            End Get
        End Property
        ''' <summary>
        ''' Names follow list order, with an asterisk appended for modified definitions, so a
        ''' modified project named Test is listed as Test*.
        ''' </summary>
        Public ReadOnly Property DefinitionNames() As List(Of String)
            Get
                Dim names As New List(Of String)
                For Each d As EH_Definition In m_Definitions
                    If d.IsModified Then
                        names.Add(d.Properties.ProjectName & "*")
                    Else : names.Add(d.Properties.ProjectName)
                    End If
                Next
                Return names
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Copies target/zoom data from viewport to active definition
        ''' </summary>
        Public Sub CopyViewportDataToActiveDefinition()
            ' Does nothing without both an active definition and a canvas.
            If Me.ActiveDefinition Is Nothing Then Exit Sub
            If EH_InstanceServer.ActiveCanvas Is Nothing Then Exit Sub
            Me.ActiveDefinition.Properties.Target = EH_InstanceServer.ActiveCanvas.Viewport.Target
            Me.ActiveDefinition.Properties.ZoomFactor = EH_InstanceServer.ActiveCanvas.Viewport.Zoom
        End Sub

#Region "Active Definition Handling"
        Public ReadOnly Property IsActiveDefinition() As Boolean
            Get
                Return Not (ActiveDefinition Is Nothing)
            End Get
        End Property
        Public Property ActiveDefinition() As EH_Definition
            Get
                Return m_CurrentDefinition
            End Get
            Set(ByVal value As EH_Definition)

                ' Assigning the already active instance changes nothing and raises no event.
                If m_CurrentDefinition Is value Then Exit Property
                Dim iPrevious As EH_Definition = m_CurrentDefinition

                If Not iPrevious Is Nothing Then

                    iPrevious.DestroyEventServer()
                    iPrevious.DestroyConduit()

                    CopyViewportDataToActiveDefinition()
                    If Not EH_InstanceServer.ActiveCanvas Is Nothing Then
                        iPrevious.Thumbnail = EH_InstanceServer.ActiveCanvas.CreatePreview
                    End If
                    m_CurrentDefinition = Nothing
                End If

                If value Is Nothing Then

                    If Not EH_InstanceServer.ActiveCanvas Is Nothing Then
                        ' With no active definition the canvas target returns to (10, 10), the
                        ' same target CreateNewActiveDefinition gives a fresh viewport.
                        EH_InstanceServer.ActiveCanvas.Viewport.Target = New Point(10, 10)
                    End If

                Else

                    ' A definition activated from outside the list is added here, but
                    ' DefinitionListChanged is not raised for it.
                    If Not Me.Definitions.Contains(value) Then
                        Me.Definitions.Add(value)
                    End If

                    m_CurrentDefinition = value
                    m_CurrentDefinition.ConstructConduit()
                    m_CurrentDefinition.ConstructEventServer()

                    If Not EH_InstanceServer.ActiveCanvas Is Nothing Then
                        EH_InstanceServer.ActiveCanvas.Viewport.Target = m_CurrentDefinition.Properties.Target
                        EH_InstanceServer.ActiveCanvas.Viewport.Zoom = m_CurrentDefinition.Properties.ZoomFactor
                        ' Recomputed only after both target and zoom are assigned, so the
                        ' projection reflects both.
                        EH_InstanceServer.ActiveCanvas.Viewport.ComputeProjection()
                    End If

                End If

                ' Raised both when switching and when clearing, after the canvas already shows the
                ' new state.
                OnNewActiveDefinition(iPrevious)

            End Set
        End Property
        Public Function CreateNewActiveDefinition() As EH_Definition
            Dim vp As New GUI.Canvas.EH_Viewport(New Point(10, 10), 1.0F)
            Return CreateNewActiveDefinition(vp)
        End Function
        Public Function CreateNewActiveDefinition(ByVal vp As GUI.Canvas.EH_Viewport) As EH_Definition

            Dim nDef As EH_Definition = EH_Definition.EmitNewDefinition()
            nDef.Properties.Target = vp.Target
            nDef.Properties.ZoomFactor = vp.Zoom
            ' Adding before activation lets the setter's Contains check find it, so it is not
            ' added twice; NewActiveDefinition fires before DefinitionListChanged.
            m_Definitions.Add(nDef)
            Me.ActiveDefinition = nDef
            Call EH_LogServer.AddMessage("New active definition loaded", EH_RuntimeMessageType.Info, Nothing)
            OnDefinitionListChanged()
            Return nDef

        End Function
#End Region

        Public Function CreateNewInactiveDefinition() As EH_Definition
            ' Only joins the list; no conduit, event server or canvas change happens until it is
            ' activated.
            Dim nDef As EH_Definition = EH_Definition.EmitNewDefinition()
            m_Definitions.Add(nDef)
            Call EH_LogServer.AddMessage("New inactive definition loaded", EH_RuntimeMessageType.Info, Nothing)
            OnDefinitionListChanged()
            Return nDef
        End Function
        Public Function RemoveDefinition(ByVal iDef As EH_Definition) As Boolean

            If Not Me.Definitions.Contains(iDef) Then Return False
            ' Clearing through the setter saves the viewport and thumbnail onto the definition and
            ' tears down its conduit and event server before it leaves the list.
            If Me.ActiveDefinition Is iDef Then
                Me.ActiveDefinition = Nothing
            End If
            iDef.DestroyConduit()
            iDef.DestroyEventServer()
            ' The index is taken before removal so the neighbour sliding into that slot becomes
            ' active: removing index 2 of 4 activates the old index 3, and removing index 2 of 3
            ' clamps to index 1.
            Dim index As Integer = m_Definitions.IndexOf(iDef)
            m_Definitions.Remove(iDef)
            ' This also activates a definition when the removed one was inactive but nothing was
            ' active.
            If Me.ActiveDefinition Is Nothing And Me.Definitions.Count > 0 Then
                Me.ActiveDefinition = Me.Definitions.Item(Math.Min(index, m_Definitions.Count - 1))
            End If
            Call EH_LogServer.AddMessage("Definition removed from list", EH_RuntimeMessageType.Info, Nothing)
            OnDefinitionListChanged()
            Return True

        End Function

#Region "Conduit Validity"
        ''' <summary>
        ''' Both helpers act only when the enabled state would actually change, so the document
        ''' regenerates only on a real switch.
        ''' </summary>
        Private Sub DisableActiveConduit()
            If m_CurrentDefinition Is Nothing Then Exit Sub
            If m_CurrentDefinition.Conduit Is Nothing Then Exit Sub
            If Not m_CurrentDefinition.Conduit.IsEnabled Then Exit Sub
            m_CurrentDefinition.Conduit.Disable()
            RhUtil.RhinoApp.ActiveDoc.Regen()
        End Sub
        Private Sub EnableActiveConduit()
            If m_CurrentDefinition Is Nothing Then Exit Sub
            If m_CurrentDefinition.Conduit Is Nothing Then Exit Sub
            If m_CurrentDefinition.Conduit.IsEnabled Then Exit Sub
            m_CurrentDefinition.Conduit.Enable()
            RhUtil.RhinoApp.ActiveDoc.Regen()
        End Sub

        Private m_EnableConduitEvaluation As Boolean = True
        ''' <summary>
        ''' A plain flag, not a count: one Resume undoes any number of Suspend calls.
        ''' </summary>
        Public Sub SuspendConduitEvaluation()
            m_EnableConduitEvaluation = False
        End Sub
        Public Sub ResumeConduitEvaluation()
            m_EnableConduitEvaluation = True
        End Sub
        ''' <summary>
        ''' The conduit stays enabled if the main window is visible, otherwise if the panel is
        ''' visible, and is disabled in every other case.
        ''' </summary>
        Public Sub EvaluateConduitValidity()
            If Not m_EnableConduitEvaluation Then Exit Sub
            If m_CurrentDefinition Is Nothing Then Exit Sub
            If Not EH_InstanceServer.ActiveWindow Is Nothing Then
                If EH_InstanceServer.ActiveWindow.Visible = True Then
                    EnableActiveConduit()
                    Exit Sub
                End If
            End If
            If Not EH_GrasshopperPlugin.ExpHisPanel Is Nothing Then
                If EH_GrasshopperPlugin.ExpHisPanel.Visible = True Then
                    EnableActiveConduit()
                    Exit Sub
                End If
            End If
            DisableActiveConduit()
        End Sub
#End Region

    End Class
End Namespace
