' Holds undo records for edits to a definition. Each record can undo and redo its change and
' reports whether that change expired the solution. Most concrete actions store one value taken
' from the object when they are created and swap it with the object's current value on every call,
' which is why redo simply calls undo again. EH_ComplexUndoRecord runs a list of records as one
' step. EH_AddObjectAction stores the object as an XML archive through EH_ArchivedUndoAction when
' it is undone and rebuilds the object from that archive when it is redone.
Namespace Kernel.Undo

  ''' <summary>
  ''' This exception is thrown by the ThrowUndoException helpers whenever an undo or redo cannot
  ''' find or rebuild what it needs.
  ''' </summary>
  Public Class EH_UndoException
    Inherits Exception

    Public Sub New(ByVal message As String)
      MyBase.New(message)
    End Sub
  End Class

  ''' <summary>
  ''' Base class for undo records.
  ''' </summary>
  Public MustInherit Class EH_UndoAction
    Implements IEH_UndoAction

    Private m_name As String = String.Empty
    Private m_flag As Boolean = False

    Public MustOverride Function PerformRedo(ByVal doc As EH_Definition) As Boolean Implements IEH_UndoAction.PerformRedo
    Public MustOverride Function PerformUndo(ByVal doc As EH_Definition) As Boolean Implements IEH_UndoAction.PerformUndo

    Public Sub New()
    End Sub

    Public Property Name() As String Implements IEH_UndoAction.Name
      Get
        Return m_name
      End Get
      Set(ByVal value As String)
        m_name = value
      End Set
    End Property

    ''' <summary>
    ''' Gets a boolean flag indicating whether or not the action that created this record expired the solution.
    ''' </summary>
    Public ReadOnly Property SolutionExpired() As Boolean Implements IEH_UndoAction.SolutionExpired
      Get
        Return m_flag
      End Get
    End Property

    ''' <summary>
    ''' This is the only member in this class that writes the flag reported by SolutionExpired.
    ''' </summary>
    Protected Sub SetExpirationFlag(ByVal bExpireSolution As Boolean)
      m_flag = bExpireSolution
    End Sub

    ''' <summary>
    ''' The message is formatted with the arguments and then handed to the string overload, so both
    ''' overloads throw. With the format "Attributes {{{0}}} could not be found." the doubled braces
    ''' produce literal braces around the id.
    ''' </summary>
    Protected Sub ThrowUndoException(ByVal msg As String, ByVal ParamArray d() As Object)
      ThrowUndoException(String.Format(msg, d))
    End Sub

    Protected Sub ThrowUndoException(ByVal msg As String)
      ' An empty or null message is replaced so the exception always carries text.
      If String.IsNullOrEmpty(msg) Then msg = "unspecified exception"
      Throw New EH_UndoException(msg)
    End Sub
  End Class

  ''' <summary>
  ''' Base class for undo records that store an object as an xml archive.
  ''' </summary>
  Public MustInherit Class EH_ArchivedUndoAction
    Inherits EH_UndoAction

    ''' <summary>
    ''' This field holds the XML written by the last successful SerializeObject, and it is Nothing
    ''' after a failed attempt.
    ''' </summary>
    Protected m_xml_archive As String

    Protected Function EmitArchive() As GH_IO.Serialization.GH_Archive
      ' Returns Nothing when no XML is stored or when the XML cannot be deserialized.
      If String.IsNullOrEmpty(m_xml_archive) Then Return Nothing

      Dim archive As New GH_IO.Serialization.GH_Archive()
      If Not archive.Deserialize_Xml(m_xml_archive) Then Return Nothing
      Return archive
    End Function

    ''' <summary>
    ''' Fills the given object in place from the "UndoData" chunk, which is the same key that
    ''' SerializeObject writes.
    ''' </summary>
    Protected Function DeserializeObject(ByVal obj As GH_IO.GH_ISerializable) As Boolean
      If obj Is Nothing Then Return False

      Dim archive As GH_IO.Serialization.GH_Archive = EmitArchive()
      If archive Is Nothing Then Return False
      Return archive.ExtractObject(obj, "UndoData")
    End Function

    Protected Function SerializeObject(ByVal obj As GH_IO.GH_ISerializable) As Boolean
      If obj Is Nothing Then Return False

      ' The old archive is cleared first, so a failed append leaves no stale XML for a later
      ' DeserializeObject.
      m_xml_archive = Nothing
      Dim archive As New GH_IO.Serialization.GH_Archive()
      If Not archive.AppendObject(obj, "UndoData") Then Return False

      m_xml_archive = archive.Serialize_Xml()
      Return Not (m_xml_archive Is Nothing)
    End Function
  End Class

  ''' <summary>
  ''' Undo record that bundles several undo actions.
  ''' </summary>
  Public Class EH_ComplexUndoRecord
    Implements IEH_UndoAction

    ''' <summary>
    ''' Child records are kept in the order they were added.
    ''' </summary>
    Protected m_records As New List(Of IEH_UndoAction)
    Protected m_name As String
    ''' <summary>
    ''' The flag is recomputed on every undo and redo as the OR of the children's SolutionExpired
    ''' values.
    ''' </summary>
    Private m_flag As Boolean = False

    Public Sub New()
    End Sub

    Public Sub New(ByVal undo_name As String)
      m_name = undo_name
    End Sub

    Public Property Name() As String Implements IEH_UndoAction.Name
      Get
        Return m_name
      End Get
      Set(ByVal value As String)
        m_name = value
      End Set
    End Property

    Public ReadOnly Property SolutionExpired() As Boolean Implements IEH_UndoAction.SolutionExpired
      Get
        Return m_flag
      End Get
    End Property

    Public Sub AddAction(ByVal action As IEH_UndoAction)
      m_records.Add(action)
    End Sub

    Public Sub AddActions(ByVal actions As IEnumerable(Of IEH_UndoAction))
      m_records.AddRange(actions)
    End Sub

    ''' <summary>
    ''' Gets the type names of all the records in this undo record.
    ''' </summary>
    Public ReadOnly Property Actions() As List(Of String)
      Get
        Dim names As New List(Of String)
        If m_records Is Nothing Then Return names
        If m_records.Count = 0 Then Return names

        For Each record As IEH_UndoAction In m_records
          ' Collects the runtime type name of each record, not its Name property.
          names.Add(record.GetType().Name)
        Next
        Return names
      End Get
    End Property

    Public Function PerformUndo(ByVal doc As EH_Definition) As Boolean Implements IEH_UndoAction.PerformUndo
      Dim rc As Boolean = True
      m_flag = False
      ' Records are undone in reverse order and redone in insertion order. VB's And does not
      ' short-circuit, so every record still runs after one fails.
      For i As Integer = m_records.Count - 1 To 0 Step -1
        rc = rc And m_records(i).PerformUndo(doc)
        m_flag = m_flag Or m_records(i).SolutionExpired
      Next
      Return rc
    End Function

    Public Function PerformRedo(ByVal doc As EH_Definition) As Boolean Implements IEH_UndoAction.PerformRedo
      Dim rc As Boolean = True
      m_flag = False
      ' Redo walks the records in insertion order, which is the reverse of undo, and keeps running
      ' after a failure in the same way.
      For i As Integer = 0 To m_records.Count - 1
        rc = rc And m_records(i).PerformRedo(doc)
        m_flag = m_flag Or m_records(i).SolutionExpired
      Next
      Return rc
    End Function
  End Class

  Public Class EH_NickNameAction
    Inherits EH_UndoAction

    Protected m_att_id As Guid
    Protected m_att_name As String

    ''' <summary>
    ''' The nickname is captured at creation, so the action must be built before the rename takes
    ''' place.
    ''' </summary>
    Public Sub New(ByVal att As IEH_Attributes)
      m_att_id = att.InstanceGuid
      m_att_name = att.Owner.NickName
      Name = "Rename"
    End Sub

    Public Overrides Function PerformUndo(ByVal doc As EH_Definition) As Boolean
      Dim att As IEH_Attributes = doc.FindAttribute(m_att_id)
      Dim old_name As String
      If att Is Nothing Then
        ThrowUndoException("Attributes {{{0}}} could not be found.", m_att_id)
      End If

      ' This swaps the stored and current nicknames. If the action is created with "A" and the
      ' object is renamed to "B", undo sets "A" and stores "B", and redo sets "B" again and stores
      ' "A".
      old_name = att.Owner.NickName
      att.Owner.NickName = m_att_name
      m_att_name = old_name
      ' The top-level attributes are laid out again after the nickname changes.
      att.GetTopLevel.PerformLayout()
      Return True
    End Function

    Public Overrides Function PerformRedo(ByVal doc As EH_Definition) As Boolean
      Return PerformUndo(doc)
    End Function
  End Class

  Public Class EH_ResizeAction
    Inherits EH_UndoAction

    Protected m_att_id As Guid
    Protected m_att_rec As RectangleF

    Public Sub New(ByVal att As IEH_Attributes)
      m_att_id = att.InstanceGuid
      ' The extents are captured when the action is created, and each call swaps them with the
      ' current extents.
      m_att_rec = att.Extents
      Name = "Resize"
    End Sub

    Public Overrides Function PerformUndo(ByVal doc As EH_Definition) As Boolean
      Dim att As IEH_Attributes = doc.FindAttribute(m_att_id)
      Dim old_rec As RectangleF
      If att Is Nothing Then
        ThrowUndoException("Attributes {{{0}}} could not be found.", m_att_id)
      End If

      old_rec = att.Extents
      att.Extents = m_att_rec
      m_att_rec = old_rec
      att.GetTopLevel.PerformLayout()
      Return True
    End Function

    Public Overrides Function PerformRedo(ByVal doc As EH_Definition) As Boolean
      Return PerformUndo(doc)
    End Function
  End Class

  Public Class EH_MoveAction
    Inherits EH_UndoAction

    Protected m_att_id As Guid
    Protected m_att_pos As PointF

    Public Sub New(ByVal att As IEH_Attributes)
      m_att_id = att.InstanceGuid
      ' The pivot is captured when the action is created, and each call swaps it with the current
      ' pivot.
      m_att_pos = att.Pivot
      Name = "Move"
    End Sub

    Public Overrides Function PerformUndo(ByVal doc As EH_Definition) As Boolean
      Dim att As IEH_Attributes = doc.FindAttribute(m_att_id)
      Dim old_pos As PointF
      If att Is Nothing Then
        ThrowUndoException("Attributes {{{0}}} could not be found.", m_att_id)
      End If

      old_pos = att.Pivot
      att.Pivot = m_att_pos
      m_att_pos = old_pos
      att.GetTopLevel.PerformLayout()
      Return True
    End Function

    Public Overrides Function PerformRedo(ByVal doc As EH_Definition) As Boolean
      Return PerformUndo(doc)
    End Function
  End Class

  Public Class EH_DataMatchAction
    Inherits EH_UndoAction

    Protected m_obj_id As Guid
    Protected m_obj_flag As EH_DataComparison

    Public Sub New(ByVal com As IEH_Component)
      m_obj_id = com.InstanceGuid
      m_obj_flag = com.DataComparison
      Name = "Change Data Matching"
    End Sub

    Public Overrides Function PerformUndo(ByVal doc As EH_Definition) As Boolean
      Dim old_flag As EH_DataComparison
      Dim com As IEH_Component = doc.FindComponent(m_obj_id)
      If com Is Nothing Then
        ThrowUndoException("Component {{{0}}} could not be found.", m_obj_id)
      End If

      ' Swaps the data comparison mode, then expires the component's solution so it is recomputed
      ' with the restored mode.
      old_flag = com.DataComparison
      com.DataComparison = m_obj_flag
      m_obj_flag = old_flag
      com.OnSolutionExpired(False)
      Return True
    End Function

    Public Overrides Function PerformRedo(ByVal doc As EH_Definition) As Boolean
      Return PerformUndo(doc)
    End Function
  End Class

  Public Class EH_ConnectionAction
    Inherits EH_UndoAction

    Protected m_target_id As Guid
    Protected m_sources As New List(Of Guid)

    Public Sub New(ByVal param As IEH_Param, ByVal action_name As String)
      Name = action_name
      m_target_id = param.InstanceGuid

      ' Source ids are stored in the parameter's current order, and undo adds them back in that
      ' same order.
      For Each source As IEH_Param In param.Sources
        m_sources.Add(source.InstanceGuid)
      Next
    End Sub

    Public Overrides Function PerformUndo(ByVal doc As EH_Definition) As Boolean
      Dim old_sources As List(Of Guid)
      Dim target As IEH_Param = doc.FindParameter(m_target_id)
      If target Is Nothing Then
        ThrowUndoException("Parameter {{{0}}} could not be found.", m_target_id)
      End If

      ' The current wiring is recorded before any change, so the next call can put it back.
      old_sources = New List(Of Guid)
      For Each source As IEH_Param In target.Sources
        old_sources.Add(source.InstanceGuid)
      Next

      ' The stored sources are looked up before any wire is removed, so a missing source throws
      ' with the target still wired as it was.
      Dim new_sources As New List(Of IEH_Param)
      For Each id As Guid In m_sources
        Dim src As IEH_Param = doc.FindParameter(id)
        If src Is Nothing Then
          ThrowUndoException("Source parameter {{{0}}} could not be found.", id)
        End If
        new_sources.Add(src)
      Next
      target.RemoveAllSources()
      For Each src As IEH_Param In new_sources
        target.AddSource(src)
      Next

      ' The recorded wiring becomes the stored state, which makes the next call a redo of this
      ' one.
      m_sources = old_sources
      target.OnSolutionExpired(False)
      Return True
    End Function

    Public Overrides Function PerformRedo(ByVal doc As EH_Definition) As Boolean
      Return PerformUndo(doc)
    End Function
  End Class

  Public Class EH_ViewAction
    Inherits EH_UndoAction

    Protected m_view As Grasshopper.GUI.Canvas.EH_Viewport

    Public Sub New(ByVal vw As Grasshopper.GUI.Canvas.EH_Viewport, ByVal nName As String)
      m_view = New Grasshopper.GUI.Canvas.EH_Viewport(vw)
      Name = nName
    End Sub

    Public Overrides Function PerformUndo(ByVal doc As EH_Definition) As Boolean
      Dim active_canvas As Grasshopper.GUI.Canvas.EH_Canvas = Grasshopper.Plugin.EH_InstanceServer.ActiveCanvas
      Dim doc_view As Grasshopper.GUI.Canvas.EH_Viewport

      ' When there is no active canvas or this definition is not the active one, the swap uses the
      ' definition's stored target and zoom factor instead of a live viewport.
      If active_canvas Is Nothing OrElse Grasshopper.Plugin.EH_InstanceServer.ActiveDefinition IsNot doc Then
        doc_view = New Grasshopper.GUI.Canvas.EH_Viewport(doc.Properties.Target, doc.Properties.ZoomFactor)
        doc.Properties.Target = m_view.Target
        doc.Properties.ZoomFactor = m_view.Zoom
        m_view = doc_view
        Return True
      End If

      ' The live viewport is copied before it is overwritten, and its projection is recomputed
      ' after the new view is set.
      Dim old_view As Grasshopper.GUI.Canvas.EH_Viewport = active_canvas.Viewport.Duplicate()
      active_canvas.Viewport.Set(m_view)
      active_canvas.Viewport.ComputeProjection()
      m_view = old_view
      Return True
    End Function

    Public Overrides Function PerformRedo(ByVal doc As EH_Definition) As Boolean
      Return PerformUndo(doc)
    End Function
  End Class

  Public Class EH_AddObjectAction
    Inherits EH_ArchivedUndoAction

    Protected m_type_id As Guid
    Protected m_obj_id As Guid
    Protected m_obj_name As String
    ''' <summary>
    ''' This value is passed to AddObject as the insertion index when the addition is redone.
    ''' </summary>
    Protected m_obj_index As Integer = -1

    ''' <summary>
    ''' Only the type id, instance id and name are captured at creation. The object's full state is
    ''' archived later, at undo time.
    ''' </summary>
    Public Sub New(ByVal nObject As IEH_DefinitionObject)
      m_type_id = nObject.ComponentGuid
      m_obj_id = nObject.InstanceGuid
      m_obj_name = nObject.Name
      Name = "Add " & m_obj_name
    End Sub

    Public Overrides Function PerformUndo(ByVal doc As EH_Definition) As Boolean
      Dim obj As IEH_DefinitionObject = doc.FindObject(m_obj_id, True)
      If obj Is Nothing Then
        ThrowUndoException("Object {{{0}}} could not be found.", m_obj_id)
      End If
      ' The object is serialized before removal so that redo can rebuild it with the state it had
      ' when it was undone.
      If Not SerializeObject(obj) Then
        ThrowUndoException("Object {{{0}}} could not be serialized", m_obj_id)
      End If

      Return doc.RemoveObject(obj, True, False)
    End Function

    Public Overrides Function PerformRedo(ByVal doc As EH_Definition) As Boolean
      Dim obj As IEH_DefinitionObject
      Dim existing As IEH_DefinitionObject = doc.FindObject(m_obj_id, True)
      ' Redo requires the object removed by the undo to be absent. If an object with the same id
      ' is found, redo throws instead of adding it again.
      If existing IsNot Nothing Then
        ThrowUndoException("Object addition cannot be redone because object still exists")
      End If

      ' A fresh instance is created from the type id. Attributes are added if it has none, and
      ' then the archived state is loaded into it before it is added to the definition.
      obj = Grasshopper.Plugin.EH_InstanceServer.ComponentServer.EmitObject(m_type_id)
      If obj Is Nothing Then
        ThrowUndoException("Type {{{0}}} could not be instantiated.", m_type_id)
      End If
      If obj.Attributes Is Nothing Then
        obj.CreateStandAloneAttributes()
      End If
      If Not DeserializeObject(obj) Then
        ThrowUndoException("Object {{{0}}} could not be deserialized", m_obj_name)
      End If

      Return doc.AddObject(obj, m_obj_index, True, False)
    End Function
  End Class

End Namespace
