' Tracks which active objects depend on which document object GUIDs, and turns host document
' events into solution updates. The lookup table keys a list of consumers by GUID. The event
' server fills it by asking each active object in the definition to register its remote UUIDs.
' Deleting or undeleting a watched object expires its consumers and marks an update as pending;
' the pending update runs at the end of the command or undo step. Opening a document runs a
' solution that expires everything.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace Kernel
  Public Class EH_UUID_Lut
    ''' <summary>
    ''' Sorted by GUID. Registration does not check for duplicates, so the same owner can appear
    ''' more than once under one key.
    ''' </summary>
    Protected m_LUT As New SortedList(Of Guid, List(Of IEH_ActiveObject))

    Public Sub RegisterGuid(ByVal nUUID As Guid, ByVal owner As IEH_ActiveObject)
      Dim ix As Integer = m_LUT.IndexOfKey(nUUID)
      If (ix < 0) Then
        Dim nList As New List(Of IEH_ActiveObject)
        nList.Capacity = 1
        nList.Add(owner)
        m_LUT.Add(nUUID, nList)
      Else
        Dim mList As List(Of IEH_ActiveObject) = m_LUT.Values(ix)
        ' A key whose stored list is Nothing gets a fresh one-item list instead of failing on Add.
        If (mList Is Nothing) Then
          Dim nList As New List(Of IEH_ActiveObject)
          nList.Capacity = 1
          nList.Add(owner)
          m_LUT.Values(ix) = nList
        Else
          With m_LUT.Values(ix)
            .Add(owner)
            .TrimExcess()
          End With
        End If
      End If
    End Sub
    Public Sub UnRegisterGuid(ByVal nUUID As Guid, ByVal owner As IEH_ActiveObject)
      Dim ix As Integer = m_LUT.IndexOfKey(nUUID)
      If (ix < 0) Then Exit Sub
      Dim mList As List(Of IEH_ActiveObject) = m_LUT.Values(ix)
      If (mList Is Nothing) Then Exit Sub
      ' Remove drops only the first match, so an owner registered twice stays listed once; the key
      ' itself goes away when its list empties.
      mList.Remove(owner)
      If (mList.Count = 0) Then
        m_LUT.Remove(nUUID)
      Else
        mList.TrimExcess()
      End If
    End Sub
    Default Public ReadOnly Property Contains(ByVal id As Guid) As Boolean
      Get
        Return m_LUT.ContainsKey(id)
      End Get
    End Property
    ''' <summary>
    ''' An unknown GUID yields a new empty list, so callers can loop without a null check; a known
    ''' GUID returns the stored list itself, not a copy.
    ''' </summary>
    Public ReadOnly Property Objects(ByVal id As Guid) As List(Of IEH_ActiveObject)
      Get
        Dim ix As Integer = m_LUT.IndexOfKey(id)
        If (ix < 0) Then
          Return New List(Of IEH_ActiveObject)
        Else
          Return m_LUT.Values(ix)
        End If
      End Get
    End Property
    Public Sub DestroyCache()
      m_LUT.Clear()
    End Sub
    ''' <summary>
    ''' Keys and ObjectCache share an index order, so UUIDCache(i) belongs to ObjectCache(i).
    ''' </summary>
    Public ReadOnly Property UUIDCache() As IList(Of Guid)
      Get
        Return m_LUT.Keys
      End Get
    End Property
    Public ReadOnly Property ObjectCache() As IList(Of List(Of IEH_ActiveObject))
      Get
        Return m_LUT.Values
      End Get
    End Property
    Public Function FlattenObjectCache() As List(Of IEH_ActiveObject)
      Dim lst As New List(Of IEH_ActiveObject)
      For Each x As List(Of IEH_ActiveObject) In m_LUT.Values
        If (x Is Nothing) Then Continue For
        lst.AddRange(x)
      Next
      lst.TrimExcess()
      Return lst
    End Function
  End Class
  Public Class EH_EventServer : Inherits MRhinoEventWatcher
    Protected m_Definition As EH_Definition
    Protected m_UUID_list As New EH_UUID_Lut
    ''' <summary>
    ''' Set by delete and undelete events, cleared only in OnInputChanged.
    ''' </summary>
    Protected m_UpdateRequired As Boolean = False

    ''' <summary>
    ''' Registering and enabling the watcher here means document events are delivered from
    ''' construction onward.
    ''' </summary>
    Public Sub New(ByVal nNetwork As EH_Definition)
      Register()
      Enable(True)
      m_Definition = nNetwork
    End Sub
    Public Sub OnInputChanged(ByVal bExpireEverything As Boolean)
      m_Definition.NewSolution(bExpireEverything, EH_SolutionCause.RhinoEvent)
      m_UpdateRequired = False
    End Sub

    Public Overrides Sub OnEndOpenDocument(ByRef doc As MRhinoDoc, ByVal filename As String, ByVal bMerge As Boolean, ByVal bReference As Boolean)
      If Not (m_Definition.RespondToRhinoEvents) Then Exit Sub

      OnInputChanged(True)
    End Sub

    Public Overrides Sub OnEndCommand(ByVal command As IRhinoCommand, ByVal context As IRhinoCommandContext, ByVal rc As IRhinoCommand.result)
      If Not (m_Definition.RespondToRhinoEvents) Then Exit Sub

      ' Deletions made during a command are batched into one non-expiring solution when the
      ' command ends.
      If (m_UpdateRequired = True) Then OnInputChanged(False)
    End Sub
    Public Overrides Sub UndoEvent(ByVal undo_event As IRhinoEventWatcher.undo_event, ByVal undo_record_serialnumber As UInt32, ByVal cmd As IRhinoCommand)
      If Not (m_Definition.RespondToRhinoEvents) Then Exit Sub
      If (m_UpdateRequired = False) Then Exit Sub
      Select Case undo_event
        ' Other undo events leave the pending flag set for a later trigger.
        Case IRhinoEventWatcher.undo_event.end_recording, IRhinoEventWatcher.undo_event.end_redo
          OnInputChanged(False)
      End Select
    End Sub
    Public Overrides Sub OnDeleteObject(ByRef doc As MRhinoDoc, ByRef [object] As MRhinoObject)
      If Not (m_Definition.RespondToRhinoEvents) Then Exit Sub

      ' If the deleted object's UUID has any consumer, for example two, the count of 2 marks the
      ' update as required.
      If (HandleUUIDEvent(CType([object].Attributes, IOn3dmObjectAttributes).m_uuid) > 0) Then m_UpdateRequired = True
    End Sub
    Public Overrides Sub OnUnDeleteObject(ByRef doc As MRhinoDoc, ByRef [object] As MRhinoObject)
      If Not (m_Definition.RespondToRhinoEvents) Then Exit Sub

      If (HandleUUIDEvent(CType([object].Attributes, IOn3dmObjectAttributes).m_uuid) > 0) Then m_UpdateRequired = True
    End Sub
    ''' <summary>
    ''' Returns the consumer count, which is 0 for an unregistered GUID. Preview geometry is cleared
    ''' only when the definition and its conduit exist, but expiry happens either way.
    ''' </summary>
    Public Function HandleUUIDEvent(ByVal uuid As Guid) As Integer
      Dim Consumers As List(Of IEH_ActiveObject) = m_UUID_list.Objects(uuid)
      For Each x As IEH_ActiveObject In Consumers
        If Not (m_Definition Is Nothing OrElse m_Definition.Conduit Is Nothing) Then x.ClearPreviewGeometry(m_Definition.Conduit)
        x.OnSolutionExpired(False)
      Next
      Return Consumers.Count
    End Function
    Public Sub DestroyUUIDList()
      m_UUID_list.DestroyCache()
    End Sub
    Public Sub CreateUUIDList()
      ' Clearing first keeps registrations from a previous build from surviving; objects that are
      ' not IEH_ActiveObject are skipped.
      DestroyUUIDList()
      For Each x As IEH_DefinitionObject In m_Definition.Objects
        If Not (TypeOf (x) Is IEH_ActiveObject) Then Continue For
        CType(x, IEH_ActiveObject).RegisterRemoteUUIDs(m_UUID_list)
      Next
    End Sub
  End Class
End Namespace
