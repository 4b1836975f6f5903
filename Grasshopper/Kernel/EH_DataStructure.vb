Imports System
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types


Namespace Kernel

  ''' <summary>
  ''' Identifies a very specific data-structure item in terms of level and location.
  ''' </summary>
  Public Class EH_DataStructureIndex

#Region "members"
    Private m_indices As Integer()
    Private m_offset As Integer
#End Region

#Region "constructors"
    ''' <summary>
    ''' Initializes a new instance of the <see cref="EH_DataStructureIndex">EH_DataStructureIndex</see> class for a 1-dimensional data item.
    ''' </summary>
    ''' <param name="nIndex">0-based index of the item.</param>
    Public Sub New(ByVal nIndex As Integer)
      m_indices = New Integer() {nIndex}
      m_offset = 0
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="EH_DataStructureIndex">EH_DataStructureIndex</see> class for an n-dimensional data item.
    ''' </summary>
    ''' <param name="nIndices">An array of 0-based indices for each dimension.</param>
    Public Sub New(ByVal nIndices As Integer())
      ' The array is copied, so later changes to the caller's array do not reach this index. An
      ' empty array gives an index with no dimensions.
      If ((nIndices IsNot Nothing)) Then
        ReDim m_indices(nIndices.GetUpperBound(0))
        nIndices.CopyTo(m_indices, 0)
      Else
        m_indices = Nothing
      End If
      m_offset = 0
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="EH_DataStructureIndex">EH_DataStructureIndex</see> class for a selected dimension in an n-dimensional data item.
    ''' </summary>
    ''' <param name="nIndices">An array of 0-based indices for each dimension in the n-dimensional data item.</param>
    ''' <param name="nOffset">The dimension to select.</param>
    Public Sub New(ByVal nIndices As Integer(), ByVal nOffset As Integer)
      Me.New(nIndices)
      m_offset = nOffset
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="EH_DataStructureIndex">EH_DataStructureIndex</see> class that is a duplicate of an existing <see cref="EH_DataStructureIndex">EH_DataStructureIndex</see> class.
    ''' </summary>
    Public Sub New(ByVal iOther As EH_DataStructureIndex)
      Me.New(iOther.m_indices, iOther.m_offset)
    End Sub
#End Region

#Region "properties"
    ''' <summary>
    ''' Gets a value indicating whether this instance is an empty index item.
    ''' </summary>
    Public ReadOnly Property IsEmpty() As Boolean
      Get
        If (m_indices Is Nothing) Then Return True
        ' Empty means a null array or offset -1. An Invalid index is also empty because its array
        ' is null.
        If (m_offset = -1) Then Return True
        Return False
      End Get
    End Property
    ''' <summary>
    ''' Creates a new empty index.
    ''' </summary>
    Public Shared Function Empty() As EH_DataStructureIndex
      Return New EH_DataStructureIndex(CType(Nothing, Integer()), -1)
    End Function

    ''' <summary>
    ''' Gets a value indicating whether this instance is a valid index item.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean
      Get
        ' Only the pair made by Invalid fails. Empty stays valid.
        If (m_indices Is Nothing AndAlso m_offset = Int32.MinValue) Then Return False
        Return True
      End Get
    End Property
    ''' <summary>
    ''' Creates a new invalid index.
    ''' </summary>
    Public Shared Function Invalid() As EH_DataStructureIndex
      Return New EH_DataStructureIndex(CType(Nothing, Integer()), Int32.MinValue)
    End Function

    ''' <summary>
    ''' Gets or sets the currently selected dimension.
    ''' </summary>
    Public Property Offset() As Integer
      Get
        Return m_offset
      End Get
      Set(ByVal value As Integer)
        m_offset = value
      End Set
    End Property

    ''' <summary>
    ''' Gets or sets the entire array of indices for an n-dimensional data item.
    ''' </summary>
    Public Property Indices() As Integer()
      Get
        ' The getter and setter share the array itself rather than a copy.
        Return m_indices
      End Get
      Set(ByVal value As Integer())
        m_indices = value
      End Set
    End Property

    ''' <summary>
    ''' Gets or sets the index at the currently selected dimension.
    ''' </summary>
    Public Property Index() As Integer
      Get
        ' Throws if the array is null or the offset lies outside it, which includes Empty and
        ' Invalid indices.
        Return m_indices(m_offset)
      End Get
      Set(ByVal value As Integer)
        m_indices(m_offset) = value
      End Set
    End Property
    ''' <summary>
    ''' Gets or sets the first index.
    ''' </summary>
    Public Property FirstIndex() As Integer
      Get
        Return m_indices(0)
      End Get
      Set(ByVal value As Integer)
        m_indices(0) = value
      End Set
    End Property
    ''' <summary>
    ''' Gets or sets the last index.
    ''' </summary>
    Public Property LastIndex() As Integer
      Get
        Return m_indices(m_indices.Length - 1)
      End Get
      Set(ByVal value As Integer)
        m_indices(m_indices.Length - 1) = value
      End Set
    End Property

    ''' <summary>
    ''' Gets a value indicating whether this is the first index component.
    ''' </summary>
    Public ReadOnly Property IsFirst() As Boolean
      Get
        Return m_offset = 0
      End Get
    End Property
    ''' <summary>
    ''' Gets a value indicating whether this is the last index component.
    ''' </summary>
    Public ReadOnly Property IsLast() As Boolean
      Get
        Return m_offset = m_indices.GetUpperBound(0)
      End Get
    End Property

#End Region

#Region "methods"
    ''' <summary>
    ''' Overrides the default ToString method and formats this instance for display.
    ''' </summary>
    Public Overrides Function ToString() As String
      ' Output looks like {0,2}. An empty index shows a single ×.
      If (Me.IsEmpty) Then Return "×"

      Dim str As String = String.Empty
      For i As Integer = 0 To m_indices.Length - 1
        str += CStr(m_indices(i))
        If (i < m_indices.Length - 1) Then str += ","
      Next
      Return String.Format("{{{0}}}", str)
    End Function

    ''' <summary>
    ''' Increments the offset to the next index. IsLast should be false before calling this method.
    ''' </summary>
    Public Function Increment() As EH_DataStructureIndex
      If (Me.IsLast) Then Throw New Exception("EH_DataStructureIndex cannot be incremented")
      ' Returns a new index with a copied array and leaves this instance unchanged.
      Return New EH_DataStructureIndex(m_indices, m_offset + 1)
    End Function
    ''' <summary>
    ''' Decrements the offset to the previous index. IsFirst should be false before calling this method.
    ''' </summary>
    Public Function Decrement() As EH_DataStructureIndex
      If (Me.IsFirst) Then Throw New Exception("EH_DataStructureIndex cannot be decremented")
      Return New EH_DataStructureIndex(m_indices, m_offset - 1)
    End Function

    ''' <summary>
    ''' Adds an extra dimension to the index.
    ''' </summary>
    ''' <remarks>Calling AppendDimension on an index that looks like {0,0} will change it into {0,0,v}.</remarks>
    Public Sub AppendDimension(ByVal v As Integer)
      If ((m_indices Is Nothing)) Then
        m_indices = New Integer() {v}
        m_offset = 0
        Return
      End If
      ' Grows the array by one. The new last slot takes v, and the selected dimension stays where
      ' it was.
      ReDim Preserve m_indices(m_indices.Length)
      m_indices(m_indices.Length - 1) = v
      ' A negative offset, as in Empty or Invalid, is reset to select the first dimension.
      If ((m_offset < 0)) Then m_offset = 0
    End Sub
#End Region
  End Class

  ''' <summary>
  ''' Encapsulates data-tree branches.
  ''' </summary>
  Public Class EH_DataStructure(Of T As IEH_Goo)
    Implements IEH_DataStructure

#Region "members"
    ''' <summary>
    ''' Data items and child branches. Either list may be Nothing, and both may contain Nothing
    ''' entries left as padding by the append methods.
    ''' </summary>
    Protected m_D As List(Of T)
    Protected m_C As List(Of EH_DataStructure(Of T))
#End Region

#Region "constructors"
    ''' <summary>
    ''' Creates a new, empty instance.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Public Sub New()
    End Sub

#End Region

#Region "properties"
    Public ReadOnly Property Kind() As EH_DataStructureKind Implements IEH_DataStructure.Kind
      Get
        ' m_D is checked first, so a node holding both lists reports Leaf.
        If (m_D IsNot Nothing) Then Return EH_DataStructureKind.Leaf
        If (m_C IsNot Nothing) Then Return EH_DataStructureKind.Twig
        Return EH_DataStructureKind.Empty
      End Get
    End Property
    Public ReadOnly Property BranchCount() As Integer Implements IEH_DataStructure.BranchCount
      Get
        If (m_C Is Nothing) Then Return 0
        Return m_C.Count
      End Get
    End Property
    Public ReadOnly Property DataCount() As Integer Implements IEH_DataStructure.DataCount
      Get
        If (m_D Is Nothing) Then Return 0
        Return m_D.Count
      End Get
    End Property

    ''' <summary>
    ''' Both lists are returned directly and may be Nothing.
    ''' </summary>
    Public ReadOnly Property BranchIList() As IList Implements IEH_DataStructure.BranchIList
      Get
        Return m_C
      End Get
    End Property
    Public ReadOnly Property DataIList() As IList Implements IEH_DataStructure.DataIList
      Get
        Return m_D
      End Get
    End Property
#End Region

#Region "methods"
    ''' <summary>
    ''' Determines whether a branch exists at the specified index.
    ''' </summary>
    ''' <param name="index">The <see cref="EH_DataStructureIndex">index</see> to check.</param>
    ''' <param name="ref_branch">The branch if found; otherwise, undefined.</param>
    ''' <returns>True if the branch exists; otherwise false.</returns>
    Public Function BranchExists(ByVal index As EH_DataStructureIndex, Optional ByRef ref_branch As IEH_DataStructure = Nothing) As Boolean Implements IEH_DataStructure.BranchExists
      ' Index is read before any check, so an offset outside the index array throws even when this
      ' node has no branches.
      Dim Idx As Integer = index.Index

      If (m_C Is Nothing) Then Return False
      If (m_C.Count <= Idx) Then Return False

      If (index.IsLast) Then
        ' A padded slot still counts as found, with ref_branch set to Nothing.
        ref_branch = m_C(Idx)
        Return True

      Else
        If (m_C(Idx) Is Nothing) Then Return False
        Dim rec As Boolean
        ' The caller's index is moved one level deeper for the recursive call and moved back on
        ' return.
        index.Offset += 1
        rec = m_C(Idx).BranchExists(index, ref_branch)
        index.Offset -= 1
        Return rec
      End If

    End Function

    ''' <summary>
    ''' Determines whether data exists at the specified index.
    ''' </summary>
    ''' <param name="index">The <see cref="EH_DataStructureIndex">index</see> to check.</param>
    ''' <param name="ref_goo">If found, a reference to the data; otherwise, undefined.</param>
    ''' <returns>True if the data exists; otherwise false.</returns>
    Public Function DataExists(ByVal index As EH_DataStructureIndex, Optional ByRef ref_goo As IEH_Goo = Nothing) As Boolean Implements IEH_DataStructure.DataExists
      Dim Idx As Integer = index.Index
      If (index.IsLast) Then
        If (m_D Is Nothing) Then Return False
        ' Nothing padding in m_D still counts as found, with ref_goo set to Nothing.
        If (m_D.Count <= Idx) Then Return False

        ref_goo = m_D(Idx)
        Return True

      Else
        If (m_C Is Nothing) Then Return False
        If (m_C.Count <= Idx) Then Return False
        If (m_C(Idx) Is Nothing) Then Return False

        Dim rec As Boolean
        index.Offset += 1
        rec = m_C(Idx).DataExists(index, ref_goo)
        index.Offset -= 1
        Return rec

      End If

    End Function

    ''' <summary>
    ''' Determines whether any item is at the specified index.
    ''' </summary>
    ''' <param name="index">The <see cref="EH_DataStructureIndex">index</see> to check.</param>
    ''' <returns>True if anything exists at the index; otherwise false.</returns>
    Public Function NodeExists(ByVal index As EH_DataStructureIndex) As Boolean Implements IEH_DataStructure.NodeExists
      If (Me.BranchExists(index)) Then Return True
      If (Me.DataExists(index)) Then Return True
      Return False
    End Function

    ''' <summary>
    ''' Clears both branches and data.
    ''' </summary>
    Public Sub Clear() Implements IEH_DataStructure.Clear
      ' Data is dropped here, but the branch list and its emptied children stay, so a node that
      ' had branches still reports Twig.
      If (m_D IsNot Nothing) Then m_D.Clear()
      m_D = Nothing

      If (m_C IsNot Nothing) Then
        For Each B As EH_DataStructure(Of T) In m_C
          If (B IsNot Nothing) Then B.Clear()
        Next
      End If
    End Sub


    ''' <summary>
    ''' Moves all data to level 0. This method does nothing if this level has no branches.
    ''' </summary>
    Public Sub Flatten()
      ' Data is collected depth first in branch order and appended after any data already on this
      ' level. The branches are then dropped.
      If (m_C Is Nothing) Then Return
      If (m_D Is Nothing) Then m_D = New List(Of T)
      For Each B As EH_DataStructure(Of T) In m_C
        If (B IsNot Nothing) Then B.Flatten_Recursive(m_D)
      Next
      m_C = Nothing
    End Sub
    Private Sub Flatten_Recursive(ByVal list As List(Of T))
      If (m_D IsNot Nothing) Then list.AddRange(m_D)
      If (m_C Is Nothing) Then Return
      For Each B As EH_DataStructure(Of T) In m_C
        If (B IsNot Nothing) Then B.Flatten_Recursive(list)
      Next
    End Sub
    ''' <summary>
    ''' Moves all data at this level to the level below, if any. This method does nothing if this level has branches.
    ''' </summary>
    Public Sub Extrude()

      ' Each item becomes its own branch holding that item at data index 0. For example, data [a,
      ' b] turns into branches 0 = [a] and 1 = [b].
      If (m_C IsNot Nothing) Then Return
      m_C = New List(Of EH_DataStructure(Of T))

      If (m_D IsNot Nothing) Then
        Dim B As EH_DataStructure(Of T)
        For Each d As T In m_D
          B = New EH_DataStructure(Of T)()
          B.AppendData(d, 0)
          m_C.Add(B)
        Next
        m_D.Clear()
        m_D = Nothing
      End If
    End Sub

    Protected Sub EnsureBranch(ByVal at_index As Integer)
      ' Existing data is extruded first, so branches are never added beside live data.
      If (m_D IsNot Nothing) Then Extrude()

      If (m_C Is Nothing) Then m_C = New List(Of EH_DataStructure(Of T))
      ' Missing slots are padded with Nothing, and only the requested slot gets a branch. With 2
      ' branches and at_index 4, slots 2 and 3 stay Nothing.
      If (m_C.Count <= at_index) Then
        For i As Integer = m_C.Count To at_index
          m_C.Add(Nothing)
        Next
      End If
      If (m_C(at_index) Is Nothing) Then m_C(at_index) = New EH_DataStructure(Of T)
    End Sub

    ''' <summary>
    ''' Appends a new item to the current level of the data tree.
    ''' </summary>
    ''' <param name="data">The item to append.</param>
    ''' <param name="index">The data index in this branch.</param>
    Public Sub AppendData(ByVal data As T, ByVal index As Integer)
      If (m_C IsNot Nothing) Then
        EnsureBranch(index)
        ' In a branched node the item goes at the end of branch index, not at a data position.
        m_C(index).AppendData(data, m_C(index).DataCount)
      Else
        If (m_D Is Nothing) Then m_D = New List(Of T)
        ' Gaps up to index are filled with Nothing so the item lands exactly at index.
        If (m_D.Count <= index) Then
          For i As Integer = m_D.Count To index
            m_D.Add(Nothing)
          Next
          m_D(index) = data
        Else
          If (m_D(index) IsNot Nothing) Then
            ' An occupied slot forces this level to branch, and the retry then appends behind the
            ' existing item. For example, data [a] plus b at 0 gives branch 0 = [a, b].
            Extrude()
            AppendData(data, index)
          Else
            m_D(index) = data
          End If
        End If
      End If
    End Sub
    ''' <summary>
    ''' Appends a new item to the datatree.
    ''' </summary>
    ''' <param name="data">The item to append.</param>
    ''' <param name="index">The data index to append at the current level.</param>
    Public Sub AppendData(ByVal data As T, ByVal index As EH_DataStructureIndex)
      Dim idx As Integer = index.Index
      Dim off As Integer = index.Offset

      If (m_C IsNot Nothing OrElse Not index.IsLast) Then
        Me.EnsureBranch(idx)
        If (index.IsLast) Then
          m_C(idx).AppendData(data, m_C(idx).DataCount)

        Else
          index.Offset += 1
          m_C(idx).AppendData(data, index)
          index.Offset -= 1
        End If

      Else

        If (m_D Is Nothing) Then m_D = New List(Of T)
        If (m_D.Count <= idx) Then
          For i As Integer = m_D.Count To idx
            m_D.Add(Nothing)
          Next
          m_D(idx) = data
        Else
          If (m_D(idx) IsNot Nothing) Then
            Me.Extrude()
            AppendData(data, index)
          Else
            m_D(idx) = data
          End If
        End If
      End If
    End Sub
#End Region

  End Class

End Namespace
