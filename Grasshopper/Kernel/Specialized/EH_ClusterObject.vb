' Implements a canvas object that groups other definition objects under one box by storing the
' instance GUIDs of the objects it captures, then resolving those GUIDs lazily into object,
' attribute and remote-parameter caches. Capture, release, UUID changes and archive reads only
' edit the GUID lists and destroy caches; the next read of a cache property rebuilds it from the
' owning definition. A content rebuild marks each contained attribute as referenced by the cluster
' and subscribes to its owner's change events so the cluster lays itself out again. The Repair
' routines work out which contained parameters become cluster inputs and outputs from their links
' to objects outside the recursive content. Mouse handlers resize the box from its border, and
' both archive formats persist only the content GUIDs and the comments.
Imports GH_IO.Serialization
Imports Grasshopper.Archive
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.GUI.HTML
Imports Grasshopper.Kernel.Attributes
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.My.Resources
Imports Grasshopper.Plugin
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms


Namespace Kernel.Specialized
  ''' <summary>
  ''' A cluster is an active object whose own state is mostly lists of GUIDs. Every object,
  ''' attribute and parameter reference held here is a derived cache and may be Nothing at any
  ''' moment.
  ''' </summary>
  Public Class EH_ClusterObject
    Inherits EH_ActiveObject

#Region " Internal Variables "
    ''' <summary>
    ''' Instance GUIDs of the top-level objects captured directly by this cluster. This is the list
    ''' that is written to and read from archives.
    ''' </summary>
    Protected m_id_content As List(Of Guid)
    ''' <summary>
    ''' GUIDs of the contained parameters exposed as cluster inputs. Maintained by the input Repair
    ''' routines and wrapped into params_input on demand.
    ''' </summary>
    Protected params_input_id As List(Of Guid)
    ''' <summary>
    ''' Remote wrappers built from params_input_id. Nothing means the list must be rebuilt before
    ''' use.
    ''' </summary>
    Protected params_input As List(Of EH_RemoteParam)
    ''' <summary>
    ''' GUIDs of the contained parameters exposed as cluster outputs, maintained like
    ''' params_input_id.
    ''' </summary>
    Protected params_output_id As List(Of Guid)
    ''' <summary>
    ''' Remote wrappers built from params_output_id. Nothing means the list must be rebuilt before
    ''' use.
    ''' </summary>
    Protected params_output As List(Of EH_RemoteParam)

    ' Content caches, assumed to be current!
    Protected cache_id_recursive As SortedList(Of Guid, IEH_Attributes)
    ''' <summary>
    ''' Flattened attribute trees of every resolved content object. Each of them is referenced to
    ''' this cluster, and their owners' ObjectChanged events are handled here.
    ''' </summary>
    Protected cache_att_content As List(Of IEH_Attributes)
    ''' <summary>
    ''' The content objects resolved from m_id_content, in the same order; objects that could not be
    ''' found are left out.
    ''' </summary>
    Protected cache_obj_content As List(Of IEH_DefinitionObject)

    ''' <summary>
    ''' Free text shown as the instance description. The Comments setter keeps it non-Nothing.
    ''' </summary>
    Protected m_cluster_comments As String
    ''' <summary>
    ''' Set to Compacted in the constructor and only exposed through State.
    ''' </summary>
    Protected m_cluster_state As EH_ClusterState

    ''' <summary>
    ''' Non-Nothing only while a left-button border resize is in progress, from mouse down until
    ''' mouse up.
    ''' </summary>
    Protected m_Size_Border As EH_ResizeBorderComponent
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Only the GUID lists are created here. All caches stay Nothing, so the first access to a
    ''' cache property builds it.
    ''' </summary>
    Public Sub New()
      MyBase.New("Cluster", "Cluster", "A Cluster object for component subsets", "Util")

      m_id_content = New List(Of Guid)
      params_input_id = New List(Of Guid)
      params_output_id = New List(Of Guid)

      m_cluster_comments = ""
      m_cluster_state = EH_ClusterState.Compacted
    End Sub
#End Region

#Region " Instance Description "
    ''' <summary>
    ''' Asserts that attributes are created only once. The EH_ClusterAttributes type it creates is
    ''' what CenterClusterBox and the other cast sites depend on.
    ''' </summary>
    Public Overrides Function CreateStandAloneAttributes() As Boolean
      ASSERT_Util.ASSERT(m_Attributes Is Nothing, "Attributes already exist")
      m_Attributes = New EH_ClusterAttributes(Me)
      Return True
    End Function
    Public Overrides ReadOnly Property Icon_24x24() As Bitmap
      Get
        Return Default_24x24_ClusterObject
      End Get
    End Property
    Public Overrides ReadOnly Property ExposeInUI() As Boolean
      Get
        Return False
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("CEC8CA1B-6024-4825-9A53-07341A203697")
      End Get
    End Property
    Public Property Comments() As String
      Get
        Return m_cluster_comments
      End Get
      Set(ByVal value As String)
        ' Turns Nothing into an empty string so that InstanceDescription and the archive writers
        ' always get a string.
        If value Is Nothing Then value = String.Empty
        m_cluster_comments = value
      End Set
    End Property
    Public Overrides ReadOnly Property InstanceDescription() As String
      Get
        Return m_cluster_comments
      End Get
    End Property
    Public ReadOnly Property State() As EH_ClusterState
      Get
        Return m_cluster_state
      End Get
    End Property
    ''' <summary>
    ''' Always reports the Completed phase, whatever the state of the content.
    ''' </summary>
    Public Overrides ReadOnly Property Phase() As EH_SolutionPhase
      Get
        Return EH_SolutionPhase.Completed
      End Get
    End Property
#End Region

#Region "(Re-)Building caches"
    '-----------------------------------------------------------
    'CACHE MANAGEMENT
    ' 
    ' * Content cache maps to content guid's
    ' * Recursive content cache maps to attributes
    ' * Custom Params caches
    '-----------------------------------------------------------
    Public Sub DestroyAllInstanceCaches()
      ' Destruction order matters. Content caches go first, because DestroyContentInstanceCaches
      ' unhooks event handlers using the attribute cache before clearing it.
      DestroyContentInstanceCaches()
      DestroyRecursiveGuidCache()
      DestroyInputParamCache()
      DestroyOutputParamCache()
    End Sub
    Public Sub DestroyContentInstanceCaches()
      ' The object list is cleared first. The attribute list must survive until
      ' RemoveAllEventHandlers has walked it.
      If cache_obj_content IsNot Nothing Then
        cache_obj_content.Clear()
        cache_obj_content = Nothing
      End If

      ' Must run while cache_att_content still exists. Otherwise the handlers stay attached to the
      ' content owners and keep triggering layouts on this cluster.
      RemoveAllEventHandlers()

      If cache_att_content IsNot Nothing Then
        cache_att_content.Clear()
        cache_att_content = Nothing
      End If
    End Sub
    Public Sub DestroyRecursiveGuidCache()
      ' Clearing and nulling the list forces ClusterRecursiveGUIDs to rebuild it on its next read.
      If cache_id_recursive IsNot Nothing Then
        cache_id_recursive.Clear()
        cache_id_recursive = Nothing
      End If
    End Sub
    ''' <summary>
    ''' Grip overrides are released before the remote params are dropped. The list is emptied and
    ''' set to Nothing.
    ''' </summary>
    Public Sub DestroyInputParamCache()
      If params_input Is Nothing Then Exit Sub

      ' Each remote wrapper gives back its grip overrides before the list is dropped, so the
      ' wrappers leave nothing behind on the canvas attributes.
      For Each PRM As EH_RemoteParam In params_input
        PRM.ReleaseGripOverrides()
      Next
      params_input.Clear()
      params_input = Nothing
    End Sub
    Public Sub DestroyOutputParamCache()
      If params_output Is Nothing Then Exit Sub

      ' Same release step as for inputs, applied to the output wrappers.
      For Each PRM As EH_RemoteParam In params_output
        PRM.ReleaseGripOverrides()
      Next
      params_output.Clear()
      params_output = Nothing
    End Sub


    ''' <summary>
    ''' Content is rebuilt before the recursive cache, because the recursive walk reads
    ''' ClusterAttributes and ClusterObjects.
    ''' </summary>
    Public Sub RebuildAllInstanceCaches()
      RebuildContentInstanceCaches()
      RebuildRecursiveGuidCache()
      RebuildInputParamCache()
      RebuildOutputParamCache()
    End Sub
    ''' <summary>
    ''' WARNING - May break model.
    ''' 
    ''' Caches all active objects inside this cluster based on their instance GUID's. 
    ''' This process may damage the model not due to bugs but by design. For instance, 
    ''' if the model is damaged, an object may not exist, or the object UUID may now 
    ''' point to an object outside the definition (an imported model). In such a case
    ''' it is best to catch all error messages and present it to the end user.
    ''' </summary>
    ''' <param name="bFailures">List of String into which error messages should be cached.</param>
    ''' <remarks>
    ''' <b>When to use:</b> This method is called from the principal accessor 
    ''' <see cref="ClusterObjects">ClusterObjects</see> if the instance cache has not already been 
    ''' constructed. In automated systems with document corruption protection, it makes sense to 
    ''' first call RebuildContentCache and then check output message count. If not all objects could 
    ''' be catched, the model is broken and corruption sensors should come into effect.
    ''' 
    ''' <b>Performance considerations:</b> O(n)*C where n is the number of top level instance references 
    ''' and C is a small, constant multiplier.
    ''' </remarks>
    Protected Function RebuildContentInstanceCaches(Optional ByVal bFailures As List(Of String) = Nothing) As Boolean
      ' Existing caches are destroyed first. This also removes the old event handlers, and the
      ' recursive cache is dropped because it is derived from this content.
      DestroyContentInstanceCaches()
      DestroyRecursiveGuidCache()

      cache_obj_content = New List(Of IEH_DefinitionObject)
      cache_att_content = New List(Of IEH_Attributes)
      Dim iSuccess As Boolean = True

      ' Each GUID is resolved through the definition. Example: with 3 GUIDs of which one is
      ' missing, two objects are cached, the result is False, and bFailures, if given, gets one
      ' message.
      For Each GID As Guid In m_id_content
        Dim iObj As IEH_DefinitionObject = Me.Definition.FindObject(GID, True)
        If iObj Is Nothing Then
          iSuccess = False
          If bFailures IsNot Nothing Then
            bFailures.Add(String.Format("Object with id: [{0}] could not be found in the local definition", GID))
          End If
        Else
          cache_obj_content.Add(iObj)
          ' Adds the object's whole attribute tree, not only its root attribute, so nested
          ' attributes are also referenced and watched.
          iObj.Attributes.AppendToAttributeTree(cache_att_content)
        End If
      Next

      ' Every cached attribute is marked as referenced by this cluster. CaptureObject later uses
      ' that mark to refuse objects that already belong to a cluster.
      For Each iAttrib As IEH_Attributes In cache_att_content
        iAttrib.Reference(Me)
      Next
      AddAllEventHandlers()

      Return iSuccess
    End Function
    ''' <summary>
    ''' Returns False when the recursive content is empty, including a cluster whose GUIDs all
    ''' failed to resolve.
    ''' </summary>
    Protected Function RebuildRecursiveGuidCache() As Boolean
      DestroyRecursiveGuidCache()

      ' Filled into a local list, because the walk below may trigger a lazy content rebuild. That
      ' rebuild destroys cache_id_recursive, so the result is only assigned after the walk and
      ' after one last destroy.
      Dim iCache As New SortedList(Of Guid, IEH_Attributes)
      RebuildRecursiveGuidCache_Recurse(iCache)

      DestroyRecursiveGuidCache()
      cache_id_recursive = iCache
      Return cache_id_recursive.Count > 0
    End Function
    ''' <summary>
    ''' Adds this cluster's attributes, then recurses into each contained cluster with the same
    ''' list. Nested content therefore appears in every enclosing cluster's recursive cache.
    ''' </summary>
    Private Sub RebuildRecursiveGuidCache_Recurse(ByVal cache As SortedList(Of Guid, IEH_Attributes))
      For Each ATT As IEH_Attributes In ClusterAttributes
        Dim uuid As Guid = ATT.InstanceGuid
        ' SortedList.Add throws on a duplicate key. The assertion states the rule that a GUID
        ' belongs to only one attribute in the whole tree.
        ASSERT_Util.ASSERT(Not cache.ContainsKey(uuid), "Recursive GUID cache already contains a similar ID")

        cache.Add(uuid, ATT)
      Next

      For Each OBJ As IEH_DefinitionObject In ClusterObjects
        ' Only nested clusters contribute further levels; other objects were already covered
        ' through ClusterAttributes.
        If Not TypeOf OBJ Is EH_ClusterObject Then Continue For

        Dim CLU As EH_ClusterObject = DirectCast(OBJ, EH_ClusterObject)
        CLU.RebuildRecursiveGuidCache_Recurse(cache)
      Next
    End Sub

    ''' <summary>
    ''' Expects every input GUID to resolve to a parameter that is not of output kind. Each one
    ''' becomes a remote parameter flagged as input, with attributes linked to the cluster's
    ''' attributes.
    ''' </summary>
    Protected Sub RebuildInputParamCache()
      DestroyInputParamCache()
      params_input = New List(Of EH_RemoteParam)
      For Each GID As Guid In params_input_id

        Dim IParam As IEH_Param = Me.Definition.FindParameter(GID)
        ASSERT_Util.ASSERT(IParam IsNot Nothing, "Parameter reference cannot be established")
        ASSERT_Util.ASSERT(IParam.Kind(False) <> EH_ParamKind.Output, "Remote parameter reference is not valid for output parameter")

        Dim iRem_Param As New EH_RemoteParam(IParam, True)
        iRem_Param.Attributes = New EH_LinkedParamAttributes(iRem_Param, Me.Attributes)
        params_input.Add(iRem_Param)
      Next

      ' The cluster's display is expired because its set of visible input grips may have changed.
      Me.Attributes.OnDisplayExpired()
    End Sub
    ''' <summary>
    ''' Mirror of RebuildInputParamCache. Each output GUID must resolve to a parameter that is not
    ''' of input kind, and its wrapper gets False as its flag.
    ''' </summary>
    Protected Sub RebuildOutputParamCache()
      DestroyOutputParamCache()
      params_output = New List(Of EH_RemoteParam)
      For Each GID As Guid In params_output_id

        Dim IParam As IEH_Param = Me.Definition.FindParameter(GID)
        ASSERT_Util.ASSERT(IParam IsNot Nothing, "Parameter reference cannot be established")
        ASSERT_Util.ASSERT(IParam.Kind(False) <> EH_ParamKind.Input, "Remote parameter reference is not valid for output parameter")

        Dim iRem_Param As New EH_RemoteParam(IParam, False)
        iRem_Param.Attributes = New EH_LinkedParamAttributes(iRem_Param, Me.Attributes)
        params_output.Add(iRem_Param)
      Next

      ' The cluster's display is expired so that the rebuilt output grips are drawn.
      Me.Attributes.OnDisplayExpired()
    End Sub

    ''' <summary>
    ''' Removing first keeps each owner subscribed at most once per attribute when this method is
    ''' called repeatedly.
    ''' </summary>
    Protected Sub AddAllEventHandlers()
      RemoveAllEventHandlers()
      If cache_att_content IsNot Nothing Then
        For Each ATT As IEH_Attributes In cache_att_content
          AddHandler ATT.Owner.ObjectChanged, AddressOf ClusterAttributeChanged
        Next
      End If
    End Sub
    Protected Sub RemoveAllEventHandlers()
      If cache_att_content IsNot Nothing Then
        For Each ATT As IEH_Attributes In cache_att_content
          RemoveHandler ATT.Owner.ObjectChanged, AddressOf ClusterAttributeChanged
        Next
      End If
    End Sub

#End Region


#Region " Cluster content "
    ''' <summary>
    ''' Any change reported by a contained object's owner makes the cluster lay out again, so its
    ''' box and grips follow the content.
    ''' </summary>
    Protected Sub ClusterAttributeChanged(ByVal sender As IEH_DefinitionObject, _
                                          ByVal source As IEH_DefinitionObject, _
                                          ByVal type As EH_ObjectEventType)
      Attributes.PerformLayout()
    End Sub

    ''' <summary>
    ''' Returns the live list, so callers that edit it bypass the cache invalidation done by
    ''' CaptureObject and ReleaseObject.
    ''' </summary>
    Public ReadOnly Property ContentGUIDs() As List(Of Guid)
      Get
        Return m_id_content
      End Get
    End Property
    Public ReadOnly Property InputParamGUIDs() As List(Of Guid)
      Get
        Return params_input_id
      End Get
    End Property
    Public ReadOnly Property OutputParamGUIDs() As List(Of Guid)
      Get
        Return params_output_id
      End Get
    End Property

    ''' <summary>
    ''' A lazy accessor. A Nothing cache triggers a full content rebuild; failures are ignored here,
    ''' so the list may hold fewer objects than ContentGUIDs.
    ''' </summary>
    Public ReadOnly Property ClusterObjects() As List(Of IEH_DefinitionObject)
      Get
        If cache_obj_content Is Nothing Then
          RebuildContentInstanceCaches()
        End If
        Return cache_obj_content
      End Get
    End Property
    ''' <summary>
    ''' Shares its rebuild with ClusterObjects. Reading either property fills both caches and
    ''' attaches the event handlers.
    ''' </summary>
    Public ReadOnly Property ClusterAttributes() As List(Of IEH_Attributes)
      Get
        If cache_att_content Is Nothing Then
          RebuildContentInstanceCaches()
        End If
        Return cache_att_content
      End Get
    End Property
    ''' <summary>
    ''' Triggers the recursive rebuild, which in turn may rebuild the content caches of this cluster
    ''' and of every nested cluster.
    ''' </summary>
    Public ReadOnly Property ClusterRecursiveGUIDs() As SortedList(Of Guid, IEH_Attributes)
      Get
        If cache_id_recursive Is Nothing Then
          RebuildRecursiveGuidCache()
        End If
        Return cache_id_recursive
      End Get
    End Property

    ''' <summary>
    ''' Builds the remote input wrappers on first access. The rebuild asserts that each stored GUID
    ''' still resolves.
    ''' </summary>
    Public ReadOnly Property InputParams() As List(Of EH_RemoteParam)
      Get
        If params_input Is Nothing Then
          RebuildInputParamCache()
        End If
        Return params_input
      End Get
    End Property
    Public ReadOnly Property OutputParams() As List(Of EH_RemoteParam)
      Get
        If params_output Is Nothing Then
          RebuildOutputParamCache()
        End If
        Return params_output
      End Get
    End Property

    ''' <summary>
    ''' Replaces only the first occurrence in each GUID list. Only the recursive cache is dropped,
    ''' because it is keyed by GUID while the other caches hold object references.
    ''' </summary>
    Public Sub OnUUIDChanged(ByVal old_id As Guid, ByVal new_id As Guid)
      Dim IDX As Integer = 0
      IDX = m_id_content.IndexOf(old_id) : If IDX >= 0 Then m_id_content(IDX) = new_id
      IDX = params_input_id.IndexOf(old_id) : If IDX >= 0 Then params_input_id(IDX) = new_id
      IDX = params_output_id.IndexOf(old_id) : If IDX >= 0 Then params_output_id(IDX) = new_id

      DestroyRecursiveGuidCache()
    End Sub

    ''' <summary>
    ''' True only when there is content, both caches exist and are non-empty, and every content GUID
    ''' resolved. Example: 3 GUIDs with 2 cached objects gives False.
    ''' </summary>
    Public ReadOnly Property IsInstanceCacheValid() As Boolean
      Get
        If m_id_content.Count = 0 Then Return False

        If (cache_obj_content Is Nothing) Then Return False
        If (cache_att_content Is Nothing) Then Return False
        If cache_obj_content.Count = 0 Then Return False
        If cache_obj_content.Count <> m_id_content.Count Then Return False

        If cache_att_content.Count = 0 Then Return False

        Return True
      End Get
    End Property
#End Region

#Region " Capture / Release objects  "
    ''' <summary>
    ''' Refuses Nothing, duplicates, and objects whose attributes are already referenced, for
    ''' example by another cluster. Caches are only invalidated here; the next rebuild references
    ''' the new object to this cluster.
    ''' </summary>
    Public Function CaptureObject(ByVal iObject As IEH_DefinitionObject) As Boolean
      If iObject Is Nothing Then Return False 'Null reference.
      If m_id_content.Contains(iObject.InstanceGuid) Then Return False 'Already captured.
      If iObject.Attributes.Referenced Then Return False 'Can only capture objects once.

      m_id_content.Add(iObject.InstanceGuid)
      DestroyContentInstanceCaches()
      DestroyRecursiveGuidCache()
      Return True
    End Function
    ''' <summary>
    ''' Returns False for Nothing or for an object not in the direct content. Otherwise it removes
    ''' the object's GUID and detaches its attribute tree.
    ''' </summary>
    Public Function ReleaseObject(ByVal iObject As IEH_DefinitionObject) As Boolean
      If iObject Is Nothing Then Return False 'Null reference.
      If m_id_content.Contains(iObject.InstanceGuid) = False Then Return False 'Not part of cluster

      m_id_content.Remove(iObject.InstanceGuid)

      Dim AList As New List(Of IEH_Attributes)
      iObject.Attributes.AppendToAttributeTree(AList)
      For Each ATT As IEH_Attributes In AList

        ' A released parameter loses its cluster exposure, so it no longer shows as a cluster
        ' input or output.
        If TypeOf ATT.Owner Is IEH_Param Then
          Dim iParam As IEH_Param = DirectCast(ATT.Owner, IEH_Param)
          iParam.Exposure = EH_ParamExposure.none
        End If
        ' Clearing the reference makes the object capturable again, and expiring its display
        ' redraws it as a free object.
        ATT.Reference(Nothing)
        ATT.OnDisplayExpired()
      Next

      ' Content and recursive caches are rebuilt on demand without the released object. The
      ' parameter GUID lists are left as they are until a Repair call.
      DestroyContentInstanceCaches()
      DestroyRecursiveGuidCache()
      Return True
    End Function
    Public Function ReleaseAllObjects() As Boolean
      ' Reading ClusterAttributes can rebuild the cache first, which references every resolvable
      ' attribute to this cluster before it is released.
      Dim iAllAttributes As List(Of IEH_Attributes) = ClusterAttributes
      For Each ATT As IEH_Attributes In iAllAttributes

        'ENsure that we're only affecting this cluster's properties.
        If ATT.ReferenceOwner IsNot Me Then
          Continue For
        End If

        If TypeOf ATT.Owner Is IEH_Param Then
          Dim iParam As IEH_Param = DirectCast(ATT.Owner, IEH_Param)
          iParam.Exposure = EH_ParamExposure.none
        End If

        ATT.Reference(Nothing)
        ' Grip overrides are released per attribute here, and the remote parameters release theirs
        ' in DestroyAllInstanceCaches.
        ATT.ReleaseGripOverrides()
        ATT.OnDisplayExpired()
      Next
      ' Caches are dropped before the GUID lists are cleared, so the later rebuilds find an empty
      ' cluster. The method always returns True.
      DestroyAllInstanceCaches()

      m_id_content.Clear()
      params_input_id.Clear()
      params_output_id.Clear()

      Return True
    End Function
#End Region

#Region "Input / Output params"
    Protected Sub TrimInvalidInputParams()
      'How will we determine if input ids need to be discarded?
      '* If the current id is not inside the recursive guid cache, it is irrelevant

      Dim iRecursiveGuids As SortedList(Of Guid, IEH_Attributes) = ClusterRecursiveGUIDs
      ' Kept GUIDs are collected into a new list, so params_input_id keeps its original order
      ' minus the discarded entries.
      Dim iNewInputIDs As New List(Of Guid)

      For Each InputParamID As Guid In params_input_id
        If iRecursiveGuids.ContainsKey(InputParamID) = False Then Continue For
        Dim IParam As IEH_Param = Me.Definition.FindParameter(InputParamID)
        If IParam Is Nothing Then Continue For
        ' Only parameters referenced directly by this cluster qualify. Parameters inside a nested
        ' cluster are in the recursive cache but belong to that cluster.
        If IParam.Attributes.ReferenceOwner IsNot Me Then Continue For

        ' An already exposed parameter is kept as is. Otherwise it is kept and exposed only if one
        ' of its sources lies outside the recursive content. Example: sources A inside and B
        ' outside expose it; a parameter with no sources is dropped.
        If IParam.ExposeInput Then
          iNewInputIDs.Add(InputParamID) : Continue For
        Else
          For Each S As IEH_Param In IParam.Sources
            If iRecursiveGuids.ContainsKey(S.InstanceGuid) = False Then
              IParam.ExposeInput = True
              iNewInputIDs.Add(InputParamID) : Exit For
            End If
          Next
        End If
      Next

      'Simply change it, this is what happens in GH too.
      'Perform-Layout will be issued on attribute change.
      'We don't need to call it here.
      params_input_id.Clear()
      params_input_id.AddRange(iNewInputIDs)
      ' The wrappers are rebuilt lazily from the trimmed GUID list.
      DestroyInputParamCache()
    End Sub
    ''' <summary>
    ''' Scans every recursive GUID not yet listed. Keys that are not parameters fail FindParameter
    ''' and are skipped, as are output-kind parameters and parameters of nested clusters.
    ''' </summary>
    Protected Sub CollectMissingInputParams()
      Dim iRecursiveGuids As SortedList(Of Guid, IEH_Attributes) = ClusterRecursiveGUIDs

      For Each InputParamID As Guid In iRecursiveGuids.Keys
        If params_input_id.Contains(InputParamID) Then Continue For

        Dim IParam As IEH_Param = Me.Definition.FindParameter(InputParamID)
        If IParam Is Nothing Then Continue For
        If IParam.Attributes.ReferenceOwner IsNot Me Then Continue For
        If IParam.Kind(False) = EH_ParamKind.Output Then Continue For

        If IParam.ExposeInput Then
          params_input_id.Add(InputParamID) : Continue For
        Else
          ' An input is added when at least one source lies outside the recursive content. New
          ' GUIDs are appended in the sorted key order of the recursive cache.
          For Each S As IEH_Param In IParam.Sources
            If iRecursiveGuids.ContainsKey(S.InstanceGuid) = False Then
              IParam.ExposeInput = True
              params_input_id.Add(InputParamID) : Exit For
            End If
          Next
        End If
      Next

      'Perform-Layout will be issued on attribute change.
      'We don't need to call it here.
      DestroyInputParamCache()
    End Sub

    ''' <summary>
    ''' Output counterpart of TrimInvalidInputParams: recipients take the place of sources, and
    ''' ExposeOutput takes the place of ExposeInput.
    ''' </summary>
    Protected Sub TrimInvalidOutputParams()
      'How will we determine if output ids need to be discarded?
      '* If the current id is not inside the recursive guid cache, it is irrelevant

      Dim iRecursiveGuids As SortedList(Of Guid, IEH_Attributes) = ClusterRecursiveGUIDs
      Dim iNewOutputIDs As New List(Of Guid)

      For Each OutputParamID As Guid In params_output_id
        If iRecursiveGuids.ContainsKey(OutputParamID) = False Then Continue For
        Dim IParam As IEH_Param = Me.Definition.FindParameter(OutputParamID)
        If IParam Is Nothing Then Continue For
        If IParam.Attributes.ReferenceOwner IsNot Me Then Continue For

        If IParam.ExposeOutput Then
          iNewOutputIDs.Add(OutputParamID) : Continue For
        Else
          ' The parameter is kept and exposed as soon as one recipient lies outside the recursive
          ' content.
          For Each R As IEH_Param In IParam.Recipients
            If iRecursiveGuids.ContainsKey(R.InstanceGuid) = False Then
              IParam.ExposeOutput = True
              iNewOutputIDs.Add(OutputParamID) : Exit For
            End If
          Next
        End If
      Next

      'Simply change it, this is what happens in GH too.
      'Perform-Layout will be issued on attribute change.
      'We don't need to call it here.
      params_output_id.Clear()
      params_output_id.AddRange(iNewOutputIDs)
      ' Invalidates the output wrappers so that they follow the trimmed list.
      DestroyOutputParamCache()
    End Sub
    ''' <summary>
    ''' Adds every directly owned parameter that is not of input kind and is either already exposed
    ''' as output or feeds some recipient outside the recursive content.
    ''' </summary>
    Protected Sub CollectMissingOutputParams()
      Dim iRecursiveGuids As SortedList(Of Guid, IEH_Attributes) = ClusterRecursiveGUIDs

      For Each OutputParamID As Guid In iRecursiveGuids.Keys
        If params_output_id.Contains(OutputParamID) Then Continue For

        Dim IParam As IEH_Param = Me.Definition.FindParameter(OutputParamID)
        If IParam Is Nothing Then Continue For
        If IParam.Attributes.ReferenceOwner IsNot Me Then Continue For
        If IParam.Kind(False) = EH_ParamKind.Input Then Continue For

        If IParam.ExposeOutput Then
          params_output_id.Add(OutputParamID) : Continue For
        Else
          For Each R As IEH_Param In IParam.Recipients
            If iRecursiveGuids.ContainsKey(R.InstanceGuid) = False Then
              IParam.ExposeOutput = True
              params_output_id.Add(OutputParamID) : Exit For
            End If
          Next
        End If
      Next

      'Perform-Layout will be issued on attribute change.
      'We don't need to call it here.
      DestroyOutputParamCache()
    End Sub

    ''' <summary>
    ''' Trim runs before collect. Surviving inputs keep their order, and newly found ones are
    ''' appended after them, so the result has no duplicates.
    ''' </summary>
    Public Sub RepairInputParams()
      TrimInvalidInputParams()
      CollectMissingInputParams()
    End Sub
    Public Sub RepairOutputParams()
      TrimInvalidOutputParams()
      CollectMissingOutputParams()
    End Sub
    ''' <summary>
    ''' Inputs and outputs are independent; each ends by destroying its own wrapper cache.
    ''' </summary>
    Public Sub RepairAllParams()
      RepairInputParams()
      RepairOutputParams()
    End Sub
#End Region

#Region " Misc functions  "
    Public Sub CenterClusterBox()
      ' The cast requires the attributes to be EH_ClusterAttributes, as created by
      ' CreateStandAloneAttributes.
      DirectCast(Me.Attributes, EH_ClusterAttributes).CenterClusterBox()
    End Sub
#End Region

#Region "IH (Help) "
    ''' <summary>
    ''' Builds the help page from a fixed description and three remarks; the first explains cluster
    ''' comments, the other two are shown as red warnings.
    ''' </summary>
    Protected Friend Overrides Function HtmlHelp_Source() As String
      Dim HTML As New EH_HtmlFormatter(Me, "Cluster Object", _
        "A cluster object contains any number of objects on the canvas and " & _
        "groups them under a single item. All the parameters in all " & _
        "contained objects that are connected to non-contained objects are " & _
        "automatically included in the cluster UI.")
      HTML.ContactURI = "contact@developer.example"

      HTML.AddRemark("Cluster objects can have comments associated with them. This allows you to add information about the contents of the cluster without having to explode it. You can set these cluster comments through the menu or by double clicking the Cluster object. Comments will be visible in the tooltip of the Cluster.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)
      HTML.AddRemark("Cluster objects are new and still lack rigorous testing. Do not use them without making backups of files without clusters!", EH_HtmlFormatterPalette.Red, EH_HtmlFormatterPalette.White)
      HTML.AddRemark("Cluster objects are feature incomplete at present, they are merely proof-of-concepts for the time being.", EH_HtmlFormatterPalette.Red, EH_HtmlFormatterPalette.White)

      Return HTML.HtmlFormat()
    End Function
#End Region

#Region "Mouse input"
    Public Overrides Sub Menu_AppendDerivedItems(ByVal iMenu As ToolStripDropDown)
      Menu_AppendGenericMenuItem(iMenu, "Edit Comments...", AddressOf Menu_EditCommentsClick, Edit_Notes, Nothing, True, False)
    End Sub
    ''' <summary>
    ''' Opens a modal editor with the current comments. Only an OK result stores the text and
    ''' redraws the canvas, and the form is disposed in either case.
    ''' </summary>
    Private Sub Menu_EditCommentsClick(ByVal sender As Object, ByVal e As EventArgs)
      Dim iForm As New EH_NotesEditor
      iForm.txtNotes.Text = Comments
      iForm.Text = "Cluster comments"
      EH_FormPlacementUtil.CenterFormOnCursor(iForm, True)

      Dim rc As DialogResult = iForm.ShowDialog
      If rc = Windows.Forms.DialogResult.OK Then
        Comments = iForm.txtNotes.Text
        Me.Attributes.OnDisplayExpired()
        EH_InstanceServer.RegenCanvas()
      End If
      iForm.Dispose()
    End Sub
    Private Sub Menu_ExpandClick(ByVal sender As Object, ByVal e As EventArgs)
      Dim iCA As EH_ClusterAttributes = DirectCast(Me.Attributes, EH_ClusterAttributes)
      ' Toggles the collapsed flag of the cluster attributes, then redraws both the object and the
      ' canvas.
      iCA.Collapsed = Not iCA.Collapsed
      Me.Attributes.OnDisplayExpired()
      EH_InstanceServer.RegenCanvas()
    End Sub

    Public Overrides Function RespondToMouseDoubleClick(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      ' Only a left double-click opens the comment editor; other buttons are left for other
      ' handlers.
      If e.Button <> MouseButtons.Left Then Return EH_ObjectResponse.Ignore
      Menu_EditCommentsClick(sender, New EventArgs)
      Return EH_ObjectResponse.HandledButNoCaptureRequired
    End Function
    Public Overrides Function RespondToMouseDown(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      Select Case e.Button
        Case MouseButtons.Left

          ' A cluster that is itself inside another cluster does not start resizing here.
          If Me.Attributes.Referenced Then
            Return EH_ObjectResponse.Ignore
          End If

          ' Builds the border regions around the object box with a width of 6. A press inside one
          ' of them starts a resize and captures the mouse, so later moves come back to this
          ' object.
          Dim BList As List(Of EH_BorderComponent) = EH_BorderComponent.CreateBorderComponents(Attributes.ObjectBox, 6, -0)
          For Each B As EH_BorderComponent In BList

            If B.Region.Contains(e.CanvasLocation) Then
              m_Size_Border = New EH_ResizeBorderComponent(B)
              m_Size_Border.Size_Start(Attributes.ObjectBox, e.CanvasLocation, New Size(20, 20))
              Return EH_ObjectResponse.Capture
            End If
          Next

      End Select
      Return EH_ObjectResponse.Ignore
    End Function
    Public Overrides Function RespondToMouseUp(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      ' Ends a resize by dropping the border state and releasing the mouse capture.
      If m_Size_Border IsNot Nothing Then
        m_Size_Border = Nothing
        Return EH_ObjectResponse.Release
      End If
    End Function
    Public Overrides Function RespondToMouseMove(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      If Me.Attributes.Referenced Then Return EH_ObjectResponse.Ignore

      Select Case e.Button
        ' With no button pressed, hovering only sets the resize cursor of the border under the
        ' pointer. A region whose index is None is reported as ignored.
        Case MouseButtons.None
          Dim BList As List(Of EH_BorderComponent) = EH_BorderComponent.CreateBorderComponents(Attributes.ObjectBox, 6, +0)
          For Each B As EH_BorderComponent In BList
            If B.Region.Contains(e.CanvasLocation) Then
              sender.Cursor = B.Size_Cursor
              If B.Index = EH_BorderIndex.None Then
                Return EH_ObjectResponse.Ignore
              Else
                Return EH_ObjectResponse.HandledButNoCaptureRequired
              End If
            End If
          Next
          Return EH_ObjectResponse.Ignore

        Case MouseButtons.Left
          If m_Size_Border IsNot Nothing Then
            ' While dragging, the resize helper computes the new rectangle from the pointer. Both
            ' the box and the pivot follow it, with the pivot at the box's top-left corner.
            Dim Po As RectangleF = m_Size_Border.Size_Solve(e.CanvasLocation)
            Me.Attributes.ObjectBox = Po
            Me.Attributes.Pivot = Po.Location
            sender.Regen()
            Return EH_ObjectResponse.Ignore
          End If

      End Select
    End Function
#End Region

    ''' <summary>
    ''' The cluster depends on a source whenever any of its remote input parameters does. Reading
    ''' InputParams may rebuild the wrappers first.
    ''' </summary>
    Public Overrides Function DependsOn(ByVal PotentialSource As IEH_ActiveObject) As Boolean
      For Each PRM As EH_RemoteParam In InputParams
        If PRM.DependsOn(PotentialSource) Then Return True
      Next
      Return False
    End Function
    Public Overrides ReadOnly Property IsDataProvider() As Boolean
      Get
        Return False
      End Get
    End Property

#Region " Read and Write "
    ''' <summary>
    ''' Field order after the base data: a tag string, the GUID count, each GUID, then the comments.
    ''' Read_WRM consumes exactly this order. Example: two members give the tag, 2, g1, g2,
    ''' comments.
    ''' </summary>
    Public Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean
      Dim ok As Boolean = MyBase.Write_WRM(iWriter)

      'Cluster Content
      iWriter.WriteString("Content_UUIDs")
      iWriter.WriteInt32(m_id_content.Count)
      For Each ID As Guid In m_id_content
        iWriter.WriteGuid(ID)
      Next

      'Cluster comments
      iWriter.WriteString(Me.Comments)

      Return ok
    End Function
    Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean
      Dim ok As Boolean = MyBase.Read_WRM(iReader)

      ' Every cache and all three GUID lists are reset. The archive carries only content GUIDs, so
      ' the input and output GUID lists stay empty after a read.
      DestroyContentInstanceCaches()
      DestroyRecursiveGuidCache()
      DestroyInputParamCache()
      DestroyOutputParamCache()
      m_id_content.Clear()
      params_input_id.Clear()
      params_output_id.Clear()

      'Read Cluster content
      If iReader.ReadString = "Content_UUIDs" Then
        Dim cCLU As Integer = iReader.ReadInt32
        ' Loops from 1 to the count, so a count of zero or less reads no GUIDs.
        For iCLU As Integer = 1 To cCLU
          m_id_content.Add(iReader.ReadGUID())
        Next
        Me.Comments = iReader.ReadString
      Else
        iReader.Archive.AddMessage("Cluster chunk has corrupted object UUID lists", EH_ArchiveMessageLevel.Error)
        Return False
      End If

      Return ok
    End Function
    ''' <summary>
    ''' Writes the comments as a string item, then a ClusterContent chunk with Count and indexed
    ''' ContentID entries. Read expects these same names.
    ''' </summary>
    Public Overrides Function Write(ByVal writer As GH_IWriter) As Boolean
      Dim ok As Boolean = MyBase.Write(writer)

      'Cluster Comments
      writer.SetString("ClusterComments", Comments)

      Dim cnt As GH_IWriter = writer.CreateChunk("ClusterContent")
      cnt.SetInt32("Count", m_id_content.Count)
      For i As Int32 = 0 To m_id_content.Count - 1
        cnt.SetGuid("ContentID", i, m_id_content(i))
      Next

      Return ok
    End Function
    Public Overrides Function Read(ByVal reader As GH_IReader) As Boolean
      Dim ok As Boolean = MyBase.Read(reader)

      ' Resets like Read_WRM, so input and output parameter GUIDs must be rebuilt later from the
      ' restored content.
      DestroyContentInstanceCaches()
      DestroyRecursiveGuidCache()
      DestroyInputParamCache()
      DestroyOutputParamCache()

      m_id_content.Clear()
      params_input_id.Clear()
      params_output_id.Clear()

      'Cluster comments
      Comments = reader.GetString("ClusterComments")

      Dim iCKids As GH_IReader = reader.FindChunk("ClusterContent")
      ' Without the content chunk the cluster stays empty and the read fails, although the
      ' comments have already been restored.
      If iCKids Is Nothing Then
        reader.AddMessage("Cluster content chunk is missing, this archive is corrupt", GH_IO.Serialization.GH_Message_Type.error)
        Return False
      End If

      Dim cnt As Int32 = iCKids.GetInt32("Count")
      ' Indices run from 0 to Count - 1, matching the indexed ContentID items written by Write.
      For i As Int32 = 0 To cnt - 1
        Dim ID As Guid = iCKids.GetGuid("ContentID", i)
        m_id_content.Add(ID)
      Next

      Return ok
    End Function
#End Region

  End Class
End Namespace
