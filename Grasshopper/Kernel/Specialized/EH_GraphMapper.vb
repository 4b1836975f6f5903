Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Graphs
Imports Grasshopper.Plugin
Imports GH_IO.Serialization

Namespace Kernel.Specialized

  ''' <summary>
  ''' Floating parameter that maps every incoming number through a graph. The graph sits in an
  ''' EH_GraphContainer, whose x and y domains scale the input and the output; its grips are dragged
  ''' on the canvas. Without a graph the numbers pass through unchanged.
  ''' </summary>
  Public Class EH_GraphMapper
    Inherits EH_Param(Of EH_Number)

    ''' <summary>
    ''' Because the field is WithEvents, m_container_GraphChanged follows whatever container is
    ''' assigned: a new container is hooked up and Nothing unhooks it.
    ''' </summary>
    Protected WithEvents m_container As EH_GraphContainer = Nothing

#Region "Constructor"

    Public Sub New()
      MyBase.New(New EH_InstanceDescription("Graph Mapper", "Graph", "Represents a numeric mapping function", "Params", "Special"), False)
    End Sub

#End Region

    Public Overrides Function CreateStandAloneAttributes() As Boolean
      ' Attributes are created only once per instance.
      ASSERT(Attributes Is Nothing, "Attributes already exist")
      Attributes = New EH_GraphMapperAttributes(Me)
      Return True
    End Function

#Region "Graph"

    ''' <summary>
    ''' The mapping graph, or Nothing. Setting a graph keeps the container and its domains.
    ''' </summary>
    Public Property Graph() As IEH_Graph
      Get
        ' Without a container there is no graph, even though the container type itself can hold
        ' Nothing.
        If m_container Is Nothing Then Return Nothing
        Return m_container.Graph
      End Get
      Set(ByVal value As IEH_Graph)
        ' Clearing the graph discards the whole container with its domains; a later graph then
        ' gets a fresh container.
        If value Is Nothing Then
          m_container = Nothing
        ElseIf m_container Is Nothing Then
          ' Goes through Container rather than the field, so the new container's region is set to
          ' the object box.
          Container = New EH_GraphContainer(value)
        Else
          ' Only the graph is swapped, so the existing x and y domains stay as they are.
          m_container.Graph = value
        End If
        ' Layout is redone after every change, including a change to Nothing.
        If Attributes IsNot Nothing Then Attributes.PerformLayout()
      End Set
    End Property

    ''' <summary>
    ''' The container of the graph; its region is the object box of the attributes.
    ''' </summary>
    Public Property Container() As EH_GraphContainer
      Get
        Return m_container
      End Get
      Set(ByVal value As EH_GraphContainer)
        m_container = value
        ' The region is taken from the object box only when attributes already exist; a container
        ' assigned before that keeps the region it had.
        If m_container IsNot Nothing AndAlso Attributes IsNot Nothing Then m_container.Region = Attributes.ObjectBox
      End Set
    End Property

    ''' <summary>
    ''' bIntermediate marks a change made while a grip is still being dragged.
    ''' </summary>
    Private Sub m_container_GraphChanged(ByVal sender As EH_GraphContainer, ByVal bIntermediate As Boolean) Handles m_container.GraphChanged
      If Attributes IsNot Nothing Then Attributes.OnDisplayExpired()
      ' The solution expires on every change, including intermediate ones, so the output follows
      ' the drag.
      OnSolutionExpired(True)
      ' The canvas is redrawn here only when the definition does not respond to Grasshopper events
      ' itself.
      If (Definition IsNot Nothing) AndAlso (Definition.RespondToGrasshopperEvents = False) Then EH_InstanceServer.RegenCanvas()
      ' The object-changed event fires only for the final change of a drag, not for each
      ' intermediate step.
      If Not bIntermediate Then OnObjectChanged_Direct(EH_ObjectEventType.user_solution)
    End Sub

#End Region

#Region "Volatile Data Collection"

    ''' <summary>
    ''' Maps the collected numbers through the graph; a number the graph cannot map is dropped with
    ''' an error.
    ''' </summary>
    Protected Overrides Sub OnVolatileDataCollected()
      ' Without a graph the collected numbers stay exactly as they were.
      If m_container Is Nothing OrElse m_container.Graph Is Nothing Then Return

      ' The capacity is the input count; the result can be shorter, because items are dropped.
      Dim mapped As New List(Of EH_Number)(m_VolatileData.Count)
      For Each num As EH_Number In m_VolatileData
        ' Null items are dropped with no message, unlike numbers that cannot be mapped.
        If num Is Nothing Then Continue For
        Dim y As Double = m_container.TryValueAt(num.Value)
        ' TryValueAt reports failure as NaN; an input of 3 that maps to NaN adds the error "3
        ' could not be mapped" and no output item.
        If Double.IsNaN(y) Then
          AddRuntimeMessage(EH_RuntimeMessageLevel.Error, String.Format("{0} could not be mapped", num.Value))
          Continue For
        End If
        mapped.Add(New EH_Number(y))
      Next
      ' The list is replaced only after the loop, so it is never changed while it is being
      ' enumerated.
      m_VolatileData.Clear()
      m_VolatileData.AddRange(mapped)
    End Sub

#End Region

#Region "Essential properties"

    Public Overrides ReadOnly Property Kind(Optional ByVal bForceRecompute As Boolean = False) As EH_ParamKind
      Get
        ' Always Floating, whatever bForceRecompute is.
        Return EH_ParamKind.Floating
      End Get
    End Property

#End Region

#Region "Interactive"

    ''' <summary>
    ''' Mouse events over the graph go to the container, which drags the grips.
    ''' </summary>
    Public Overrides Function RespondToMouseDown(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      ' Without a graph the mapper does not take mouse events.
      If m_container Is Nothing OrElse m_container.Graph Is Nothing Then Return EH_ObjectResponse.Ignore
      Return m_container.RespondToMouseDown(sender, e)
    End Function

    Public Overrides Function RespondToMouseMove(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      If m_container Is Nothing OrElse m_container.Graph Is Nothing Then Return EH_ObjectResponse.Ignore
      Return m_container.RespondToMouseMove(sender, e)
    End Function

    Public Overrides Function RespondToMouseUp(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      If m_container Is Nothing OrElse m_container.Graph Is Nothing Then Return EH_ObjectResponse.Ignore
      Return m_container.RespondToMouseUp(sender, e)
    End Function

    Public Overrides Function RespondToMouseDoubleClick(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      ' Only a left double-click opens the editor.
      If e.Button <> MouseButtons.Left Then Return EH_ObjectResponse.Ignore
      If m_container Is Nothing OrElse m_container.Graph Is Nothing Then Return EH_ObjectResponse.Ignore
      ShowEditor()
      Return EH_ObjectResponse.HandledButNoCaptureRequired
    End Function

    ''' <summary>
    ''' Opens the graph editor on a copy of the container; the copy replaces it when OK is clicked.
    ''' </summary>
    Public Sub ShowEditor()
      If m_container Is Nothing OrElse m_container.Graph Is Nothing Then Return
      Dim editor As New EH_GraphEditor
      ' The editor gets the current container; the current one is kept until OK returns a new one.
      editor.SetGraph(m_container)
      If editor.ShowDialog(EH_InstanceServer.ActiveWindow) <> DialogResult.OK Then Return
      ' Cancel, or OK with no result, leaves the mapper unchanged.
      If editor.Graph Is Nothing Then Return

      ' Goes through Container, so the returned container gets the object box as its region and
      ' the change handler moves to it.
      Container = editor.Graph
      ' Grips of the returned container are unlocked, so they can be dragged on the canvas again.
      m_container.LockGrips = False
      If Attributes IsNot Nothing Then Attributes.OnDisplayExpired()
      OnSolutionExpired(True)
      OnObjectChanged_Direct(EH_ObjectEventType.user_solution)
    End Sub

#End Region

#Region "Menu"

    Public Overrides Sub Menu_AppendDerivedItems(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)
      Menu_AppendSeparator(iMenu)
      Dim types As ToolStripMenuItem = Menu_AppendGenericMenuItem(iMenu, "Graph types")
      ' The None item is tagged Guid.Empty, which Menu_GraphTypeClicked treats as removing the
      ' graph.
      Menu_AppendGenericMenuItem(types.DropDown, "None", New EventHandler(AddressOf Menu_GraphTypeClicked), Nothing, Guid.Empty, True, Graph Is Nothing)
      For Each proxy As EH_GraphProxy In EH_InstanceServer.ComponentServer.GraphProxyCache
        ' An item is checked when its proxy GUID equals the type id of the current graph.
        Dim bChecked As Boolean = (Graph IsNot Nothing) AndAlso (Graph.GraphTypeID = proxy.GUID)
        Menu_AppendGenericMenuItem(types.DropDown, proxy.Name, New EventHandler(AddressOf Menu_GraphTypeClicked), proxy.Icon, proxy.GUID, True, bChecked)
      Next
      ' The Edit item is enabled only while a graph exists.
      Menu_AppendGenericMenuItem(iMenu, "Edit…", New EventHandler(AddressOf Menu_EditClicked), Nothing, Nothing, Graph IsNot Nothing)
    End Sub

    Protected Sub Menu_GraphTypeClicked(ByVal sender As Object, ByVal e As EventArgs)
      Dim item As ToolStripMenuItem = TryCast(sender, ToolStripMenuItem)
      ' Only items tagged with a Guid are handled; any other tag does nothing.
      If item Is Nothing OrElse Not (TypeOf item.Tag Is Guid) Then Return
      Dim id As Guid = DirectCast(item.Tag, Guid)

      If id = Guid.Empty Then
        Graph = Nothing
      Else
        ' Picking the current type again returns early, so the existing graph and its grips are
        ' kept.
        If (Graph IsNot Nothing) AndAlso (Graph.GraphTypeID = id) Then Return
        Dim nGraph As IEH_Graph = EH_InstanceServer.ComponentServer.EmitGraph(id)
        ' When no graph can be made for the id, nothing changes.
        If nGraph Is Nothing Then Return
        ' The new graph is prepared before it is assigned, so the container never holds an
        ' unprepared graph.
        nGraph.PrepareForUse()
        ' The Graph setter keeps an existing container, so the domains carry over to the new graph
        ' type.
        Graph = nGraph
      End If

      If Attributes IsNot Nothing Then Attributes.OnDisplayExpired()
      OnSolutionExpired(True)
      OnObjectChanged_Direct(EH_ObjectEventType.user_solution)
    End Sub

    Protected Sub Menu_EditClicked(ByVal sender As Object, ByVal e As EventArgs)
      ShowEditor()
    End Sub

#End Region

#Region "Icon properties"

    Public Overrides ReadOnly Property Icon_24x24() As Bitmap
      Get
        Return My.Resources.Default_24x24_GraphMapper
      End Get
    End Property

#End Region

#Region "I/O"

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        ' Fixed id for this type, different from the one EH_GraphMapperPlaceholder returns.
        Return New Guid("{7C2A5E91-0B4D-4F63-A8E2-5D19C3B74F08}")
      End Get
    End Property

    Public Overrides Function Write(ByVal writer As GH_IWriter) As Boolean
      If Not MyBase.Write(writer) Then Return False
      ' No Container chunk is written without a container; Read treats a missing chunk as "no
      ' container".
      If m_container Is Nothing Then Return True
      ' The result of the container's write becomes the result of the whole write.
      Return m_container.Write(writer.CreateChunk("Container"))
    End Function

    Public Overrides Function Read(ByVal reader As GH_IReader) As Boolean
      If Not MyBase.Read(reader) Then Return False
      Dim chunk As GH_IReader = reader.FindChunk("Container")
      ' A file with no Container chunk clears any container already present.
      If chunk Is Nothing Then
        Container = Nothing
        Return True
      End If
      ' The container starts with no graph; reading the chunk fills it.
      Dim nContainer As New EH_GraphContainer(Nothing)
      ' On failure the field is not touched, so the previous container stays.
      If Not nContainer.Read(chunk) Then Return False
      ' Assigned through Container, so the region and the change handler are set up for the
      ' container just read.
      Container = nContainer
      Return True
    End Function

#End Region

  End Class

  ''' <summary>
  ''' Stands in for a graph mapper of an old file that could not be read. It passes its input on
  ''' unchanged and tells the user to replace it with a new graph mapper.
  ''' </summary>
  Public Class EH_GraphMapperPlaceholder
    Inherits EH_Param(Of EH_Number)

    Public Sub New()
      MyBase.New(New EH_InstanceDescription("Graph Mapper (placeholder)", "Graph", "Placeholder for a graph mapper that could not be read", "Params", "Special"), False)
    End Sub

    Public Overrides Function CreateStandAloneAttributes() As Boolean
      ASSERT(Attributes Is Nothing, "Attributes already exist")
      ' The placeholder uses its own attributes type, not EH_GraphMapperAttributes.
      Attributes = New EH_GraphMapperPlaceholderAttributes(Me)
      Return True
    End Function

    Public Overrides ReadOnly Property Kind(Optional ByVal bForceRecompute As Boolean = False) As EH_ParamKind
      Get
        ' Floating like EH_GraphMapper, but it never alters the data it collects.
        Return EH_ParamKind.Floating
      End Get
    End Property

    Public Overrides ReadOnly Property ExposeInUI() As Boolean
      Get
        ' Returns False, unlike the real graph mapper, which keeps the base behaviour.
        Return False
      End Get
    End Property

    Public Overrides ReadOnly Property Icon_24x24() As Bitmap
      Get
        Return My.Resources.Default_24x24_GraphMapper
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        ' Fixed id, distinct from the graph mapper's.
        Return New Guid("{A41D6B07-93E2-4C58-B1F4-2E7086D5C9A3}")
      End Get
    End Property

  End Class

End Namespace
