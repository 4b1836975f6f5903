Imports System.Windows.Forms
Imports Grasshopper.Kernel.Special

Namespace Kernel.Undo

''' <summary>
''' Represents the built-in default undo server for Grasshopper definitions.
''' </summary>
''' <remarks>
''' The user writes undo records to the document. An undo record is always in response to some user
''' action. If an undo record is provided, then undo and redo are possible. If no undo record is provided
''' for an action, then current undo and redo information is flushed.
''' </remarks>
Public Class EH_UndoServer

#Region "Members"

    ''' <summary>
    ''' Stack enumeration and ToArray run from the top, so the newest record always comes first in
    ''' names and tree listings.
    ''' </summary>
    Protected m_redostack As Stack(Of IEH_UndoAction) = New Stack(Of IEH_UndoAction)
    Protected m_undostack As Stack(Of IEH_UndoAction) = New Stack(Of IEH_UndoAction)
    Protected m_doc As EH_Definition
    Protected m_max As Integer = 1000

#End Region

#Region "Constructors"

    Public Sub New(ByVal nOwner As EH_Definition)
        ' nOwner must not be Nothing.
        ASSERT_Util.ASSERT(nOwner IsNot Nothing, "EH_UndoServer cannot be instantiated with a null reference")
        m_doc = nOwner
    End Sub

#End Region

#Region "Parameters"

    ''' <summary>
    ''' Gets or sets the number of undo records to keep in memory. Default = 1000.
    ''' </summary>
    Public Property MaxRecords() As Integer
        Get
            Return m_max
        End Get
        Set(ByVal Value As Integer)
            ' Negative values are clamped to zero.
            m_max = Math.Max(Value, 0)
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Gets the number of redo records on the stack.
    ''' </summary>
    Public ReadOnly Property RedoCount() As Integer
        Get
            Return m_redostack.Count
        End Get
    End Property
    ''' <summary>
    ''' Gets the number of undo records on the stack.
    ''' </summary>
    Public ReadOnly Property UndoCount() As Integer
        Get
            Return m_undostack.Count
        End Get
    End Property

    ''' <summary>
    ''' Gets a list of all undo record names. Note that the return
    ''' order of this function is reversed. In other words, the last undo record
    ''' name is at index zero.
    ''' </summary>
    Public Function UndoRecordNames() As List(Of String)

        Dim rc As New List(Of String)
        ' An empty stack gives an empty list, never Nothing.
        If m_undostack.Count = 0 Then Return rc

        For Each A As IEH_UndoAction In m_undostack.ToArray
            ' Each entry's name is read through IEH_UndoAction, so simple and complex
            ' records are both listed.
            rc.Add(A.Name)
        Next

        Return rc

    End Function
    ''' <summary>
    ''' Gets a list of all redo record names. The most recent redo record
    ''' name is at index zero.
    ''' </summary>
    Public Function RedoRecordNames() As List(Of String)

        Dim rc As New List(Of String)
        If m_redostack.Count = 0 Then Return rc

        For Each A As IEH_UndoAction In m_redostack.ToArray
            rc.Add(A.Name)
        Next

        Return rc

    End Function

    ''' <summary>
    ''' Retrieves the name of the most recent undo record. If no records exist,
    ''' this property will return Nothing and no record will be retrieved from
    ''' the stack. 
    ''' </summary>
    Public ReadOnly Property FirstUndo() As String
        Get
            ' Returning Nothing on an empty stack avoids the InvalidOperationException that Peek
            ' throws.
            If m_undostack.Count = 0 Then Return Nothing

            Return m_undostack.Peek.Name
        End Get
    End Property
    ''' <summary>
    ''' Retrieves the name of the most recent redo record. If no records exist,
    ''' this property will return Nothing and no record will be retrieved from
    ''' the stack. 
    ''' </summary>
    Public ReadOnly Property FirstRedo() As String
        Get
            If m_redostack.Count = 0 Then Return Nothing

            Return m_redostack.Peek.Name
        End Get
    End Property

    ''' <summary> 
    ''' Fills a given TreeView object with Undo stack information. 
    ''' </summary>
    ''' <param name="tvw">TreeView to fill.</param>
    Public Sub PopulateTreeViewUndo(ByVal tvw As TreeView)
        tvw.Nodes.Clear()
        If m_undostack Is Nothing Then Exit Sub
        If m_undostack.Count = 0 Then Exit Sub

        For Each A As IEH_UndoAction In m_undostack.ToArray
            ' A complex record becomes a parent node with one child per action. Any other action
            ' becomes a single "undo" leaf. Image indices follow brImages: 0 is an undo record, 2
            ' is an undo action.
            If TypeOf A Is EH_ComplexUndoRecord Then
                Dim AR As EH_ComplexUndoRecord = A
                Dim Nd As New TreeNode(AR.Name, 0, 0)
                For Each S As String In AR.Actions
                    Nd.Nodes.Add(S, S, 2, 2)
                Next S
                tvw.Nodes.Add(Nd)
            Else
                Dim Nd As New TreeNode("undo", 2, 2)
                tvw.Nodes.Add(Nd)
            End If
        Next A

    End Sub
    ''' <summary> 
    ''' Fills a given TreeView object with Redo stack information. 
    ''' </summary>
    ''' <param name="tvw">TreeView to fill.</param>
    Public Sub PopulateTreeViewRedo(ByVal tvw As TreeView)
        tvw.Nodes.Clear()
        If m_redostack Is Nothing Then Exit Sub
        If m_redostack.Count = 0 Then Exit Sub

        For Each A As IEH_UndoAction In m_redostack.ToArray
            ' Redo uses images 1 and 3, the redo counterparts of the undo icons.
            If TypeOf A Is EH_ComplexUndoRecord Then
                Dim AR As EH_ComplexUndoRecord = A
                Dim Nd As New TreeNode(AR.Name, 1, 1)
                For Each S As String In AR.Actions
                    Nd.Nodes.Add(S, S, 3, 3)
                Next S
                tvw.Nodes.Add(Nd)
            Else
                Dim Nd As New TreeNode("redo", 3, 3)
                tvw.Nodes.Add(Nd)
            End If
        Next A

    End Sub

    ''' <summary> Pop up the Undo record browser modally. </summary>
    Public Function DisplayRecords() As DialogResult
        ' The dialog shows a snapshot taken before it opens, and ShowDialog blocks until it
        ' closes.
        Using RB As New Grasshopper.GUI.EH_UndoRecordBrowser
            RB.LoadUndoRecords(Me)
            Grasshopper.GUI.EH_FormPlacementUtil.CenterFormOnScreen(RB, True)
            Return RB.ShowDialog
        End Using

    End Function
    Public Sub Clear()
        ClearRedo()
        ClearUndo()
    End Sub
    Public Sub ClearRedo()
        m_redostack.Clear()
    End Sub
    Public Sub ClearUndo()
        m_undostack.Clear()
    End Sub

    ''' <summary> Gets whether a new complex record is currently being recorded. </summary>
    Public ReadOnly Property RecordingInProgress() As Boolean
        Get
            Return (Not m_newrecord Is Nothing)
        End Get
    End Property
    ''' <summary> Adds a single simple undo record to the stack. </summary>
    ''' <remarks> It is assumed that the action has just been performed when this function is called. </remarks>
    Public Function CreateSimpleRecord(ByVal action As IEH_UndoAction, ByVal name As String) As Boolean
        ' A Nothing action returns False before its Name is touched.
        If action Is Nothing Then Return False
        action.Name = name
        Return CreateSimpleRecord(action)
    End Function
    ''' <summary> Adds a single simple undo record to the stack. </summary>
    ''' <remarks> It is assumed that the action has just been performed when this function is called. </remarks>
    Public Function CreateSimpleRecord(ByVal action As IEH_UndoAction) As Boolean
        If action Is Nothing Then Return False
        If RecordingInProgress Then
            ASSERT_Util.ASSERT(False, "New simple undo record cannot be created while another is being recorded.")
            Return False
        End If

        ' Any new record makes the redo history invalid, so redo is cleared right after the push.
        m_undostack.Push(action)
        TrimUndoStack()
        Me.ClearRedo()
        m_newrecord = Nothing

        Return True
    End Function

    ''' <summary> Initializes an empty undo record. </summary>
    Public Function BeginComplexRecord(ByVal nName As String) As Boolean
        Return BeginComplexRecord(nName, Nothing)
    End Function
    ''' <summary> Initializes a record with an initial undo action. </summary>
    Public Function BeginComplexRecord(ByVal nName As String, ByVal first_action As IEH_UndoAction) As Boolean
        ' Only one complex record may be open at a time, and simple records are also refused while
        ' one is open.
        If RecordingInProgress Then
            ASSERT_Util.ASSERT(False, "New complex undo record cannot start while another is being recorded.")
            Return False
        End If

        ' A Nothing name is stored as an empty string, so complex record names are never Nothing.
        If nName Is Nothing Then
            nName = String.Empty
        End If
        m_newrecord = New EH_ComplexUndoRecord
        m_newrecord.Name = nName

        If first_action IsNot Nothing Then
            m_newrecord.AddAction(first_action)
        End If

        Return True
    End Function
    ''' <summary> Adds a new undo action to the current incomplete record. </summary>
    Public Function AppendToComplexRecord(ByVal next_action As IEH_UndoAction) As Boolean
        If Not RecordingInProgress Then
            ASSERT_Util.ASSERT(False, "New actions cannot be appended if there is no active record.")
            Return False
        End If
        If next_action Is Nothing Then Return False
        m_newrecord.AddAction(next_action)

        Return True
    End Function
    ''' <summary> Closes the incomplete record and adds it to the undo stack. </summary>
    Public Function EndComplexRecord() As Boolean
        If Not RecordingInProgress Then
            ASSERT_Util.ASSERT(False, "EndUndoRecord() cannot be called because no record is currently in progress.")
            Return False
        End If
        ' An empty record is discarded and recording ends, so a later BeginComplexRecord can
        ' succeed; the undo and redo stacks stay untouched.
        If m_newrecord.Actions.Count = 0 Then
            ASSERT_Util.ASSERT(False, "EndUndoRecord() has been called for an empty record.")
            m_newrecord = Nothing
            Return False
        End If


        ' Redo history is cleared only when a non-empty record is actually committed.
        m_undostack.Push(m_newrecord)
        TrimUndoStack()
        m_newrecord = Nothing

        Me.ClearRedo()

        Return True
    End Function

#End Region

#Region "Private Core"

    ''' <summary>
    ''' This is non-Nothing exactly while a complex record is open; RecordingInProgress reads it.
    ''' </summary>
    Protected m_newrecord As EH_ComplexUndoRecord

    ''' <summary>
    ''' Drops the oldest undo records so that no more than MaxRecords remain.
    ''' </summary>
    Private Sub TrimUndoStack()
        If m_undostack.Count <= m_max Then Exit Sub
        Dim arr As IEH_UndoAction() = m_undostack.ToArray
        m_undostack.Clear()
        For i As Integer = m_max - 1 To 0 Step -1
            m_undostack.Push(arr(i))
        Next
    End Sub

#End Region

#Region "Undo and redo itself"

    Public Function PerformUndo() As Boolean
        Return False
    End Function
    Public Function PerformRedo() As Boolean
        Return False
    End Function

#End Region

End Class

End Namespace
