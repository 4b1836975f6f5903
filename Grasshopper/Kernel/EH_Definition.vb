' Keeps an ordered list of top-level definition objects and a lazily built flat cache of every
' attribute in their attribute trees, and runs every operation on that list: adding, removing,
' clustering, hit testing, selecting, reordering, serializing and solving. Most point lookups and
' selection routines walk the cache from the end backwards, so objects later in the list win.
' Structural changes clear the cache so the next access rebuilds it, mark the definition modified,
' and raise events unless RaiseEvents is off. Solving is driven by a state field that moves
' PreProcess, Process, PostProcess, while PartiallyExpired tells NewSolution to first blank only
' what lies downstream of blank or failed objects.
Imports Grasshopper.Archive
Imports Grasshopper.Display
Imports Grasshopper.Plugin
Imports Grasshopper.Kernel.Specialized
Imports Grasshopper.Kernel.Undo

Namespace Kernel
#Region " Definition Object "

    ''' <summary>
    ''' NotInheritable and given only a Protected constructor, so instances are created through
    ''' EmitNewDefinition. The class supports two archive formats: the older WRM chunk format
    ''' through IEH_Serializable and the GH_IO key/value format.
    ''' </summary>
    Public NotInheritable Class EH_Definition
        Implements IEH_Serializable
        Implements GH_IO.GH_ISerializable

#Region " Protected variables "

        ''' <summary>
        ''' When True, the RespondToRhinoEvents setter builds an event server. NewSolution ignores
        ''' RhinoEvent causes while this is False. ReadDefinitionHeader_WRM writes this field
        ''' directly, which skips the setter.
        ''' </summary>
        Protected m_RespondToRhinoEvents As Boolean = True
        ''' <summary>
        ''' Read only by NewSolution, which drops CanvasEvent causes while this is False.
        ''' </summary>
        Protected m_RespondToGrasshopperEvents As Boolean = True
        ''' <summary>
        ''' The constructor builds no conduit. With the default shaded mode, no preview exists until
        ''' ConstructConduit is called or the mode is switched to another non-disabled value,
        ''' because the setter returns early when the value does not change.
        ''' </summary>
        Protected m_PreviewMode As EH_ConduitMode = EH_ConduitMode.shaded
        Protected m_IsModified As Boolean = False
        ''' <summary>
        ''' Holds Nothing rather than an empty string when no path is set, because the FilePath
        ''' setter normalises empty input to Nothing.
        ''' </summary>
        Protected m_FilePath As String = Nothing
        Protected m_Properties As EH_DefinitionProperties
        Protected m_Conduit As Display.EH_Conduit
        Protected m_EventServer As EH_EventServer
        ''' <summary>
        ''' Created with the definition as its owner during field initialisation and never
        ''' reassigned in this class.
        ''' </summary>
        Protected m_UndoServer As EH_UndoServer = New EH_UndoServer(Me)
        ''' <summary>
        ''' Top-level objects only; nested objects are reached through each object's attribute tree.
        ''' List order is stacking order: index 0 is the back, and later entries are hit-tested
        ''' first and are treated as topmost.
        ''' </summary>
        Protected m_Objects As List(Of IEH_DefinitionObject)
        ''' <summary>
        ''' Flattened cache of every attribute in every top-level object's tree. Nothing means the
        ''' cache is stale and the Attributes getter will rebuild it.
        ''' </summary>
        Protected m_Att As List(Of IEH_Attributes)

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Starts with an empty object list and fresh properties. The conduit and event server are
        ''' not built here; callers build them with ConstructConduit and ConstructEventServer.
        ''' </summary>
        Protected Sub New()
            MyBase.New()
            m_Objects = New List(Of IEH_DefinitionObject)
            m_Properties = New EH_DefinitionProperties
        End Sub
        Public Shared Function EmitNewDefinition() As EH_Definition
            Return New EH_Definition
        End Function
        ''' <summary>
        ''' Returns FileNameProxy, so an unsaved definition prints as "unnamed*".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.FileNameProxy
        End Function

#End Region

#Region " Events "

        Public Event RespondEventsChanged(ByVal sender As EH_Definition)

        Public Event PreviewSettingsChanged(ByVal sender As EH_Definition)
        Public Event ModifiedChanged(ByVal sender As EH_Definition, ByVal bModified As Boolean)
        Public Event PropertiesChanged(ByVal sender As EH_Definition, ByVal props As EH_DefinitionProperties)
        ''' <summary>
        ''' bHidden carries the Referenced flag of the added object's top-level attributes, as
        ''' supplied by both OnObjectAdded overloads.
        ''' </summary>
        Public Event ObjectAdded(ByVal sender As EH_Definition, ByVal nObject As IEH_DefinitionObject, ByVal nAttributes As List(Of IEH_Attributes), ByVal bHidden As Boolean)
        Public Event ObjectDeleted(ByVal sender As EH_Definition, ByVal nObject As IEH_DefinitionObject, ByVal nAttributes As List(Of IEH_Attributes))
        Public Event ObjectHidden(ByVal sender As EH_Definition, ByVal nObject As IEH_DefinitionObject, ByVal nAttributes As List(Of IEH_Attributes))
        Public Event ObjectUnHidden(ByVal sender As EH_Definition, ByVal nObject As IEH_DefinitionObject, ByVal nAttributes As List(Of IEH_Attributes))
        ''' <summary>
        ''' Master gate checked at the top of every On* method. While it is False, events are simply
        ''' dropped and are not queued for later.
        ''' </summary>
        Protected m_RaiseEvents As Boolean = True

#End Region

#Region " Event Management "

        ''' <summary>
        ''' Switching this off suppresses every event this class raises. It does not stop the state
        ''' changes that would otherwise have raised them.
        ''' </summary>
        Public Property RaiseEvents() As Boolean
            Get
                Return m_RaiseEvents
            End Get
            Set(ByVal value As Boolean)
                m_RaiseEvents = value
            End Set
        End Property

        Public Sub OnRespondEventsChanged()
            If Me.RaiseEvents = False Then Return
            RaiseEvent RespondEventsChanged(Me)
        End Sub
        Public Sub OnPreviewSettingsChanged()
            If Me.RaiseEvents = False Then Return
            RaiseEvent PreviewSettingsChanged(Me)
        End Sub
        Public Sub OnModifiedChanged()
            If Me.RaiseEvents = False Then Return
            RaiseEvent ModifiedChanged(Me, IsModified)
        End Sub
        Public Sub OnPropertiesChanged()
            If Me.RaiseEvents = False Then Return
            RaiseEvent PropertiesChanged(Me, Properties)
        End Sub

        ''' <summary>
        ''' Convenience overload that collects the object's whole attribute tree before raising.
        ''' Because of the early return, the tree walk is skipped entirely when events are off.
        ''' </summary>
        Public Sub OnObjectAdded(ByVal bObject As IEH_DefinitionObject)
            If Me.RaiseEvents = False Then Return
            Dim attlist As New List(Of IEH_Attributes)
            bObject.Attributes.AppendToAttributeTree(attlist)
            ' The Referenced flag of the top-level attributes is what listeners receive as the
            ' hidden flag.
            Me.OnObjectAdded(bObject, attlist, bObject.Attributes.Referenced)
        End Sub
        ''' <summary>
        ''' Overload for callers that already hold the attribute list, such as AddObject, so the
        ''' tree is not walked twice.
        ''' </summary>
        Public Sub OnObjectAdded(ByVal bObject As IEH_DefinitionObject, ByVal Attributes As List(Of IEH_Attributes), ByVal bHidden As Boolean)
            If Me.RaiseEvents = False Then Return
            RaiseEvent ObjectAdded(Me, bObject, Attributes, bHidden)
        End Sub

        ''' <summary>
        ''' Collects the object's attribute tree and forwards it to the raising overload. The caller
        ''' must still be able to reach the tree, so this must run before the object's attributes
        ''' are taken apart.
        ''' </summary>
        Public Sub OnObjectDeleted(ByVal bObject As IEH_DefinitionObject)
            If Me.RaiseEvents = False Then Return
            Dim attlist As New List(Of IEH_Attributes)
            bObject.Attributes.AppendToAttributeTree(attlist)
            Me.OnObjectDeleted(bObject, attlist)
        End Sub
        Public Sub OnObjectDeleted(ByVal bObject As IEH_DefinitionObject, ByVal Attributes As List(Of IEH_Attributes))
            If Me.RaiseEvents = False Then Return
            RaiseEvent ObjectDeleted(Me, bObject, Attributes)
        End Sub

        ''' <summary>
        ''' Same pattern as OnObjectDeleted: flattens the tree and forwards it to the ObjectHidden
        ''' overload.
        ''' </summary>
        Public Sub OnObjectHidden(ByVal bObject As IEH_DefinitionObject)
            If Me.RaiseEvents = False Then Return
            Dim attlist As New List(Of IEH_Attributes)
            bObject.Attributes.AppendToAttributeTree(attlist)
            Me.OnObjectHidden(bObject, attlist)
        End Sub
        Public Sub OnObjectHidden(ByVal bObject As IEH_DefinitionObject, ByVal Attributes As List(Of IEH_Attributes))
            If Me.RaiseEvents = False Then Return
            RaiseEvent ObjectHidden(Me, bObject, Attributes)
        End Sub

        ''' <summary>
        ''' Same pattern again, forwarding the flattened tree to ObjectUnHidden.
        ''' </summary>
        Public Sub OnObjectUnHidden(ByVal bObject As IEH_DefinitionObject)
            If Me.RaiseEvents = False Then Return
            Dim attlist As New List(Of IEH_Attributes)
            bObject.Attributes.AppendToAttributeTree(attlist)
            Me.OnObjectUnHidden(bObject, attlist)
        End Sub
        Public Sub OnObjectUnHidden(ByVal bObject As IEH_DefinitionObject, ByVal Attributes As List(Of IEH_Attributes))
            If Me.RaiseEvents = False Then Return
            RaiseEvent ObjectUnHidden(Me, bObject, Attributes)
        End Sub

#End Region

#Region " Conduit Management "

        ''' <summary>
        ''' Destroys any existing conduit first, so at most one conduit exists per definition. When
        ''' PreviewMode is disabled, it leaves the definition with none.
        ''' </summary>
        Public Sub ConstructConduit()
            Me.DestroyConduit()
            If Me.PreviewMode = EH_ConduitMode.disabled Then Return
            m_Conduit = New Display.EH_Conduit(Me)
        End Sub
        ''' <summary>
        ''' Disables the conduit before disposing it and then drops the reference. Calling this with
        ''' no conduit is a no-op.
        ''' </summary>
        Public Sub DestroyConduit()
            If m_Conduit Is Nothing Then Return
            ' Disabled before Dispose so the conduit stops drawing before its resources are
            ' released.
            m_Conduit.Disable()
            m_Conduit.Dispose()
            m_Conduit = Nothing
        End Sub

        Public ReadOnly Property Conduit() As Display.EH_Conduit
            Get
                Return m_Conduit
            End Get
        End Property

#End Region

#Region " Event Server "

        ''' <summary>
        ''' Always replaces any existing server with a fresh one bound to this definition. The
        ''' RespondToRhinoEvents setter only calls it when no server exists yet.
        ''' </summary>
        Public Sub ConstructEventServer()
            Me.DestroyEventServer()
            m_EventServer = New EH_EventServer(Me)
        End Sub
        ''' <summary>
        ''' Unregisters and disables the server before dropping it. Does nothing when no server
        ''' exists.
        ''' </summary>
        Public Sub DestroyEventServer()
            If m_EventServer Is Nothing Then Return
            m_EventServer.UnRegister()
            m_EventServer.Enable(False)
            m_EventServer = Nothing
        End Sub

        Public ReadOnly Property EventServer() As EH_EventServer
            Get
                Return m_EventServer
            End Get
        End Property

#End Region

#Region " UndoServer "

        Public ReadOnly Property UndoServer() As EH_UndoServer
            Get
                Return m_UndoServer
            End Get
        End Property
        Private m_thumbnail As Bitmap = Nothing
        ''' <summary>
        ''' Plain stored value; nothing in this class writes or reads it apart from this property.
        ''' </summary>
        Public Property Thumbnail() As Bitmap
            Get
                Return m_thumbnail
            End Get
            Set(ByVal value As Bitmap)
                m_thumbnail = value
            End Set
        End Property

        Public Sub AddUndoRecord_ViewChanged(ByVal iName As String, ByVal view As GUI.Canvas.EH_Viewport)

        End Sub
        Public Sub AddUndoRecord_ConnectionsChanged(ByVal iName As String, ByVal iTargetParam As IEH_Param)

        End Sub
        Public Sub AddUndoRecord_ExtentsChanged(ByVal iObject As IEH_DefinitionObject)

        End Sub
        Public Sub AddUndoRecord_PivotChanged(ByVal iObject As IEH_DefinitionObject)

        End Sub
        Public Sub AddUndoRecord_DeleteObject(ByVal iObject As IEH_DefinitionObject)

        End Sub
        Public Sub AddUndoRecord_AddObject(ByVal iObject As IEH_DefinitionObject)

        End Sub

#End Region

#Region " Expose properties "

        ''' <summary>
        ''' Ignores assignments that do not change the value. Turning it on builds an event server
        ''' only if none exists; turning it off destroys the server. RespondEventsChanged is raised
        ''' only after the server state matches the flag.
        ''' </summary>
        Public Property RespondToRhinoEvents() As Boolean
            Get
                Return m_RespondToRhinoEvents
            End Get
            Set(ByVal value As Boolean)
                If value = m_RespondToRhinoEvents Then Return
                m_RespondToRhinoEvents = value
                If value = True Then
                    ' Guarded so that re-enabling does not replace a server already in place,
                    ' since ConstructEventServer would otherwise discard it.
                    If Me.EventServer Is Nothing Then Me.ConstructEventServer()
                Else
                    Me.DestroyEventServer()
                End If
                Me.OnRespondEventsChanged()
            End Set
        End Property
        ''' <summary>
        ''' Unlike the Rhino flag, this one has no server behind it. NewSolution reads it when
        ''' filtering CanvasEvent causes.
        ''' </summary>
        Public Property RespondToGrasshopperEvents() As Boolean
            Get
                Return m_RespondToGrasshopperEvents
            End Get
            Set(ByVal value As Boolean)
                If m_RespondToGrasshopperEvents = value Then Return
                m_RespondToGrasshopperEvents = value
                Me.OnRespondEventsChanged()
            End Set
        End Property

        ''' <summary>
        ''' Stores the new mode before touching the conduit, because ConstructConduit reads
        ''' PreviewMode to decide whether to build one. PreviewSettingsChanged is raised after the
        ''' conduit has been adjusted.
        ''' </summary>
        Public Property PreviewMode() As EH_ConduitMode
            Get
                Return m_PreviewMode
            End Get
            Set(ByVal value As EH_ConduitMode)
                'Only continue if the state is changed...
                If m_PreviewMode = value Then Return

                'Set internal value
                m_PreviewMode = value

                'First, modify the existing conduit...
                If m_Conduit Is Nothing Then
                    'If we don't have a conduit, and mode is not disabled, construct one...
                    Select Case value
                        ' Disabled with no conduit: there is nothing to build or tear down.
                        Case EH_ConduitMode.disabled
                        Case Else
                            ' Any enabled mode with no conduit builds one; the conduit is
                            ' constructed from this definition after m_PreviewMode has already
                            ' been updated.
                            Me.ConstructConduit()
                    End Select
                Else
                    Select Case value
                        ' Disabling removes the conduit completely rather than keeping it switched
                        ' off, so re-enabling later builds a new one.
                        Case EH_ConduitMode.disabled
                            Me.DestroyConduit()
                        Case EH_ConduitMode.wireframe
                            ' Switching an existing conduit to wireframe only changes its mode and
                            ' leaves its buckets in place.
                            m_Conduit.Mode = value
                        Case EH_ConduitMode.shaded
                            ' Switching to shaded also clears the conduit's buckets, which the
                            ' wireframe branch does not do.
                            m_Conduit.Mode = value
                            m_Conduit.ClearBuckets()
                    End Select
                End If

                'Then raise event...
                Me.OnPreviewSettingsChanged()
            End Set
        End Property

        Public ReadOnly Property Properties() As EH_DefinitionProperties
            Get
                Return m_Properties
            End Get
        End Property

        ''' <summary>
        ''' The extension is returned without a leading dot.
        ''' </summary>
        Public Shared ReadOnly Property FileExtension_WRM() As String
            Get
                Return "wrm"
            End Get
        End Property
        Public ReadOnly Property IsFilePathDefined() As Boolean
            Get
                Return Not String.IsNullOrEmpty(m_FilePath)
            End Get
        End Property
        ''' <summary>
        ''' Empty strings are stored as Nothing, so IsFilePathDefined and FileNameProxy treat "" and
        ''' Nothing the same way.
        ''' </summary>
        Public Property FilePath() As String
            Get
                Return m_FilePath
            End Get
            Set(ByVal value As String)
                If String.IsNullOrEmpty(value) = True Then
                    value = Nothing
                End If
                m_FilePath = value

                ' ProjectName is filled from the path only while it is still empty. Later path
                ' changes, such as a save-as, leave an existing ProjectName untouched. For
                ' example, a path of "models\tower.wrm" gives the ProjectName "tower.wrm", with
                ' the extension kept.
                If String.IsNullOrEmpty(Me.Properties.ProjectName) = True Then
                    If String.IsNullOrEmpty(value) = False Then
                        Try
                            ' GetFileName can throw on a path containing invalid characters. The
                            ' exception is swallowed, so the path is still stored and ProjectName
                            ' simply stays empty.
                            Me.Properties.ProjectName = System.IO.Path.GetFileName(value)
                        Catch ex As Exception

                        End Try
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' "models\tower.wrm" yields "tower"; with no path, the fixed text "unnamed*" is returned.
        ''' </summary>
        Public ReadOnly Property FileNameProxy() As String
            Get
                If Me.IsFilePathDefined = True Then
                    Return System.IO.Path.GetFileNameWithoutExtension(Me.FilePath)
                End If
                Return "unnamed*"
            End Get
        End Property

        ''' <summary>
        ''' Shorthand used after every structural change. It only raises ModifiedChanged when the
        ''' flag actually flips from False to True.
        ''' </summary>
        Public Sub Modified()
            Me.IsModified = True
        End Sub
        ''' <summary>
        ''' Setting the same value twice raises no second event. Saving code has to set this back to
        ''' False to clear the flag.
        ''' </summary>
        Public Property IsModified() As Boolean
            Get
                Return m_IsModified
            End Get
            Set(ByVal value As Boolean)
                If m_IsModified = value Then Return
                m_IsModified = value
                Me.OnModifiedChanged()
            End Set
        End Property

        Public ReadOnly Property ObjectCount() As Integer
            Get
                Return m_Objects.Count
            End Get
        End Property
        ''' <summary>
        ''' Returns the live list, not a copy. Code that adds or removes through it bypasses events,
        ''' Definition ownership and the attribute cache reset; MergeDefinition, for example, clears
        ''' another definition's list this way and then clears its cache itself.
        ''' </summary>
        Public ReadOnly Property Objects() As List(Of IEH_DefinitionObject)
            Get
                Return m_Objects
            End Get
        End Property

        ''' <summary>
        ''' Reading the count forces the attribute cache to be built if it is stale.
        ''' </summary>
        Public ReadOnly Property AttributeCount() As Integer
            Get
                Return Me.Attributes.Count
            End Get
        End Property
        ''' <summary>
        ''' Lazily rebuilds the flat attribute cache. Every consumer that walks attributes by index
        ''' relies on this order: objects in list order, with each object's tree appended in
        ''' whatever order AppendToAttributeTree produces.
        ''' </summary>
        Public ReadOnly Property Attributes() As List(Of IEH_Attributes)
            Get
                If m_Att Is Nothing Then
                    ASSERT_Util.Beep(500, 50)
                    ' A large initial capacity avoids repeated growth while flattening. TrimExcess
                    ' then releases the unused slack once the real size is known.
                    m_Att = New List(Of IEH_Attributes)(1000)
                    For Each object_ As IEH_DefinitionObject In m_Objects
                        object_.Attributes.AppendToAttributeTree(m_Att)
                    Next
                    m_Att.TrimExcess()
                    ASSERT_Util.Beep(1000, 50)
                End If
                Return m_Att
            End Get
        End Property
        ''' <summary>
        ''' Must be called after anything changes m_Objects or the contents of an object's attribute
        ''' tree. Otherwise every lookup, hit test and selection keeps working on stale entries.
        ''' </summary>
        Public Sub ClearAttributeCache()
            m_Att = Nothing
        End Sub
        ''' <summary>
        ''' Default indexer taking a Boolean. It sums ProxySourceCount over every parameter in the
        ''' attribute cache. For example, with parameters holding 2, 0 and 1 proxy sources, where
        ''' the last one is referenced, passing True gives 3 and passing False gives 2.
        ''' </summary>
        Default Public ReadOnly Property ProxySourceCount(ByVal bIncludeReferenced As Boolean) As Integer
            Get
                Dim total As Integer = 0

                If bIncludeReferenced = True Then
                    'Including referenced
                    For Each attr As IEH_Attributes In Me.Attributes
                        ' Only attributes owned by parameters contribute; components and other
                        ' owners are skipped.
                        If TypeOf attr.Owner Is IEH_Param Then
                            total += DirectCast(attr.Owner, IEH_Param).ProxySourceCount
                        End If
                    Next
                Else
                    'Excluding referenced
                    For Each attr As IEH_Attributes In Me.Attributes
                        If attr.Referenced = False Then
                            If TypeOf attr.Owner Is IEH_Param Then
                                Dim pParam As IEH_Param = DirectCast(attr.Owner, IEH_Param)
                                total += pParam.ProxySourceCount
                            End If
                        End If
                    Next
                End If

                Return total
            End Get
        End Property

#End Region

#Region " Utility Functions "
        ''' <summary>
        ''' Gives every attribute in the cache a new instance Guid. After each change, it tells
        ''' every top-level cluster about the old and new pair so that clusters keeping Guid
        ''' references can update them. The cost is one cluster call per attribute per cluster.
        ''' </summary>
        Public Sub MutateAllUUIDs()
            ' Clusters are gathered first, from top-level objects only, so the attribute loop does
            ' not have to test types.
            Dim clusters As New List(Of EH_ClusterObject)
            For Each obj As IEH_DefinitionObject In Objects
                If TypeOf obj Is EH_ClusterObject Then
                    clusters.Add(DirectCast(obj, EH_ClusterObject))
                End If
            Next

            For Each attr As IEH_Attributes In Me.Attributes
                ' The old Guid must be captured before NewInstanceGuid replaces it, since both
                ' values go to the clusters.
                Dim oldGUID As Guid = attr.InstanceGuid
                Call attr.NewInstanceGuid()
                Dim newGUID As Guid = attr.InstanceGuid
                For Each cluster As EH_ClusterObject In clusters
                    Call cluster.OnUUIDChanged(oldGUID, newGUID)
                Next
            Next
        End Sub
        ''' <summary>
        ''' Renews the Guid of only the first attribute whose Guid matches UUID, then forwards the
        ''' old and new pair to every top-level cluster.
        ''' </summary>
        Public Sub MutateGuid(ByVal UUID As Guid)
            Dim originalUID As Guid = UUID
            Dim newID As Guid = Guid.Empty

            'Mutate the definition to the new GUID...
            For Each iAtt As IEH_Attributes In Me.Attributes
                If iAtt.InstanceGuid = UUID Then
                    Call iAtt.NewInstanceGuid()
                    newID = iAtt.InstanceGuid
                    Exit For
                End If
            Next
            ' newID keeps its initial value when no attribute matched. In that case the method
            ' returns without notifying any cluster.
            If newID = Guid.Empty Then Return

            'Application of this mutation on UUID-sensitive objects...
            For Each obj As IEH_DefinitionObject In Me.Objects
                If TypeOf obj Is EH_ClusterObject Then
                    Dim pCluster As EH_ClusterObject = DirectCast(obj, EH_ClusterObject)
                    pCluster.OnUUIDChanged(originalUID, newID)
                End If
            Next
        End Sub

#End Region

#Region " Object Management "

        'Handles the actual adding of an object, with argument validation
        Public Function AddObject(ByVal iObject As IEH_DefinitionObject, ByVal bTriggerUpdate As Boolean, ByVal bRecordUndo As Boolean) As Boolean
            ' Integer.MaxValue is clamped by the indexed overload to an append, so this form
            ' always puts the object on top of the stacking order.
            Return AddObject(iObject, Integer.MaxValue, bTriggerUpdate, bRecordUndo)
        End Function
        ''' <summary>
        ''' Returns False for a null or already-present object and True otherwise. Adding takes
        ''' ownership: every attribute in the object's tree is pointed at this definition, the cache
        ''' is reset, ObjectAdded is raised, the definition is marked modified, and the state
        ''' becomes PartiallyExpired so the next NewSolution blanks affected objects.
        ''' </summary>
        Public Function AddObject(ByVal iObject As IEH_DefinitionObject, ByVal iIndex As Integer, ByVal bTriggerUpdate As Boolean, ByVal bRecordUndo As Boolean) As Boolean
            If iObject Is Nothing Then Return False
            If m_Objects.Contains(iObject) = True Then Return False
            ' Objects without attributes get stand-alone attributes here, because everything below
            ' walks the attribute tree.
            If iObject.Attributes Is Nothing Then iObject.CreateStandAloneAttributes()
            ' Negative indices become 0, and indices at or past the end append. With 4 objects,
            ' index 7 appends at position 4 and index -2 inserts at the front.
            iIndex = Math.Max(iIndex, 0)
            If iIndex >= m_Objects.Count Then m_Objects.Add(iObject) Else m_Objects.Insert(iIndex, iObject)
            ' The new object's attributes are not yet in the cache, so the cache must be rebuilt
            ' on next access.
            Me.ClearAttributeCache()

            Dim result As Boolean = True

            'Extract top level object from structure
            Dim iAtts As New List(Of IEH_Attributes)
            ' The flattened tree serves twice: once to claim ownership of nested objects and once
            ' as the attribute list passed to ObjectAdded.
            iObject.Attributes.AppendToAttributeTree(iAtts)
            For Each iAttrib As IEH_Attributes In iAtts
                ' Every owner in the tree, not only the top-level one, has its Definition set, so
                ' nested parameters also point back to this definition.
                iAttrib.Owner.Definition = Me
            Next

            'Since this is required, don't pass it in...
            Me.OnObjectAdded(iObject, iAtts, iObject.Attributes.Referenced)
            ' Marks the definition as changed; the PartiallyExpired state set next is what makes a
            ' following NewSolution expand the change to downstream objects.
            Me.Modified()

            'Mark as partially expired. This will ensure we do not create new objects
            'In a trigger update
            m_State = EH_ProcessStep.PartiallyExpired

            'Record undo if we CAN
            If bRecordUndo = True AndAlso Me.UndoServer IsNot Nothing Then
                ' No record is created while a recording is already in progress on the undo
                ' server.
                If Me.UndoServer.RecordingInProgress = False Then
                    Dim undoAction As New EH_AddObjectAction(iObject)
                    Me.UndoServer.CreateSimpleRecord(undoAction)
                End If
            End If

            'Trigger updates if requested
            If bTriggerUpdate = True Then
                ' Only active objects start a solve. The object is expired first, and because the
                ' state was just set to PartiallyExpired, NewSolution runs
                ' ExpireAllAffectedObjects before solving everything again.
                If TypeOf iObject Is IEH_ActiveObject Then
                    DirectCast(iObject, IEH_ActiveObject).OnSolutionExpired(False)
                    Me.NewSolution(False, EH_SolutionCause.ForceUpdate)
                End If
            End If

            'Return
            Return result
        End Function
        ''' <summary>
        ''' Moves every object of iOther into this definition, each through AddObject with undo
        ''' recording but no update. It refuses a null or identical definition. On return iOther is
        ''' left empty, and no ObjectDeleted events are raised on it.
        ''' </summary>
        Public Function MergeDefinition(ByVal iOther As EH_Definition, ByVal bRepairProxySources As Boolean) As Boolean
            If iOther Is Nothing Then Return False
            If iOther Is Me Then Return False

            ' Enumerating iOther's list is safe here, because AddObject only modifies this
            ' definition's list.
            For Each iObj As IEH_DefinitionObject In iOther.m_Objects
                Me.AddObject(iObj, False, True)
            Next
            ' Cleared directly on the live list, which is why iOther's attribute cache is reset by
            ' hand on the next line.
            iOther.Objects.Clear()

            iOther.ClearAttributeCache()
            ' Relinking runs over the combined definition, so proxy sources that name objects from
            ' either side can be resolved.
            If bRepairProxySources = True Then Me.RepairProxySources()

            m_State = EH_ProcessStep.PartiallyExpired

            Return True
        End Function

        ''' <summary>
        ''' Resolves the top-level owner first, so passing the attributes of a nested parameter
        ''' removes the whole top-level object that contains it.
        ''' </summary>
        Public Function RemoveObject(ByVal Attributes As IEH_Attributes, ByVal bTriggerUpdate As Boolean, ByVal bRecordUndo As Boolean) As Boolean
            Return RemoveObject(Attributes.GetTopLevel().Owner, bTriggerUpdate, bRecordUndo)
        End Function
        ''' <summary>
        ''' Returns False if the object is null or not a top-level member. Otherwise it expires and
        ''' disconnects the object, detaches its whole tree from this definition, resets the cache,
        ''' raises ObjectDeleted, and marks the state PartiallyExpired.
        ''' </summary>
        Public Function RemoveObject(ByVal iObject As IEH_DefinitionObject, ByVal bTriggerUpdate As Boolean, ByVal bRecordUndo As Boolean) As Boolean
            If iObject Is Nothing Then Return False
            If Me.Objects.Contains(iObject) = False Then Return False

            If bRecordUndo = True AndAlso Me.UndoServer IsNot Nothing Then
                If Me.UndoServer.RecordingInProgress = False Then
                End If
            End If

            ' Expiring happens while the object is still in the list and still wired to its
            ' recipients. That way ExpireAllAffectedObjects can follow those connections and blank
            ' everything downstream of it.
            If TypeOf iObject Is IEH_ActiveObject Then
                DirectCast(iObject, IEH_ActiveObject).OnSolutionExpired(False)
                Me.ExpireAllAffectedObjects()
            End If

            ' Removal comes before the disconnection loop; the object's tree is still reachable
            ' through its own attributes.
            m_Objects.Remove(iObject)

            Dim iAtts As New List(Of IEH_Attributes)
            iObject.Attributes.AppendToAttributeTree(iAtts)

            For Each iAttrib As IEH_Attributes In iAtts

                If TypeOf iAttrib.Owner Is IEH_Param Then

                    Dim pParam As IEH_Param = DirectCast(iAttrib.Owner, IEH_Param)

                    ' For a parameter that provides data, every recipient drops it as a source and
                    ' is expired.
                    If pParam.IsDataProvider = True Then
                        Me.ClearConnectionsTo(DirectCast(iAttrib.Owner, IEH_Param))
                    End If
                    ' Removes the parameter from its upstream sources' recipient lists, so those
                    ' sources stop feeding it. The parameter's own Sources list is left as it is.
                    For Each iSource As IEH_Param In pParam.Sources
                        iSource.Recipients.Remove(pParam)
                    Next
                End If

                ' Cleared for every attribute owner in the tree, so nested parameters no longer
                ' point at this definition.
                iAttrib.Owner.Definition = Nothing
            Next
            Me.ClearAttributeCache()

            Me.OnObjectDeleted(iObject, iAtts)
            Me.Modified()

            'Mark as partially expired. This will ensure we do not create new objects
            'In a trigger update
            m_State = EH_ProcessStep.PartiallyExpired

            ' NewSolution sees the PartiallyExpired state set above and blanks affected objects
            ' before solving.
            If bTriggerUpdate = True Then
                Me.NewSolution(False, EH_SolutionCause.ForceUpdate)
            End If

            Return True
        End Function

        ''' <summary>
        ''' Returns -1 for a null source, otherwise the number of recipients visited. Each recipient
        ''' loses Source from its Sources and is expired. Source.Recipients itself is not emptied
        ''' here. For example, a source feeding A and B returns 2.
        ''' </summary>
        Protected Function ClearConnectionsTo(ByVal Source As IEH_Param) As Integer
            If Source Is Nothing Then Return -1
            Dim totalDisconnected As Integer = 0
            For Each recip As IEH_Param In Source.Recipients
                recip.Sources.Remove(Source)
                recip.OnSolutionExpired(False)
                totalDisconnected += 1
            Next
            Return totalDisconnected
        End Function
        ''' <summary>
        ''' Repoints every recipient of OldSource to NewSource at the same position in its Sources
        ''' list, keeping input order: [X, Old, Y] becomes [X, New, Y]. Only the first occurrence is
        ''' replaced. OldSource's own recipient list is not cleared, and a null NewSource falls back
        ''' to ClearConnectionsTo.
        ''' </summary>
        Protected Function ReplaceConnectionsTo(ByVal OldSource As IEH_Param, ByVal NewSource As IEH_Param) As Integer
            If OldSource Is Nothing Then Return -1
            If NewSource Is Nothing Then Return Me.ClearConnectionsTo(OldSource)

            Dim totalDisconnected As Integer = 0

            Dim index As Integer
            Dim recipient As IEH_Param
            For Each recipient In OldSource.Recipients
                index = recipient.Sources.IndexOf(OldSource)
                ' Recipients that no longer list OldSource as a source are skipped and not
                ' counted.
                If index >= 0 Then
                    recipient.Sources(index) = NewSource
                    NewSource.Recipients.Add(recipient)
                    recipient.OnSolutionExpired(False)
                    totalDisconnected += 1
                End If
            Next

            Return totalDisconnected
        End Function

        ''' <summary>
        ''' Asks every parameter in the cache to relink its proxy sources against this definition.
        ''' The non-short-circuit And means each parameter is still relinked after an earlier one
        ''' fails; the result is True only if all succeeded.
        ''' </summary>
        Public Function RepairProxySources() As Boolean
            Dim successStatus As Boolean = True
            For Each iAttrib As IEH_Attributes In Me.Attributes
                If TypeOf iAttrib.Owner Is IEH_Param Then
                    Dim iParam As IEH_Param = DirectCast(iAttrib.Owner, IEH_Param)
                    successStatus = successStatus And iParam.RelinkProxySources(Me)
                End If
            Next
            Return successStatus
        End Function
        ''' <summary>
        ''' Counterpart of RepairProxySources: walks every parameter in the attribute cache, nested
        ''' ones included.
        ''' </summary>
        Public Sub ClearProxySources()
            For Each iAttrib As IEH_Attributes In Me.Attributes
                If TypeOf iAttrib.Owner Is IEH_Param Then
                    Dim iParam As IEH_Param = DirectCast(iAttrib.Owner, IEH_Param)
                    iParam.ClearProxySources()
                End If
            Next
        End Sub

#End Region

#Region " Cluster Management "

        ''' <summary>
        ''' Returns Nothing for null or empty content, or for content that is a single cluster.
        ''' Otherwise it captures every non-referenced object into a new cluster, builds and lays
        ''' out the cluster's attributes, selects it, and adds it on top with undo recording but no
        ''' solve.
        ''' </summary>
        Public Function MakeCluster(ByVal iContent As List(Of IEH_DefinitionObject)) As EH_ClusterObject
            If iContent Is Nothing Then Return Nothing
            If iContent.Count = 0 Then Return Nothing
            If iContent.Count = 1 AndAlso TypeOf iContent(0) Is EH_ClusterObject Then Return Nothing

            Dim nCluster As New EH_ClusterObject
            ' The cluster is bound to this definition before capturing, so the captured objects
            ' are handled in this definition's context.
            nCluster.Definition = Me
            For Each iObject As IEH_DefinitionObject In iContent
                ' Referenced objects are skipped because they are handled through their owners.
                If iObject.Attributes.Referenced = True Then Continue For
                nCluster.CaptureObject(iObject)
            Next
            ' The cluster's own attributes are created only after capture, and its parameters are
            ' repaired before the layout and centring steps, which depend on them.
            nCluster.CreateStandAloneAttributes()
            nCluster.RepairAllParams()
            nCluster.Attributes.Selected = True
            nCluster.Attributes.PerformLayout()
            nCluster.CenterClusterBox()

            Me.AddObject(nCluster, False, True)

            Return nCluster
        End Function
        ''' <summary>
        ''' Returns False for a null cluster. Otherwise it removes the cluster from the top-level
        ''' list, detaches every attribute in its tree from this definition, and calls
        ''' ReleaseAllObjects on it. ObjectDeleted reports the tree as it was before release.
        ''' </summary>
        Public Function BreakCluster(ByVal iClusterObject As EH_ClusterObject) As Boolean
            If iClusterObject Is Nothing Then Return False

            m_Objects.Remove(iClusterObject)

            Dim iAttribs As New List(Of IEH_Attributes)
            ' The tree is captured before ReleaseAllObjects, so the detach loop and the event both
            ' see the cluster's contents at that moment.
            iClusterObject.Attributes.AppendToAttributeTree(iAttribs)
            For Each iAttrib As IEH_Attributes In iAttribs
                iAttrib.Owner.Definition = Nothing
            Next

            iClusterObject.ReleaseAllObjects()
            Me.ClearAttributeCache()

            Me.OnObjectDeleted(iClusterObject, iAttribs)
            Me.Modified()

            Return True
        End Function
        ''' <summary>
        ''' Rebuilds every top-level cluster's parameters and instance caches. A cluster whose cache
        ''' is still Nothing afterwards adds a message and makes the result False, but the loop
        ''' carries on with the remaining clusters. Because sMessages is ByRef, a caller passing a
        ''' Nothing variable gets the created list back.
        ''' </summary>
        Public Function RepairClusterObjects(Optional ByRef sMessages As List(Of String) = Nothing) As Boolean
            Dim success As Boolean = True
            If sMessages Is Nothing Then sMessages = New List(Of String)
            For Each iObject As IEH_DefinitionObject In Me.Objects
                If TypeOf iObject Is EH_ClusterObject = False Then Continue For
                Dim pObject As EH_ClusterObject = DirectCast(iObject, EH_ClusterObject)
                pObject.RepairAllParams()
                pObject.DestroyAllInstanceCaches()
                pObject.RebuildAllInstanceCaches()
                ' Each of the five checks below is independent, so one cluster can add up to five
                ' messages.
                If pObject.ClusterObjects Is Nothing Then
                    success = False
                    sMessages.Add("Cluster object cache failed to rebuild")
                End If
                If pObject.ClusterAttributes Is Nothing Then
                    success = False
                    sMessages.Add("Cluster attribute cache failed to rebuild")
                End If
                If pObject.ClusterRecursiveGUIDs Is Nothing Then
                    success = False
                    sMessages.Add("Cluster recursive id cache failed to rebuild")
                End If
                If pObject.InputParams Is Nothing Then
                    success = False
                    sMessages.Add("Cluster Input param cache failed to rebuild")
                End If
                If pObject.OutputParams Is Nothing Then
                    success = False
                    sMessages.Add("Cluster Output param cache failed to rebuild")
                End If
                ' Display is expired and layout rerun because the rebuilt parameters may change
                ' the cluster's shape on the canvas.
                pObject.Attributes.OnDisplayExpired()
                pObject.Attributes.PerformLayout()
            Next
            ' Rebuilt clusters can hold different attribute trees, so the flat cache is reset.
            Me.ClearAttributeCache()
            Return success
        End Function

#End Region

#Region " Object Collections "

        ''' <summary>
        ''' Applies up to four independent tristate criteria. Include keeps only objects that have
        ''' the property, Exclude drops them, and DontCare skips the test. Example: A selected and
        ''' enabled, B selected and disabled, C unselected, D Nothing. With Selected set to Include
        ''' and Enabled set to Exclude, the list becomes [A,B,-,-], then [-,B,-,-], and the result
        ''' is [B].
        ''' </summary>
        Public Shared Function FilterObjects(ByVal [in] As List(Of IEH_DefinitionObject), _
                                             Optional ByVal bReferencedObjects As EH_FilterTristate = EH_FilterTristate.DontCare, _
                                             Optional ByVal bSelectedObjects As EH_FilterTristate = EH_FilterTristate.DontCare, _
                                             Optional ByVal bEnabledObjects As EH_FilterTristate = EH_FilterTristate.DontCare, _
                                             Optional ByVal bActiveObjects As EH_FilterTristate = EH_FilterTristate.DontCare) As List(Of IEH_DefinitionObject)

            Dim objects As List(Of IEH_DefinitionObject) = New List(Of IEH_DefinitionObject)
            ' Works on a copy so that entries can be set to Nothing in place without altering the
            ' caller's list or shifting indices mid-pass.
            objects.AddRange([in])

            Dim iObj As IEH_DefinitionObject
            Dim i As Integer
            Select Case bReferencedObjects
                Case EH_FilterTristate.DontCare
                Case EH_FilterTristate.Include
                    For i = 0 To objects.Count - 1
                        iObj = objects(i)
                        ' Entries already knocked out by an earlier criterion, and null input
                        ' entries, are skipped rather than dereferenced.
                        If iObj Is Nothing Then Continue For
                        If iObj.Attributes.Referenced = False Then objects(i) = Nothing
                    Next
                Case EH_FilterTristate.Exclude
                    For i = 0 To objects.Count - 1
                        iObj = objects(i)
                        If iObj Is Nothing Then Continue For
                        If iObj.Attributes.Referenced = True Then objects(i) = Nothing
                    Next
            End Select
            Select Case bSelectedObjects
                Case EH_FilterTristate.DontCare
                Case EH_FilterTristate.Include
                    For i = 0 To objects.Count - 1
                        iObj = objects(i)
                        If iObj Is Nothing Then Continue For
                        If iObj.Attributes.Selected = False Then objects(i) = Nothing
                    Next
                Case EH_FilterTristate.Exclude
                    For i = 0 To objects.Count - 1
                        iObj = objects(i)
                        If iObj Is Nothing Then Continue For
                        If iObj.Attributes.Selected = True Then objects(i) = Nothing
                    Next
            End Select
            Select Case bEnabledObjects
                Case EH_FilterTristate.DontCare
                Case EH_FilterTristate.Include
                    For i = 0 To objects.Count - 1
                        iObj = objects(i)
                        If iObj Is Nothing Then Continue For
                        If iObj.Attributes.Enabled = False Then objects(i) = Nothing
                    Next
                Case EH_FilterTristate.Exclude
                    For i = 0 To objects.Count - 1
                        iObj = objects(i)
                        If iObj Is Nothing Then Continue For
                        If iObj.Attributes.Enabled = True Then objects(i) = Nothing
                    Next
            End Select
            Select Case bActiveObjects
                Case EH_FilterTristate.DontCare
                Case EH_FilterTristate.Include
                    For i = 0 To objects.Count - 1
                        iObj = objects(i)
                        If iObj Is Nothing Then Continue For
                        If TypeOf iObj Is IEH_ActiveObject = False Then objects(i) = Nothing
                    Next
                Case EH_FilterTristate.Exclude
                    For i = 0 To objects.Count - 1
                        iObj = objects(i)
                        If iObj Is Nothing Then Continue For
                        If TypeOf iObj Is IEH_ActiveObject = True Then objects(i) = Nothing
                    Next
            End Select

            ' Compacting pass: surviving entries keep their original relative order, and null
            ' entries are dropped.
            Dim sOut As New List(Of IEH_DefinitionObject)(objects.Count)
            For Each iObj In objects
                If iObj IsNot Nothing Then sOut.Add(iObj)
            Next

            Return sOut
        End Function
        ''' <summary>
        ''' The single-criterion filters keep input order. Each item must be non-null, since its
        ''' Attributes are read directly.
        ''' </summary>
        Public Shared Function FilterSelected(ByVal [in] As List(Of IEH_DefinitionObject)) As List(Of IEH_DefinitionObject)
            Dim out As New List(Of IEH_DefinitionObject)
            For Each item As IEH_DefinitionObject In [in]
                If item.Attributes.Selected = True Then out.Add(item)
            Next
            Return out
        End Function
        Public Shared Function FilterUnselected(ByVal [in] As List(Of IEH_DefinitionObject)) As List(Of IEH_DefinitionObject)
            Dim out As New List(Of IEH_DefinitionObject)
            For Each item As IEH_DefinitionObject In [in]
                If item.Attributes.Selected = False Then out.Add(item)
            Next
            Return out
        End Function
        Public Shared Function FilterEnabled(ByVal [in] As List(Of IEH_DefinitionObject)) As List(Of IEH_DefinitionObject)
            Dim out As New List(Of IEH_DefinitionObject)
            For Each item As IEH_DefinitionObject In [in]
                If item.Attributes.Enabled = True Then out.Add(item)
            Next
            Return out
        End Function
        Public Shared Function FilterDisabled(ByVal [in] As List(Of IEH_DefinitionObject)) As List(Of IEH_DefinitionObject)
            Dim out As New List(Of IEH_DefinitionObject)
            For Each item As IEH_DefinitionObject In [in]
                If item.Attributes.Enabled = False Then out.Add(item)
            Next
            Return out
        End Function
        Public Shared Function FilterReferenced(ByVal [in] As List(Of IEH_DefinitionObject)) As List(Of IEH_DefinitionObject)
            Dim out As New List(Of IEH_DefinitionObject)
            For Each item As IEH_DefinitionObject In [in]
                If item.Attributes.Referenced = True Then out.Add(item)
            Next
            Return out
        End Function
        Public Shared Function FilterNonReferenced(ByVal [in] As List(Of IEH_DefinitionObject)) As List(Of IEH_DefinitionObject)
            Dim out As New List(Of IEH_DefinitionObject)
            For Each item As IEH_DefinitionObject In [in]
                If item.Attributes.Referenced = False Then out.Add(item)
            Next
            Return out
        End Function
        ''' <summary>
        ''' Returns a list typed as IEH_ActiveObject, so callers can use solution members without
        ''' casting.
        ''' </summary>
        Public Shared Function FilterActive(ByVal [in] As List(Of IEH_DefinitionObject)) As List(Of IEH_ActiveObject)
            Dim out As New List(Of IEH_ActiveObject)
            For Each item As IEH_DefinitionObject In [in]
                If TypeOf item Is IEH_ActiveObject Then out.Add(DirectCast(item, IEH_ActiveObject))
            Next
            Return out
        End Function
        Public Shared Function FilterInactive(ByVal [in] As List(Of IEH_DefinitionObject)) As List(Of IEH_DefinitionObject)
            Dim out As New List(Of IEH_DefinitionObject)
            For Each item As IEH_DefinitionObject In [in]
                If TypeOf item Is IEH_ActiveObject = False Then out.Add(item)
            Next
            Return out
        End Function

        ''' <summary>
        ''' Instance shortcuts over the top-level list only; nested objects inside clusters are not
        ''' considered.
        ''' </summary>
        Public Function FilterObjects(Optional ByVal bReferencedObjects As EH_FilterTristate = EH_FilterTristate.DontCare, _
                                             Optional ByVal bSelectedObjects As EH_FilterTristate = EH_FilterTristate.DontCare, _
                                             Optional ByVal bEnabledObjects As EH_FilterTristate = EH_FilterTristate.DontCare, _
                                             Optional ByVal bActiveObjects As EH_FilterTristate = EH_FilterTristate.DontCare) As List(Of IEH_DefinitionObject)
            Return EH_Definition.FilterObjects(m_Objects, bReferencedObjects, bSelectedObjects, bEnabledObjects, bActiveObjects)
        End Function
        Public Function SelectedObjects() As List(Of IEH_DefinitionObject)
            Return EH_Definition.FilterSelected(m_Objects)
        End Function
        Public Function UnselectedObjects() As List(Of IEH_DefinitionObject)
            Return EH_Definition.FilterUnselected(m_Objects)
        End Function
        Public Function EnabledObjects() As List(Of IEH_DefinitionObject)
            Return EH_Definition.FilterEnabled(m_Objects)
        End Function
        Public Function DisabledObjects() As List(Of IEH_DefinitionObject)
            Return EH_Definition.FilterDisabled(m_Objects)
        End Function
        Public Function ReferencedObjects() As List(Of IEH_DefinitionObject)
            Return EH_Definition.FilterReferenced(m_Objects)
        End Function
        Public Function NonReferencedObjects() As List(Of IEH_DefinitionObject)
            Return EH_Definition.FilterNonReferenced(m_Objects)
        End Function
        Public Function ActiveObjects() As List(Of IEH_ActiveObject)
            Return EH_Definition.FilterActive(m_Objects)
        End Function
        Public Function InactiveObjects() As List(Of IEH_DefinitionObject)
            Return EH_Definition.FilterInactive(m_Objects)
        End Function
#End Region

#Region " Find functions "

        ''' <summary>
        ''' Searches front to back. Each top-level object is tested first by its own Guid and then,
        ''' unless bLimitToTopLevel is set, by every attribute in its tree, returning the owner of
        ''' the first match. The tree is flattened afresh for each object rather than read from the
        ''' attribute cache.
        ''' </summary>
        Public Function FindObject(ByVal iUUID As Guid, ByVal bLimitToTopLevel As Boolean) As IEH_DefinitionObject
            For Each object_ As IEH_DefinitionObject In Me.Objects
                If object_.Attributes.InstanceGuid = iUUID Then
                    Return object_
                End If

                If bLimitToTopLevel = False Then
                    Dim alist As New List(Of IEH_Attributes)
                    object_.Attributes.AppendToAttributeTree(alist)
                    For Each attrib As IEH_Attributes In alist
                        If attrib.InstanceGuid = iUUID Then
                            Return attrib.Owner
                        End If
                    Next
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Builds a square of side 2*radius centred on pt. For pt (10,20) with radius 5, the square
        ''' is (5,15) with size 10x10. Objects are tested from the end of the list so the topmost
        ''' one wins, and the test is delegated to BoxRelation.
        ''' </summary>
        Public Function FindObject(ByVal pt As PointF, ByVal radius As Single) As IEH_DefinitionObject
            Dim cc As New RectangleF(pt.X - radius, pt.Y - radius, 2 * radius, 2 * radius)
            For i As Integer = m_Objects.Count - 1 To 0 Step -1
                Dim obj As IEH_DefinitionObject = m_Objects(i)
                Dim box As RectangleF = obj.Attributes.Extents
                If obj.Attributes.BoxRelation(cc, True) = True Then Return obj
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Only the first attribute with a matching Guid is considered. If its owner is not a
        ''' parameter, the search returns Nothing instead of looking further.
        ''' </summary>
        Public Function FindParameter(ByVal iUUID As Guid) As IEH_Param
            For Each Attributes As IEH_Attributes In Me.Attributes
                If Attributes.InstanceGuid = iUUID Then
                    If TypeOf Attributes.Owner Is IEH_Param Then
                        Return DirectCast(Attributes.Owner, IEH_Param)
                    Else
                        Return Nothing
                    End If
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Compares against top-level objects only, so nested components are not found. A Guid
        ''' match on a non-component returns Nothing immediately.
        ''' </summary>
        Public Function FindComponent(ByVal iUUID As Guid) As IEH_Component
            For Each object_ As IEH_DefinitionObject In Me.Objects
                If object_.Attributes.InstanceGuid = iUUID Then
                    If TypeOf object_ Is IEH_Component Then
                        Dim component As IEH_Component = DirectCast(object_, IEH_Component)
                        If component.Attributes.InstanceGuid = iUUID Then
                            Return component
                        End If
                    Else
                        Return Nothing
                    End If
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Walks the cache from the end so the topmost attribute under the point wins, and skips
        ''' referenced attributes. With LimitToTopLevel False, nested attributes are hit as well.
        ''' </summary>
        Public Function FindAttribute(ByVal pt As PointF, ByVal LimitToTopLevel As Boolean) As IEH_Attributes
            For i As Integer = Me.Attributes.Count - 1 To 0 Step -1
                Dim att As IEH_Attributes = Me.Attributes(i)
                If att.Referenced = True Then Continue For
                ' Or does not short-circuit, so IsTopLevel is evaluated even when the limit is
                ' off; the outcome is the same either way.
                If LimitToTopLevel = False Or att.IsTopLevel = True Then
                    If att.Contains(pt) = True Then
                        Return att
                    End If
                End If
            Next
            Return Nothing
        End Function
        Public Function FindAttribute(ByVal iUUID As Guid) As IEH_Attributes
            For Each att As IEH_Attributes In Me.Attributes
                If att.InstanceGuid = iUUID Then Return att
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Finds the topmost non-referenced parameter with a grip within SearchRadius of pt. Inputs
        ''' test the input grip, outputs the output grip, and floating parameters test both, input
        ''' first. With bLimitToExternal, the point must lie outside the grip: for an input grip at
        ''' (100,50), pt (92,50) hits at distance 8, but pt (105,50) is rejected even though it is
        ''' only 5 away.
        ''' </summary>
        Public Function FindAttributeByGrip(ByVal pt As PointF, ByVal bLimitToExternal As Boolean, Optional ByVal SearchRadius As Integer = 12) As IEH_Attributes
            For i As Integer = AttributeCount - 1 To 0 Step -1
                Dim att As IEH_Attributes = Me.Attributes(i)
                If att.Referenced = True Then Continue For

                If TypeOf att.Owner Is IEH_Param Then
                    Dim testIn As Boolean = False
                    Dim testOut As Boolean = False
                    Select Case DirectCast(att.Owner, IEH_Param).Kind(False)
                        Case EH_ParamKind.Input
                            testIn = True
                        Case EH_ParamKind.Output
                            testOut = True
                        Case EH_ParamKind.Floating
                            testIn = True
                            testOut = True
                    End Select

                    If testIn = True Then
                        If bLimitToExternal = True Then
                            ' Input grips only count from their left side when limited to external
                            ' hits, and output grips below only from their right side.
                            If att.InputGrip.X > pt.X Then
                                If Me.Distance(att.InputGrip, pt) <= SearchRadius Then Return att
                            End If
                        Else
                            If Me.Distance(att.InputGrip, pt) <= SearchRadius Then Return att
                        End If
                    End If

                    If testOut = True Then
                        If bLimitToExternal = True Then
                            If att.OutputGrip.X < pt.X Then
                                If Me.Distance(att.OutputGrip, pt) <= SearchRadius Then Return att
                            End If
                        Else
                            If Me.Distance(att.OutputGrip, pt) <= SearchRadius Then Return att
                        End If
                    End If
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Walks the full attribute cache from the end, so a nested component whose attributes
        ''' contain the point can be returned before a top-level one beneath it.
        ''' </summary>
        Public Function FindComponent(ByVal pt As Point) As IEH_Component
            For i As Integer = Me.Attributes.Count - 1 To 0 Step -1
                If Me.Attributes(i).Referenced = True Then Continue For
                If TypeOf Me.Attributes(i).Owner Is IEH_Component Then
                    If Me.Attributes(i).Contains(pt) = True Then
                        Return DirectCast(Me.Attributes(i).Owner, IEH_Component)
                    End If
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Only top-level parameters are candidates, which are the floating ones; parameters inside
        ''' components are reached through FindInputParameter and FindOutputParameter instead.
        ''' </summary>
        Public Function FindFloatingParameter(ByVal pt As Point) As IEH_Param
            For i As Integer = Me.Objects.Count - 1 To 0 Step -1
                If Me.Objects(i).Attributes.Referenced = True Then Continue For
                If TypeOf Me.Objects(i) Is IEH_Param AndAlso Me.Objects(i).Attributes.Contains(pt) = True Then
                    Return DirectCast(Me.Objects(i), IEH_Param)
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Scans top-level components from the end and, within each, its output parameters in their
        ''' own order. It returns the first parameter whose attributes contain the point.
        ''' </summary>
        Public Function FindOutputParameter(ByVal pt As Point) As IEH_Param
            For i As Integer = Me.Objects.Count - 1 To 0 Step -1
                If Me.Objects(i).Attributes.Referenced = True Then Continue For
                If TypeOf Me.Objects(i) Is IEH_Component Then
                    Dim component As IEH_Component = DirectCast(Me.Objects(i), IEH_Component)
                    For Each param As IEH_Param In component.OutputParams
                        If param.Attributes.Contains(pt) = True Then
                            Return param
                        End If
                    Next
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Mirror of FindOutputParameter for input parameters.
        ''' </summary>
        Public Function FindInputParameter(ByVal pt As Point) As IEH_Param
            For i As Integer = Me.Objects.Count - 1 To 0 Step -1
                If Me.Objects(i).Attributes.Referenced = True Then Continue For
                If TypeOf Me.Objects(i) Is IEH_Component Then
                    Dim component As IEH_Component = DirectCast(Me.Objects(i), IEH_Component)
                    For Each param As IEH_Param In component.InputParams
                        If param.Attributes.Contains(pt) = True Then
                            Return param
                        End If
                    Next
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Overloads without a filter pass NullFilter, so every reachable object is collected.
        ''' </summary>
        Public Function FindAllDownstreamObjects(ByVal Source As IEH_ActiveObject) As List(Of IEH_ActiveObject)
            Return Me.FindAllDownstreamObjects(Source, AddressOf EH_Definition.NullFilter)
        End Function
        Public Function FindAllDownstreamObjects(ByVal Source As IEH_ActiveObject, ByVal filter As EH_ActiveObjectFilter) As List(Of IEH_ActiveObject)
            Dim sources As New List(Of IEH_ActiveObject)
            sources.Add(Source)
            Return Me.FindAllDownstreamObjects(sources, filter)
        End Function
        Public Function FindAllDownstreamObjects(ByVal Sources As List(Of IEH_ActiveObject)) As List(Of IEH_ActiveObject)
            Return Me.FindAllDownstreamObjects(Sources, AddressOf EH_Definition.NullFilter)
        End Function
        ''' <summary>
        ''' Collects every active object reachable downstream of the sources. Parameter sources
        ''' start from themselves, component sources start from each output parameter, and other
        ''' source types contribute nothing. The sources themselves are not added unless the walk
        ''' reaches them again through connections.
        ''' </summary>
        Public Function FindAllDownstreamObjects(ByVal Sources As List(Of IEH_ActiveObject), ByVal filter As EH_ActiveObjectFilter) As List(Of IEH_ActiveObject)
            Dim allActive As List(Of IEH_ActiveObject) = Me.ActiveObjects

            Dim d_list As List(Of IEH_ActiveObject)
            Dim d_params As New List(Of IEH_Param)

            'First reduce sources to params...
            For Each iSource As IEH_ActiveObject In Sources
                If TypeOf iSource Is IEH_Param Then
                    d_params.Add(DirectCast(iSource, IEH_Param))
                ElseIf TypeOf iSource Is IEH_Component Then
                    Dim pSource As IEH_Component = DirectCast(iSource, IEH_Component)
                    For Each iOutput As IEH_Param In pSource.OutputParams
                        d_params.Add(iOutput)
                    Next
                End If
            Next

            'Then recurse all parameters...
            d_list = New List(Of IEH_ActiveObject)
            ' A single d_list is shared across all starting parameters, so objects reachable from
            ' several sources appear once.
            For Each iOutput As IEH_Param In d_params
                Call Me.RecurseDownStreamObjects(iOutput, d_list, filter)
            Next

            'Return result set...
            Return d_list
        End Function
        ''' <summary>
        ''' Accepts everything, so the recursion visits every downstream object.
        ''' </summary>
        Public Shared Function NullFilter(ByVal iObj As IEH_ActiveObject) As Boolean
            Return True
        End Function
        ''' <summary>
        ''' Rejects blank objects. Because a rejected recipient is neither added nor recursed
        ''' through, the walk stops at objects that already hold no solution.
        ''' </summary>
        Public Shared Function NonBlankFilter(ByVal iObj As IEH_ActiveObject) As Boolean
            Select Case iObj.Phase
                Case EH_SolutionPhase.Blank
                    Return False
                Case Else
                    Return True
            End Select
        End Function
        Protected Sub RecurseDownStreamObjects(ByVal source As IEH_Param, ByVal d_list As List(Of IEH_ActiveObject))
            Me.RecurseDownStreamObjects(source, d_list, AddressOf NullFilter)
        End Sub
        Public Delegate Function EH_ActiveObjectFilter(ByVal iObj As IEH_ActiveObject) As Boolean
        ''' <summary>
        ''' Depth-first walk over Recipients. Floating parameters are added and followed directly.
        ''' Input parameters resolve to their top-level component, which is added once and followed
        ''' through each output. Recipients of any other kind are ignored. d_list doubles as the
        ''' visited set, which stops cycles; its linear Contains makes large graphs quadratic.
        ''' </summary>
        Protected Sub RecurseDownStreamObjects(ByVal source As IEH_Param, ByVal d_list As List(Of IEH_ActiveObject), ByVal filter As EH_ActiveObjectFilter)
            For Each Recipient As IEH_Param In source.Recipients
                Select Case Recipient.Kind(False)

                    Case EH_ParamKind.Floating
                        'There may be multiple parameters with the same side parent...
                        If d_list.Contains(Recipient) = True Then Continue For
                        If filter(Recipient) = True Then
                            d_list.Add(Recipient)
                            Me.RecurseDownStreamObjects(Recipient, d_list, filter)
                        End If

                    Case EH_ParamKind.Input
                        'Travel up the chain until we have reached a top level component
                        'This may be recursive groups, so this is not the simplest of functions
                        Dim iParent As IEH_DefinitionObject = Recipient.Attributes.GetTopLevel.Owner
                        ' If the top-level owner is not an IEH_Component, this branch ends here
                        ' with nothing added.
                        If TypeOf iParent Is IEH_Component Then
                            Dim pParent As IEH_Component = DirectCast(iParent, IEH_Component)

                            'There may be multiple inputs from the same component, if we've already visited this...
                            If d_list.Contains(pParent) = True Then Continue For

                            If filter(pParent) = True Then
                                'OK, we have an actual object at the end of our travels.
                                'Add it to the d_list...
                                d_list.Add(pParent)
                                'Then process each of its output parmeters
                                For Each pOutput As IEH_Param In pParent.OutputParams
                                    Me.RecurseDownStreamObjects(pOutput, d_list, filter)
                                Next
                            End If
                        End If

                End Select
            Next
        End Sub

#End Region

#Region " Bounding Box "

        ''' <summary>
        ''' Returns an empty rectangle when there are no attributes. Otherwise it unions the
        ''' ObjectBox of every attribute in the cache, nested ones included, optionally only the
        ''' selected ones. If the selection limit excludes everything, the negative-width starting
        ''' rectangle is returned unchanged.
        ''' </summary>
        Public Function BoundingBox(Optional ByVal bLimitToSelection As Boolean = False) As RectangleF
            If Me.AttributeCount = 0 Then Return New RectangleF(0, 0, 0, 0)

            ' Single.MinValue is negative, so the starting width is below zero and marks "nothing
            ' included yet". The first included box replaces it instead of being unioned with it.
            Dim result As RectangleF = New RectangleF(Single.MinValue, Single.MinValue, Single.MinValue, Single.MinValue)
            For Each attrib As IEH_Attributes In Me.Attributes
                If bLimitToSelection = True AndAlso attrib.Selected = False Then Continue For
                If result.Width < 0 Then
                    result = attrib.ObjectBox
                Else
                    result = RectangleF.Union(result, attrib.ObjectBox)
                End If
            Next

            Return result
        End Function

#End Region

#Region " Select "

        ''' <summary>
        ''' Euclidean distance, for example 5 between (0,0) and (3,4). Any NaN coordinate gives
        ''' Double.MaxValue, so a grip with an undefined position never falls within a search
        ''' radius.
        ''' </summary>
        Protected Function Distance(ByVal A As PointF, ByVal B As PointF) As Double
            If Single.IsNaN(A.X) = False AndAlso _
               Single.IsNaN(B.X) = False AndAlso _
               Single.IsNaN(A.Y) = False AndAlso _
               Single.IsNaN(B.Y) = False Then
                Return Math.Sqrt(Math.Pow(A.X - B.X, 2) + Math.Pow(A.Y - B.Y, 2))
            End If
            Return Double.MaxValue
        End Function
        ''' <summary>
        ''' Dispatches on the four bAdd and bRemove combinations: add only, remove only, toggle, or
        ''' replace.
        ''' </summary>
        Public Function [Select](ByVal pt As PointF, ByVal bAdd As Boolean, ByVal bRemove As Boolean) As EH_StructureResult
            If bAdd = True And bRemove = False Then
                Return Me.Select_AddNotRemove(pt)
            End If
            If bRemove = True And bAdd = False Then
                Return Me.Select_NotAddRemove(pt)
            End If
            If bAdd = True And bRemove = True Then
                Return Me.Select_AddRemove(pt)
            End If
            If bAdd = False And bRemove = False Then
                Return Me.Select_NotAddNotRemove(pt)
            End If
        End Function
        ''' <summary>
        ''' Selects the topmost non-referenced attribute under the point that is not yet selected.
        ''' Already-selected hits are passed over, so the search continues to attributes beneath
        ''' them.
        ''' </summary>
        Protected Function Select_AddNotRemove(ByVal pt As PointF) As EH_StructureResult
            For i As Integer = Me.Attributes.Count - 1 To 0 Step -1
                If Me.Attributes(i).Referenced = True Then Continue For
                If Me.Attributes(i).Contains(pt) = True Then
                    If Me.Attributes(i).Selected = False Then
                        Me.Attributes(i).Selected = True
                        Return EH_StructureResult.Changed
                    End If
                End If
            Next
            Return EH_StructureResult.Unchanged
        End Function
        ''' <summary>
        ''' Mirror of add-only: deselects the topmost selected attribute under the point and passes
        ''' over unselected hits.
        ''' </summary>
        Protected Function Select_NotAddRemove(ByVal pt As PointF) As EH_StructureResult
            For i As Integer = Me.Attributes.Count - 1 To 0 Step -1
                If Me.Attributes(i).Referenced = True Then Continue For
                If Me.Attributes(i).Contains(pt) = True Then
                    If Me.Attributes(i).Selected = True Then
                        Me.Attributes(i).Selected = False
                        Return EH_StructureResult.Changed
                    End If
                End If
            Next
            Return EH_StructureResult.Unchanged
        End Function
        ''' <summary>
        ''' Toggles the topmost non-referenced attribute under the point and always reports Changed
        ''' when something was hit.
        ''' </summary>
        Protected Function Select_AddRemove(ByVal pt As PointF) As EH_StructureResult
            For i As Integer = Me.Attributes.Count - 1 To 0 Step -1
                If Me.Attributes(i).Referenced = True Then Continue For
                If Me.Attributes(i).Contains(pt) = True Then
                    If Me.Attributes(i).Selected = True Then
                        Me.Attributes(i).Selected = False
                        Return EH_StructureResult.Changed
                    Else
                        Me.Attributes(i).Selected = True
                        Return EH_StructureResult.Changed
                    End If
                End If
            Next
            Return EH_StructureResult.Unchanged
        End Function
        ''' <summary>
        ''' A click on an already-selected attribute keeps the whole selection, so dragging a
        ''' multi-selection works. A click on an unselected one replaces the selection with it. A
        ''' miss deselects everything and reports Changed even if nothing was selected before.
        ''' </summary>
        Protected Function Select_NotAddNotRemove(ByVal pt As PointF) As EH_StructureResult
            For i As Integer = Me.Attributes.Count - 1 To 0 Step -1
                If Me.Attributes(i).Referenced = True Then Continue For
                If Me.Attributes(i).Contains(pt) = True Then
                    If Me.Attributes(i).Selected = True Then
                        Return EH_StructureResult.Unchanged
                    Else
                        Me.DeselectAll()
                        Me.Attributes(i).Selected = True
                        Return EH_StructureResult.Changed
                    End If
                End If
            Next
            Me.DeselectAll()
            Return EH_StructureResult.Changed
        End Function
        ''' <summary>
        ''' SelectAll, DeselectAll and InvertSelection touch top-level, non-referenced attributes
        ''' only.
        ''' </summary>
        Public Sub SelectAll()
            For Each object_ As IEH_DefinitionObject In Me.m_Objects
                If object_.Attributes.Referenced = True Then Continue For
                object_.Attributes.Selected = True
            Next
        End Sub
        Public Sub DeselectAll()
            For Each object_ As IEH_DefinitionObject In Me.m_Objects
                If object_.Attributes.Referenced = True Then Continue For
                object_.Attributes.Selected = False
            Next
        End Sub
        Public Sub InvertSelection()
            For Each object_ As IEH_DefinitionObject In Me.m_Objects
                If object_.Attributes.Referenced = True Then Continue For
                object_.Attributes.Selected = Not object_.Attributes.Selected
            Next
        End Sub
        ''' <summary>
        ''' Collects the direct sources (Upstream) and recipients (Downstream) of every selected,
        ''' non-referenced parameter. A referenced neighbour is replaced by its reference owner's
        ''' attributes, so the owning object gets selected. The buffer is filled before any
        ''' deselection, so with GrowSelection False the selection becomes the neighbours alone.
        ''' </summary>
        Public Sub GrowSelection(Optional ByVal Upstream As Boolean = True, _
                                 Optional ByVal Downstream As Boolean = True, _
                                 Optional ByVal GrowSelection As Boolean = True)
            Dim SelectionBuffer As New List(Of IEH_Attributes)

            'Inlcude Upstream params...
            If Upstream = True Then
                For Each iAtt As IEH_Attributes In Me.Attributes
                    If iAtt.Referenced = True Then Continue For
                    If iAtt.Selected = True Then
                        If TypeOf iAtt.Owner Is IEH_Param Then
                            Dim iParam As IEH_Param = DirectCast(iAtt.Owner, IEH_Param)
                            For Each iSource As IEH_Param In iParam.Sources
                                If iSource.Attributes.Referenced = True Then
                                    SelectionBuffer.Add(iSource.Attributes.ReferenceOwner.Attributes)
                                Else
                                    SelectionBuffer.Add(iSource.Attributes)
                                End If
                            Next
                        End If
                    End If
                Next
            End If

            'Inlcude Downstream params...
            If Downstream = True Then
                For Each iAtt As IEH_Attributes In Me.Attributes
                    If iAtt.Referenced = True Then Continue For
                    If iAtt.Selected = True Then
                        If TypeOf iAtt.Owner Is IEH_Param Then
                            Dim iParam As IEH_Param = DirectCast(iAtt.Owner, IEH_Param)
                            For Each iRecipient As IEH_Param In iParam.Recipients
                                If iRecipient.Attributes.Referenced = True Then
                                    SelectionBuffer.Add(iRecipient.Attributes.ReferenceOwner.Attributes)
                                Else
                                    SelectionBuffer.Add(iRecipient.Attributes)
                                End If
                            Next
                        End If
                    End If
                Next
            End If

            'Deselect all items...
            If GrowSelection = False Then Me.DeselectAll()

            'Merge selection...
            For Each iAtt As IEH_Attributes In SelectionBuffer
                iAtt.Selected = True
            Next

        End Sub
        ''' <summary>
        ''' Moves selected top-level objects to the end of the list while keeping their relative
        ''' order: [A, B*, C, D*] becomes [A, C, B, D]. The cache is cleared because its order
        ''' follows the list.
        ''' </summary>
        Public Sub BringSelectionToTop()
            Dim objects As New List(Of IEH_DefinitionObject)
            For Each object_ As IEH_DefinitionObject In m_Objects
                If object_.Attributes.Selected = True Then objects.Add(object_)
            Next
            For Each object_ As IEH_DefinitionObject In objects
                m_Objects.Remove(object_)
            Next
            m_Objects.AddRange(objects)

            Me.ClearAttributeCache()
        End Sub
        ''' <summary>
        ''' Resolves to the top-level object first and returns False if it is not in this
        ''' definition. BringToFront moves it to the end of the list, which is drawn last and hit
        ''' first; PutToBack moves it to index 0.
        ''' </summary>
        Public Function ArrangeAttributes(ByVal iAttributes As IEH_Attributes, ByVal Motion As EH_ArrangeMotion) As Boolean
            iAttributes = iAttributes.GetTopLevel
            Dim iObj As IEH_DefinitionObject = iAttributes.Owner
            If m_Objects.Contains(iObj) = False Then Return False

            Select Case Motion
                Case EH_ArrangeMotion.BringToFront
                    m_Objects.Remove(iObj)
                    m_Objects.Add(iObj)
                    Me.ClearAttributeCache()
                Case EH_ArrangeMotion.PutToBack
                    m_Objects.Remove(iObj)
                    m_Objects.Insert(0, iObj)
                    Me.ClearAttributeCache()
                Case EH_ArrangeMotion.BringForwards
                    ASSERT_Util.ASSERT(False, "Send Backwards hasn't been implemented yet")
                Case EH_ArrangeMotion.SendBackwards
                    ASSERT_Util.ASSERT(False, "Send Backwards hasn't been implemented yet")
            End Select

            Return True
        End Function

        ''' <summary>
        ''' Selected objects are gathered into a separate list first, because RemoveObject changes
        ''' m_Objects and would break a direct enumeration. Each removal skips both the solve and
        ''' undo recording, and one solve runs at the end if requested.
        ''' </summary>
        Public Sub RemoveSelection(ByVal bTriggerUpdate As Boolean)
            'First setup a new list of items we want to delete
            Dim toRemove As New List(Of IEH_DefinitionObject)
            For Each object_ As IEH_DefinitionObject In m_Objects
                If object_.Attributes.Selected = True Then toRemove.Add(object_)
            Next

            'Now loop over that list and remove objects...
            For Each object_ As IEH_DefinitionObject In toRemove
                If TypeOf object_ Is IEH_ActiveObject Then DirectCast(object_, IEH_ActiveObject).OnSolutionExpired(False)
                Me.RemoveObject(object_, False, False)
            Next

            If bTriggerUpdate = True Then Me.NewSolution(False, EH_SolutionCause.ForceUpdate)
        End Sub

#End Region

#Region " Translations "

        ''' <summary>
        ''' Shifts the pivots of top-level objects by trXForm. For example, Size(10,-5) moves a
        ''' pivot at (100,100) to (110,95). The definition is marked modified whatever the selection
        ''' contained.
        ''' </summary>
        Public Sub TranslateObjects(ByVal trXForm As Size, ByVal bLimitToSelection As Boolean)
            If bLimitToSelection = True Then
                For Each obj As IEH_DefinitionObject In m_Objects
                    If obj.Attributes.Selected = False Then Continue For
                    With obj.Attributes
                        .Pivot += trXForm
                    End With
                Next
            Else
                For Each obj As IEH_DefinitionObject In m_Objects
                    With obj.Attributes
                        .Pivot += trXForm
                    End With
                Next
            End If

            'Since we won't be calling a parent library method
            'Set the definition as being modified...
            Me.Modified()
        End Sub

#End Region

#Region " Preview "

        ''' <summary>
        ''' Applies to the current selection, using top-level objects only.
        ''' </summary>
        Public Sub SetPreviewFlags(ByVal bPreview As Boolean)
            Me.SetPreviewFlags(Me.SelectedObjects, bPreview)
        End Sub
        ''' <summary>
        ''' A null list returns without marking anything. Otherwise only active objects get the
        ''' flag, but the definition is marked modified even when the list held none.
        ''' </summary>
        Public Sub SetPreviewFlags(ByVal objects As List(Of IEH_DefinitionObject), ByVal bPreview As Boolean)
            If objects Is Nothing Then Return
            Dim c_obj As IEH_ActiveObject
            For Each obj As IEH_DefinitionObject In objects
                If TypeOf obj Is IEH_ActiveObject Then
                    c_obj = DirectCast(obj, IEH_ActiveObject)
                    c_obj.PreviewGeometry = bPreview
                End If
            Next
            Me.Modified()
        End Sub

#End Region

#Region " Serialize WRM (remove upon next major version) "

        ''' <summary>
        ''' Legacy WRM entry point that writes every top-level object.
        ''' </summary>
        Public Function Write_WRM(ByVal iWriter As IEH_ArchiveWriter) As Boolean Implements IEH_Serializable.Write_WRM
            Return Me.Write_WRM(iWriter, Me.Objects)
        End Function
        ''' <summary>
        ''' Writes the plugin version, then the header chunk, then the object list under "Objects".
        ''' Read_WRM expects exactly this order, reading the version first to decide how to read the
        ''' rest.
        ''' </summary>
        Public Function Write_WRM(ByVal iWriter As IEH_ArchiveWriter, ByVal obj_normal As List(Of IEH_DefinitionObject)) As Boolean
            EH_GrasshopperPlugin.CurrentVersion_WRMFORMAT.Write_WRM(iWriter)

            If WriteDefinitionHeader_WRM(iWriter) = False Then Return False
            If WriteObjectList_WRM(iWriter, obj_normal, "Objects") = False Then Return False

            Return True
        End Function

        ''' <summary>
        ''' Chunk layout: Rhino-events flag, Grasshopper-events flag, a preview-mode string, then
        ''' the properties. ReadDefinitionHeader_WRM reads them back in the same sequence.
        ''' </summary>
        Public Function WriteDefinitionHeader_WRM(ByVal iWriter As IEH_ArchiveWriter) As Boolean
            Dim iChunk As IEH_ArchiveWriter
            iChunk = iWriter.EmitChunk("ExpHis_Definition Header")
            iChunk.WriteBoolean(m_RespondToRhinoEvents)
            iChunk.WriteBoolean(m_RespondToGrasshopperEvents)
            Select Case Me.PreviewMode
                Case EH_ConduitMode.disabled
                    iChunk.WriteString("NoPreview")
                Case EH_ConduitMode.wireframe
                    iChunk.WriteString("WireframePreview")
                Case EH_ConduitMode.shaded
                    iChunk.WriteString("ShadedPreview")
                ' An unknown mode is still written as wireframe so the chunk stays readable, and
                ' the failure is logged on the archive.
                Case Else
                    iChunk.WriteString("WireframePreview")
                    iWriter.Archive.AddMessage("Preview mode not handled in EH_Definition::EH_Archive.Write() method", EH_ArchiveMessageLevel.Error)
            End Select
            m_Properties.Write_WRM(iChunk)

            Return True
        End Function
        ''' <summary>
        ''' Writes the count as text, then one chunk per object whose name begins "Exp_His Object:
        ''' ". ReadObjectList_WRM uses that prefix to recognise object chunks. A failing or throwing
        ''' object has its chunk destroyed, so no half-written entry remains. The method returns
        ''' True regardless.
        ''' </summary>
        Public Shared Function WriteObjectList_WRM(ByVal iWriter As IEH_ArchiveWriter, ByVal iObjects As List(Of IEH_DefinitionObject), ByVal iCollectionName As String) As Boolean
            Dim pWriter As IEH_ArchiveWriter = iWriter.EmitChunk(iCollectionName)

            'Always write the object count...
            If iObjects Is Nothing Then iObjects = New List(Of IEH_DefinitionObject)
            pWriter.WriteString(String.Format("Object Count: {0}", iObjects.Count))

            'Loop through objects and write them serially to the archive...
            For Each iObj As IEH_DefinitionObject In iObjects
                Dim pObjWriter As IEH_ArchiveWriter = pWriter.EmitChunk(String.Format("Exp_His Object: {0}", iObj.Name))
                ' The component Guid goes first because the reader uses it to create the right
                ' object type before handing the chunk over.
                pObjWriter.WriteGuid(iObj.ComponentGuid)
                pObjWriter.WriteString(iObj.Name)
                Try
                    If iObj.Write_WRM(pObjWriter) = False Then
                        pWriter.DestroyChunk(pObjWriter)
                        pWriter.Archive.AddMessage(String.Format("IEH_Object {0} failed to serialize itself.", iObj.NickName), EH_ArchiveMessageLevel.Error)
                    End If
                Catch ex As Exception
                    pWriter.DestroyChunk(pObjWriter)
                    pWriter.Archive.AddMessage(String.Format("IEH_Object {0} failed to serialize itself.", iObj.NickName), EH_ArchiveMessageLevel.Error)
                End Try
            Next

            'Note that everything apppears to have been written correctly...
            Return True
        End Function

        ''' <summary>
        ''' Archives older than the CompareTo threshold have no header and store objects under
        ''' "Object Collection"; newer ones have a header and use "Objects". Either way, objects are
        ''' added without solve or undo, proxy sources and clusters are repaired once all objects
        ''' are present, and True is returned.
        ''' </summary>
        Public Function Read_WRM(ByVal iReader As IEH_ArchiveReader) As Boolean Implements IEH_Serializable.Read_WRM

            Me.ClearAttributeCache()

            Dim thisVersion As EH_Version = New EH_Version
            thisVersion.Read_WRM(iReader)

            Select Case thisVersion.CompareTo(0, 1, 580)
                Case EH_VersionComparison.IAmOlder
                    Dim objects As List(Of IEH_DefinitionObject) = EH_Definition.ReadObjectList_WRM(iReader, "Object Collection")
                    For Each object_ As IEH_DefinitionObject In objects
                        Me.AddObject(object_, False, False)
                    Next
                    Me.RepairProxySources()
                    Me.RepairClusterObjects()
                    Me.ClearAttributeCache()
                    Return True

                Case Else
                    ' A missing or unreadable header is logged, but reading continues so the
                    ' objects can still be recovered.
                    If ReadDefinitionHeader_WRM(iReader) = False Then
                        iReader.Archive.AddMessage("Definition header failed to deserialize", EH_ArchiveMessageLevel.Error)
                    End If
                    Dim objects As List(Of IEH_DefinitionObject) = EH_Definition.ReadObjectList_WRM(iReader, "Objects")
                    For Each object_ As IEH_DefinitionObject In objects
                        Me.AddObject(object_, False, False)
                    Next
                    Me.RepairProxySources()
                    Me.RepairClusterObjects()
                    Me.ClearAttributeCache()
                    Return True

            End Select
        End Function

        ''' <summary>
        ''' The event flags are written straight to the fields, so unlike the GH_IO reader no event
        ''' server is built and no event is raised. Newer archives store the preview as a name;
        ''' older ones store two booleans. The version is taken from the archive rather than from
        ''' the value read in Read_WRM.
        ''' </summary>
        Protected Function ReadDefinitionHeader_WRM(ByVal iReader As IEH_ArchiveReader) As Boolean
            Dim iChunk As IEH_ArchiveReader = iReader("ExpHis_Definition Header")
            If iChunk Is Nothing Then
                iReader.Archive.AddMessage("Header chunk could not be found", EH_ArchiveMessageLevel.Error)
                Return False
            End If
            m_RespondToRhinoEvents = iChunk.ReadBoolean
            m_RespondToGrasshopperEvents = iChunk.ReadBoolean

            Select Case iReader.Archive.Version.CompareTo(0, 1, 574)
                Case EH_VersionComparison.IAmNewer
                    Dim previewName As String = iChunk.ReadString
                    Select Case previewName
                        ' Assigning through PreviewMode lets the setter build, switch or destroy
                        ' the conduit to match.
                        Case "NoPreview" : Me.PreviewMode = EH_ConduitMode.disabled
                        Case "WireframePreview" : Me.PreviewMode = EH_ConduitMode.wireframe
                        Case "ShadedPreview" : Me.PreviewMode = EH_ConduitMode.shaded
                        Case Else
                            iReader.Archive.AddMessage("Definition preview mode nor recognized: " & previewName, EH_ArchiveMessageLevel.Warning)
                            Me.PreviewMode = EH_ConduitMode.wireframe
                    End Select

                Case Else
                    ' Older layout: the first boolean turns preview on, and the second chooses
                    ' shaded over wireframe.
                    Dim preview As Boolean = iChunk.ReadBoolean
                    Dim shadePreview As Boolean = iChunk.ReadBoolean
                    If preview Then
                        If shadePreview Then
                            Me.PreviewMode = EH_ConduitMode.shaded
                        Else
                            Me.PreviewMode = EH_ConduitMode.wireframe
                        End If
                    Else
                        Me.PreviewMode = EH_ConduitMode.disabled
                    End If

            End Select

            Return m_Properties.Read_WRM(iChunk)
        End Function
        ''' <summary>
        ''' Returns whatever objects were read successfully and never returns Nothing. A missing
        ''' collection chunk gives an empty list, and a null sub-chunk ends reading early.
        ''' Unrecognised chunk names and unknown component Guids are skipped with warnings.
        ''' </summary>
        Protected Shared Function ReadObjectList_WRM(ByVal iReader As IEH_ArchiveReader, ByVal iCollectionName As String) As List(Of IEH_DefinitionObject)
            Dim rc As New List(Of IEH_DefinitionObject)

            Dim pObjectChunk As IEH_ArchiveReader = iReader(iCollectionName)
            If pObjectChunk Is Nothing Then
                iReader.Archive.AddMessage(String.Format("Object collection chunk ({0}) could not be found.", iCollectionName), EH_ArchiveMessageLevel.Error)
                Return rc
            End If

            For i As Integer = 0 To pObjectChunk.SubChunkCount - 1

                'Try to read another chunk...
                Dim pObjChunk As IEH_ArchiveReader = pObjectChunk(i)
                If pObjChunk Is Nothing Then
                    iReader.Archive.AddMessage("Premature end of archive.", EH_ArchiveMessageLevel.Error)
                    Return rc
                End If

                'Make sure we started and object here
                If pObjChunk.Name.StartsWith("Exp_His Object:", StringComparison.OrdinalIgnoreCase) = False Then
                    iReader.Archive.AddMessage(String.Format("Unknown chunk encountered at index {0}.", i), EH_ArchiveMessageLevel.Warning)
                    Continue For
                End If

                'Extract parameters, create object container
                Dim componentId As Guid = pObjChunk.ReadGUID
                Dim Name As String = pObjChunk.ReadString
                ' The stored component Guid selects the type through the component server. The
                ' name is kept only for messages.
                Dim iObject As IEH_DefinitionObject = EH_InstanceServer.ComponentServer.EmitObject(componentId)
                If iObject Is Nothing Then
                    iReader.Archive.AddMessage(String.Format("Unknown component encountered. ID: {0}; Name: {1}", componentId, Name), EH_ArchiveMessageLevel.Warning)
                    Continue For
                End If
                If iObject.Attributes Is Nothing Then iObject.CreateStandAloneAttributes()

                'Try to de-serialize component
                Try
                    If iObject.Read_WRM(pObjChunk) = True Then
                        rc.Add(iObject)
                        iObject.Attributes.PerformLayout()
                    Else
                        ' A False result is turned into an exception so both failure paths share
                        ' the same message in the catch block below.
                        Throw New Exception("Deserialization failure")
                    End If
                Catch ex As Exception
                    iReader.Archive.AddMessage(String.Format("Component failed to deserialize itself. ID: {0}; Name: {1}", componentId, Name), EH_ArchiveMessageLevel.Error)
                End Try
            Next

            Return rc
        End Function

#End Region

#Region " Serialize GH_IO "

        ''' <summary>
        ''' GH_IO entry point that writes every top-level object.
        ''' </summary>
        Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements GH_IO.GH_ISerializable.Write
            Return Me.Write(writer, Me.Objects)
        End Function
        ''' <summary>
        ''' Records the plugin version under "plugin_version", which Read compares against. It then
        ''' writes the header chunk, the properties, and the object list under "DefinitionObjects".
        ''' Properties sit directly in the writer here, not inside the header chunk as in the WRM
        ''' layout.
        ''' </summary>
        Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter, ByVal objList As List(Of IEH_DefinitionObject)) As Boolean
            writer.AddMessage(String.Format("Plugin version: {0}", EH_GrasshopperPlugin.CurrentVersion.ToString()), GH_IO.Serialization.GH_Message_Type.info)
            writer.SetVersion("plugin_version", EH_GrasshopperPlugin.CurrentVersion.major, EH_GrasshopperPlugin.CurrentVersion.minor, EH_GrasshopperPlugin.CurrentVersion.revision)

            writer.AddMessage("Begin writing definition header", GH_IO.Serialization.GH_Message_Type.info)
            Me.WriteDefinitionHeader(writer)
            writer.AddMessage("Definition header completed", GH_IO.Serialization.GH_Message_Type.info)

            writer.AddMessage("Begin writing definition properties", GH_IO.Serialization.GH_Message_Type.info)
            Me.Properties.Write(writer)
            writer.AddMessage("Definition properties completed", GH_IO.Serialization.GH_Message_Type.info)

            writer.AddMessage("Begin writing object list", GH_IO.Serialization.GH_Message_Type.info)
            Me.WriteObjectList(writer, objList, "DefinitionObjects")
            writer.AddMessage("Object list completed", GH_IO.Serialization.GH_Message_Type.info)

            Return True
        End Function
        ''' <summary>
        ''' Keys written here must match those read by ReadDefinitionHeader: HandleRhinoEvents,
        ''' HandleHopperEvents and Preview.
        ''' </summary>
        Private Function WriteDefinitionHeader(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
            Dim chnk As GH_IO.Serialization.GH_IWriter
            chnk = writer.CreateChunk("DefinitionHeader")
            chnk.SetBoolean("HandleRhinoEvents", Me.RespondToRhinoEvents)
            chnk.SetBoolean("HandleHopperEvents", Me.RespondToGrasshopperEvents)

            Select Case Me.PreviewMode
                Case EH_ConduitMode.disabled
                    chnk.SetString("Preview", "Disabled")
                Case EH_ConduitMode.wireframe
                    chnk.SetString("Preview", "Wireframe")
                Case EH_ConduitMode.shaded
                    chnk.SetString("Preview", "Shaded")
                Case Else
                    chnk.SetString("Preview", "Wireframe")
                    chnk.AddComment("Preview mode has been set to default")
                    chnk.AddMessage("Preview mode unrecognized. Preview has been set to Wireframe.", GH_IO.Serialization.GH_Message_Type.error)
            End Select

            Return True
        End Function
        ''' <summary>
        ''' ObjectCount includes null entries, which are skipped without a chunk, so the reader
        ''' later reports their indices as missing. Each chunk is indexed by list position so the
        ''' reader can look it up with FindChunk("Object", i).
        ''' </summary>
        Private Function WriteObjectList(ByVal writer As GH_IO.Serialization.GH_IWriter, ByVal Objects As List(Of IEH_DefinitionObject), ByVal CollectionName As String) As Boolean
            'If we have no input, create an empty list.
            If Objects Is Nothing Then Objects = New List(Of IEH_DefinitionObject)

            'Create the output collection
            Dim chnk As GH_IO.Serialization.GH_IWriter = writer.CreateChunk(CollectionName)

            'Always write the object count...
            chnk.SetInt32("ObjectCount", Objects.Count)

            'Then loop through objects and write them one by one to the archive.
            For i As Integer = 0 To Objects.Count - 1
                If Objects(i) Is Nothing Then
                    chnk.AddMessage("Object is a null reference. Definition index: " & i, GH_IO.Serialization.GH_Message_Type.error)
                    Continue For
                End If

                Dim schnk As GH_IO.Serialization.GH_IWriter = chnk.CreateChunk("Object", i)
                schnk.SetGuid("GUID", Objects(i).ComponentGuid)
                schnk.SetString("Name", Objects(i).Name)

                Dim scnnk As GH_IO.Serialization.GH_IWriter

                Try
                    scnnk = schnk.CreateChunk("Container")
                    ' A False result keeps the chunk and only logs an error; an exception, by
                    ' contrast, removes the whole object chunk.
                    If Objects(i).Write(scnnk) Then
                        chnk.AddMessage(String.Format("{0} {{{1}}}serialized successfully. ", Objects(i).NickName, Objects(i).ComponentGuid), GH_IO.Serialization.GH_Message_Type.info)
                    Else
                        chnk.AddMessage(Objects(i).NickName & " did not serialize itself correctly. However, this might not be a fatal error so the object has not been removed from the archive. Please be careful when opening this file.", GH_IO.Serialization.GH_Message_Type.error)
                    End If
                Catch ex As Exception
                    chnk.RemoveChunk(schnk)
                    chnk.AddMessage(String.Format("EH_Object {0} {{{1}}} failed to serialize itself.", Objects(i).NickName, Objects(i).ComponentGuid), GH_IO.Serialization.GH_Message_Type.error)
                End Try
            Next

            Return True
        End Function
        ''' <summary>
        ''' Logs how the archive version compares with the running version; a newer archive only
        ''' draws a warning. It then reads the header, the properties and the objects, adds each
        ''' object without solve or undo, repairs proxy sources and clusters, and returns True.
        ''' </summary>
        Public Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean Implements GH_IO.GH_ISerializable.Read
            Me.ClearAttributeCache()

            reader.AddMessage(String.Format("Plugin version: {0}", EH_GrasshopperPlugin.CurrentVersion.ToString()), GH_IO.Serialization.GH_Message_Type.info)
            Dim archiveVersion As GH_IO.Types.GH_Version = reader.GetVersion("plugin_version")
            If archiveVersion < EH_GrasshopperPlugin.CurrentVersion Then
                reader.AddMessage(String.Format("Archive file written with older version: {0}", archiveVersion), GH_IO.Serialization.GH_Message_Type.info)
            ElseIf archiveVersion > EH_GrasshopperPlugin.CurrentVersion Then
                reader.AddMessage(String.Format("Archive file written with newer version: {0}", archiveVersion), GH_IO.Serialization.GH_Message_Type.warning)
                reader.AddMessage("Grasshopper files are not necessarily forwards compatible and this file might not deserialize correctly", GH_IO.Serialization.GH_Message_Type.warning)
            End If

            reader.AddMessage("Begin reading definition header", GH_IO.Serialization.GH_Message_Type.info)
            Me.ReadDefinitionHeader(reader)
            reader.AddMessage("Definition header reading completed", GH_IO.Serialization.GH_Message_Type.info)

            reader.AddMessage("Begin reading definition properties", GH_IO.Serialization.GH_Message_Type.info)
            Me.Properties.Read(reader)
            reader.AddMessage("Definition properties reading completed", GH_IO.Serialization.GH_Message_Type.info)

            reader.AddMessage("Begin reading object list", GH_IO.Serialization.GH_Message_Type.info)
            Dim objects As List(Of IEH_DefinitionObject) = Me.ReadObjectList(reader, "DefinitionObjects")
            If objects Is Nothing Then
                reader.AddMessage("Object list could not be read", GH_IO.Serialization.GH_Message_Type.error)
            End If

            For Each obj As IEH_DefinitionObject In objects
                Call Me.AddObject(obj, False, False)
            Next
            reader.AddMessage("Object list reading completed", GH_IO.Serialization.GH_Message_Type.info)

            Me.RepairProxySources()
            Me.RepairClusterObjects()
            Me.ClearAttributeCache()

            Return True
        End Function
        ''' <summary>
        ''' Goes through the public setters, so a True Rhino-events flag builds an event server and
        ''' the preview mode rebuilds the conduit. A missing chunk leaves the current settings in
        ''' place. The preview name is matched case-insensitively.
        ''' </summary>
        Private Function ReadDefinitionHeader(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
            Dim chnk As GH_IO.Serialization.GH_IReader
            chnk = reader.FindChunk("DefinitionHeader")
            If chnk Is Nothing Then
                reader.AddMessage("Definition Header chunk could not be found. File might be corrupt.", GH_IO.Serialization.GH_Message_Type.error)
            Else

                Me.RespondToRhinoEvents = chnk.GetBoolean("HandleRhinoEvents")
                Me.RespondToGrasshopperEvents = chnk.GetBoolean("HandleHopperEvents")

                Select Case chnk.GetString("Preview").ToLowerInvariant()
                    Case "disabled" : Me.PreviewMode = EH_ConduitMode.disabled
                    Case "wireframe" : Me.PreviewMode = EH_ConduitMode.wireframe
                    Case "shaded" : Me.PreviewMode = EH_ConduitMode.shaded
                    Case Else
                        chnk.AddMessage("Preview mode unrecognized. Preview has been set to Wireframe.", GH_IO.Serialization.GH_Message_Type.error)
                        Me.PreviewMode = EH_ConduitMode.wireframe
                End Select

            End If

            Return True
        End Function
        ''' <summary>
        ''' Iterates over the stored ObjectCount and looks each chunk up by index. Missing object or
        ''' container chunks, unrecognised Guids and failed reads are logged and skipped, so the
        ''' result holds only successfully read objects.
        ''' </summary>
        Private Function ReadObjectList(ByVal reader As GH_IO.Serialization.GH_IReader, ByVal CollectionName As String) As List(Of IEH_DefinitionObject)
            Dim result As New List(Of IEH_DefinitionObject)

            Dim chnk As GH_IO.Serialization.GH_IReader = reader.FindChunk(CollectionName)
            If chnk Is Nothing Then
                'We could not find the specified collection of objects, therefore
                'We cannot hope to deserialize anything in this archive.
                reader.AddMessage("Cannot find Object collection chunk: " & CollectionName, GH_IO.Serialization.GH_Message_Type.error)
                reader.AddMessage("File deserialization will not work.", GH_IO.Serialization.GH_Message_Type.error)
                Return result
            End If

            Dim objectCount As Integer = chnk.GetInt32("ObjectCount")

            Dim objReadCount As Integer = 0
            For i As Integer = 0 To objectCount - 1
                Dim schnk As GH_IO.Serialization.GH_IReader = chnk.FindChunk("Object", i)
                If schnk Is Nothing Then
                    reader.AddMessage("Missing object chunk in archive.", GH_IO.Serialization.GH_Message_Type.error)
                    Continue For
                End If

                Dim uid As Guid = schnk.GetGuid("GUID")
                Dim nickName As String = schnk.GetString("Name")
                Dim cont As GH_IO.Serialization.GH_IReader = schnk.FindChunk("Container")
                If cont Is Nothing Then
                    reader.AddMessage("Object container chunk could not be found.", GH_IO.Serialization.GH_Message_Type.error)
                    Continue For
                End If

                Dim newObject As IEH_DefinitionObject = EH_InstanceServer.ComponentServer.EmitObject(uid)
                If newObject Is Nothing Then
                    reader.AddMessage(String.Format("The archive contains an unrecognized object: {0} {{{1}}}", nickName, uid), GH_IO.Serialization.GH_Message_Type.warning)
                    reader.AddMessage("This object cannot be deserialized", GH_IO.Serialization.GH_Message_Type.warning)
                Else
                    If newObject.Attributes Is Nothing Then
                        newObject.CreateStandAloneAttributes()
                    End If

                    Try

                        If newObject.Read(cont) = True Then
                            result.Add(newObject)
                            newObject.Attributes.PerformLayout()
                            objReadCount += 1
                        Else
                            reader.AddMessage(String.Format("Component {0} {{{1}}} failed to deserialize itself.", nickName, uid), GH_IO.Serialization.GH_Message_Type.error)
                        End If
                    Catch ex As Exception
                        reader.AddMessage(String.Format("Component {0} {{{1}}} failed to deserialize itself: {2}", nickName, uid, ex.Message), GH_IO.Serialization.GH_Message_Type.error)
                    End Try
                End If
            Next

            Return result
        End Function

#End Region

#Region " Solution Management "

        ''' <summary>
        ''' Solution state machine. It starts at PreProcess; SolveAllObjects moves it to Process and
        ''' then PostProcess; structural changes and single-object expiry set PartiallyExpired;
        ''' ExpireSolution and ExpireAllAffectedObjects return it to PreProcess.
        ''' </summary>
        Protected m_State As EH_ProcessStep = EH_ProcessStep.PreProcess
        Public ReadOnly Property SolutionState() As EH_ProcessStep
            Get
                Return m_State
            End Get
        End Property
        ''' <summary>
        ''' Checked before each object in SolveAllObjects and reset at the start of every solve, so
        ''' a request made before a solve begins is discarded.
        ''' </summary>
        Protected m_AbortRequested As Boolean = False

        ''' <summary>
        ''' Refused while a solve is in progress. Otherwise it blanks every top-level active object
        ''' that is not already blank and returns the state to PreProcess, ready for
        ''' SolveAllObjects.
        ''' </summary>
        Public Sub ExpireSolution()
            If m_State = EH_ProcessStep.Process Then
                'If we are in the middle of a solution then it is impossible to expire a solution
                'Normally, this should not occur as objects should check this condition before calling
                'this method, but we will log a warning just in case...
                EH_LogServer.AddMessage("Solution expired during a recalculation", EH_RuntimeMessageType.Warning, "EH_Definition")
                Return
            End If

            Me.Modified()

            'Expire all active components...
            'Note that we do not have to worry about groups, as the components in these will
            'be part of the total definition
            EH_LogServer.AddMessage("Begun clearing all definition caches", EH_RuntimeMessageType.Info, Nothing)
            For Each obj As IEH_DefinitionObject In Me.Objects
                If TypeOf obj Is IEH_ActiveObject Then
                    Dim aobj As IEH_ActiveObject = DirectCast(obj, IEH_ActiveObject)
                    If aobj.Phase <> EH_SolutionPhase.Blank Then aobj.PerformSolution(EH_SolutionPhase.Blank)
                End If
            Next
            EH_LogServer.AddMessage("Finished clearing all definition caches", EH_RuntimeMessageType.Info, Nothing)

            'At this point, we are capable of accepting a new trigger...
            m_State = EH_ProcessStep.PreProcess
        End Sub
        ''' <summary>
        ''' Blanks only the top-level active object that owns sender and sets PartiallyExpired, so
        ''' the next NewSolution also blanks its downstream objects. The top-level owner must be an
        ''' IEH_ActiveObject for the cast. An already blank owner leaves the state unchanged.
        ''' </summary>
        Public Sub ExpireSolution(ByVal sender As IEH_ActiveObject)
            If m_State = EH_ProcessStep.Process Then
                'If we are in the middle of a solution then it is impossible to expire a solution
                'Normally, this should not occur as objects should check this condition before calling
                'this method, but we will log a warning just in case...
                EH_LogServer.AddMessage("Solution expired during a recalculation", EH_RuntimeMessageType.Warning, "EH_Definition")
                Return
            End If

            Me.Modified()

            'Find the topmost object in this event chain...
            sender = DirectCast(sender.Attributes.GetTopLevel().Owner, IEH_ActiveObject)

            'If this object has no calculation, then we have nothing to do
            If sender.Phase = EH_SolutionPhase.Blank Then Return
            EH_LogServer.AddMessage("Clearing a single object: " & sender.InstanceGuid.ToString(), EH_RuntimeMessageType.Info, Nothing)
            sender.PerformSolution(EH_SolutionPhase.Blank)
            m_State = EH_ProcessStep.PartiallyExpired

        End Sub
        ''' <summary>
        ''' Refused during a solve. Otherwise it clears the conduit's temporary geometry, clipping
        ''' box and buckets. With no conduit, only the modified flag changes. bRedraw additionally
        ''' regenerates the active document.
        ''' </summary>
        Public Sub ExpirePreview(ByVal bRedraw As Boolean)
            If m_State = EH_ProcessStep.Process Then
                'If we are in the middle of a solution then it is impossible to expire a preview
                'Normally, this should not occur as objects should check this condition before calling
                'this method, but we will log a warning just in case...
                EH_LogServer.AddMessage("Preview expired during a recalculation", EH_RuntimeMessageType.Warning, "EH_Definition")
                Return
            End If

            Me.Modified()
            If Me.Conduit Is Nothing Then Return

            EH_LogServer.AddMessage("Begun clearing all conduit caches", EH_RuntimeMessageType.Info, Nothing)
            Conduit.ClearTemporaryGeometry()
            Conduit.ResetClippingBox()
            Conduit.ClearBuckets()
            EH_LogServer.AddMessage("Finished clearing all conduit caches", EH_RuntimeMessageType.Info, Nothing)

            If bRedraw = True Then RMA.Rhino.RhUtil.RhinoApp().ActiveDoc().Regen()
        End Sub
        ''' <summary>
        ''' Each active object that is blank or failed is used as a source, and its non-blank
        ''' downstream objects have their preview cleared and are blanked. For A to B to C with A
        ''' blank, B and C are blanked. If B was already blank, the filter stops the walk at B, but
        ''' B is itself a source, so C is still reached. The state is then set to PreProcess.
        ''' </summary>
        Public Sub ExpireAllAffectedObjects()
            'Clearing of active components
            EH_LogServer.AddMessage("Begun clearing all affected objects", EH_RuntimeMessageType.Info, Nothing)
            For Each Source As IEH_ActiveObject In Me.ActiveObjects()
                If TypeOf Source Is EH_ClusterObject Then
                    Dim yesWeAre As Boolean = False
                End If

                If Source.Phase = EH_SolutionPhase.Blank _
                Or Source.Phase = EH_SolutionPhase.Failed Then
                    Dim recipients As List(Of IEH_ActiveObject) = Me.FindAllDownstreamObjects(Source, AddressOf EH_Definition.NonBlankFilter)
                    If recipients Is Nothing Then Continue For
                    For Each Recipient As IEH_ActiveObject In recipients
                        Call Recipient.ClearPreviewGeometry(Me.Conduit)
                        Call Recipient.PerformSolution(EH_SolutionPhase.Blank)
                    Next
                End If
            Next
            EH_LogServer.AddMessage("Completed clearing all affected objects", EH_RuntimeMessageType.Info, Nothing)
            m_State = EH_ProcessStep.PreProcess
        End Sub
        ''' <summary>
        ''' Only sets the flag; SolveAllObjects stops before the next object once it sees it.
        ''' </summary>
        Public Sub RequestAbortSolution()
            EH_LogServer.AddMessage("Solution abort requested", EH_RuntimeMessageType.Info, Nothing)
            m_AbortRequested = True
        End Sub
        Public ReadOnly Property AbortRequested() As Boolean
            Get
                Return m_AbortRequested
            End Get
        End Property
        ''' <summary>
        ''' Redraws immediately once solving finishes.
        ''' </summary>
        Public Sub NewSolution(ByVal bExpireEntireSolution As Boolean, ByVal Cause As EH_SolutionCause)
            Me.NewSolution(bExpireEntireSolution, Cause, False)
        End Sub
        ''' <summary>
        ''' Returns early for event causes whose response flag is off, or when a solve is already
        ''' running. It optionally blanks everything, turns a finished PostProcess state into
        ''' PartiallyExpired, and blanks affected objects when partially expired. It then solves,
        ''' resets the conduit caches, rebuilds the event server's UUID list and regenerates.
        ''' </summary>
        Public Sub NewSolution(ByVal bExpireEntireSolution As Boolean, ByVal Cause As EH_SolutionCause, ByVal bDeferredRedraw As Boolean)

            'Filter out some action properties...
            If Cause = EH_SolutionCause.CanvasEvent And Me.RespondToGrasshopperEvents = False Then Return
            ' Any cause other than CanvasEvent and RhinoEvent, such as ForceUpdate, always gets
            ' past these two filters.
            If Cause = EH_SolutionCause.RhinoEvent And Me.RespondToRhinoEvents = False Then Return

            'Due to threading concerns, we should log warnings...
            If m_State = EH_ProcessStep.Process Then
                EH_LogServer.AddMessage("EH_Definition.NewSolution() cannot be called when a solution is already in progress.", EH_RuntimeMessageType.Warning, "EH_Definition")
                Return
            End If

            'Blanks all cache and data on the canvas.
            If bExpireEntireSolution = True Then Me.ExpireSolution()

            'For typesafety, we will reset the block to the actual state
            If m_State = EH_ProcessStep.PostProcess Then
                'Warn the author that this is bad calling procedure
                m_State = EH_ProcessStep.PartiallyExpired
                ' Resetting to PartiallyExpired here means ExpireAllAffectedObjects runs next and
                ' returns the state to PreProcess, which SolveAllObjects asserts on.
                EH_LogServer.AddMessage("EH_Definition.NewSolution() should not be called when a solution is already complete.", EH_RuntimeMessageType.Info, "EH_Definition")
                'Do not return, as we will catch this in the next step...
            End If

            'Blanks everything which is affected by the triggered objects
            If m_State = EH_ProcessStep.PartiallyExpired Then
                ' After this call the state is PreProcess. A state that was already PreProcess
                ' skips it, for example right after ExpireSolution.
                Me.ExpireAllAffectedObjects()
            End If

            'Solve every single object on the canvas...
            EH_LogServer.AddMessage("Begun solving all blank objects", EH_RuntimeMessageType.Info, Nothing)
            ' Objects that were not blanked keep their previous phase; SolveAllObjects still asks
            ' every active object to collect and compute.
            Me.SolveAllObjects()
            EH_LogServer.AddMessage("Finished solving all blank objects", EH_RuntimeMessageType.Info, Nothing)

            'Clear out the preview...
            If Me.Conduit IsNot Nothing Then
                ' Preview caches are cleared after solving so the conduit rebuilds from the new
                ' results.
                Me.Conduit.ClearTemporaryGeometry()
                Me.Conduit.ClearBuckets()
                Me.Conduit.ResetClippingBox()
            End If

            ' Rebuilt only after the solve, so the event server's list reflects the objects as
            ' they stand now.
            If Me.EventServer IsNot Nothing Then Me.EventServer.CreateUUIDList()

            'Regen all shapes...
            EH_InstanceServer.RegenAll(Not bDeferredRedraw)
        End Sub
        ''' <summary>
        ''' Asserts the PreProcess state, then enters Process and clears the abort flag. Each
        ''' top-level active object runs Collect and then Compute in list order, with its display
        ''' expired. The Finally block sets PostProcess on every exit, including a normal return, an
        ''' abort and an exception.
        ''' </summary>
        Protected Sub SolveAllObjects()
            ASSERT_Util.ASSERT(m_State = EH_ProcessStep.PreProcess, "EH_Definition.SolveAllObjects() failure. A solution cannot begin without a preprocess pass." & vbCrLf & String.Format("The current Definition State is {0}.", m_State))

            m_State = EH_ProcessStep.Process
            m_AbortRequested = False

            ' Abort is requested on the thread mesher server before any object starts solving.
            Display.EH_ThreadMesherServer.RequestAbort()

            Try
                For Each object_ As IEH_DefinitionObject In Me.Objects
                    ' An abort leaves the remaining objects unsolved; the state still becomes
                    ' PostProcess through Finally.
                    If m_AbortRequested = True Then GoTo Abort_Solution
                    If TypeOf object_ Is IEH_ActiveObject Then
                        Dim aObj As IEH_ActiveObject = DirectCast(object_, IEH_ActiveObject)
                        ' Collect must run before Compute for each object, and objects are
                        ' processed strictly in stacking order.
                        Call aObj.PerformSolution(EH_SolutionPhase.Collect)
                        Call aObj.PerformSolution(EH_SolutionPhase.Compute)
                        aObj.Attributes.OnDisplayExpired()
                    End If
                Next
                Return

Abort_Solution:
                Return
            Catch ex As Exception
                EH_LogServer.AddMessage("Exception thrown during definition solution:", EH_RuntimeMessageType.Error, Nothing)
                EH_LogServer.AddMessage("---->  " & ex.Message, EH_RuntimeMessageType.Error, Nothing)
                EH_LogServer.DisplayException("An exception was thrown during a solution:" & vbCrLf & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error)
                m_State = EH_ProcessStep.PostProcess
            Finally
                m_State = EH_ProcessStep.PostProcess
            End Try
        End Sub

#End Region

    End Class

#End Region

End Namespace
