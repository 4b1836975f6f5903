' Value type holding a path of integers (one per dimension) plus a cursor, m_offset, into that
' path. Equality, ordering and CompareTo look only at the path, never at the offset: elements are
' compared in turn, and when one path is a prefix of the other the shorter sorts first. A plain
' assignment of this structure copies the array reference, so both copies share one path. The copy
' constructors and the + and - operators clone the array instead.
Option Explicit On
Option Strict On
Namespace Kernel.Data
  Public Structure EH_DataIndex
    Implements System.IComparable(Of EH_DataIndex)

#Region "members"
    ''' <summary>
    ''' The path. Nothing means zero dimensions, which IndexCount reports as 0.
    ''' </summary>
    Private m_indexspace() As Integer
    ''' <summary>
    ''' Cursor used by Index, NextIndex, PrevIndex, IsFirst and IsLast. It is never range-checked,
    ''' so a bad offset fails only when an element is read or written.
    ''' </summary>
    Private m_offset As Integer
#End Region

#Region "constructors and destructors"
    Public Sub New(ByVal index As Integer)
      m_indexspace = New Integer() {index}
      m_offset = 0
    End Sub
    ''' <summary>
    ''' Stores the caller's array without copying it, so later changes the caller makes to that
    ''' array show up in this index.
    ''' </summary>
    Public Sub New(ByVal indices() As Integer)
      m_indexspace = indices
      m_offset = 0
    End Sub
    Public Sub New(ByVal indices() As Integer, ByVal n_offset As Integer)
      m_indexspace = indices
      m_offset = n_offset
    End Sub
    ''' <summary>
    ''' Clones the array so this index can be edited without changing Other. If Other has no path,
    ''' this one has none either.
    ''' </summary>
    Public Sub New(ByVal Other As EH_DataIndex)
      If Other.m_indexspace IsNot Nothing Then m_indexspace = CType(Other.m_indexspace.Clone, Integer())
      m_offset = Other.m_offset
    End Sub
    Public Sub New(ByVal Other As EH_DataIndex, ByVal n_offset As Integer)
      If Other.m_indexspace IsNot Nothing Then m_indexspace = CType(Other.m_indexspace.Clone, Integer())
      m_offset = n_offset
    End Sub
#End Region

#Region "operators"
    ''' <summary>
    ''' Returns a copy with a cloned path and a shifted offset, and leaves the original unchanged.
    ''' For example, offset 1 plus 2 gives a copy at offset 3.
    ''' </summary>
    Public Shared Operator +(ByVal left As EH_DataIndex, ByVal right As Integer) As EH_DataIndex
      Return New EH_DataIndex(left, left.Offset + right)
    End Operator
    Public Shared Operator -(ByVal left As EH_DataIndex, ByVal right As Integer) As EH_DataIndex
      Return New EH_DataIndex(left, left.Offset - right)
    End Operator

    ''' <summary>
    ''' The offset is ignored, so {0,2} at offset 0 equals {0,2} at offset 1. A Nothing path equals
    ''' an empty array, because both have an IndexCount of 0.
    ''' </summary>
    Public Shared Operator =(ByVal A As EH_DataIndex, ByVal B As EH_DataIndex) As Boolean
      Dim nA As Integer = A.IndexCount
      Dim nB As Integer = B.IndexCount
      If nA <> nB Then Return False 'fast fail
      If nA = 0 Then Return True

      For i As Integer = 0 To nA - 1
        If A.m_indexspace(i) <> B.m_indexspace(i) Then Return False
      Next
      Return True
    End Operator
    Public Shared Operator <>(ByVal A As EH_DataIndex, ByVal B As EH_DataIndex) As Boolean
      Dim nA As Integer = A.IndexCount
      Dim nB As Integer = B.IndexCount
      If nA <> nB Then Return True 'fast fail
      If nA = 0 Then Return False

      For i As Integer = 0 To nA - 1
        If A.m_indexspace(i) <> B.m_indexspace(i) Then Return True
      Next
      Return False
    End Operator
    ''' <summary>
    ''' Lexicographic order. When A is shorter and matches B's prefix, A is less: {0,1} &lt; {0,1,4}
    ''' is True, while {0,2} &lt; {0,1,4} is False because 2 &gt; 1 at the second element. An empty
    ''' path is less than any non-empty path.
    ''' </summary>
    Public Shared Operator <(ByVal A As EH_DataIndex, ByVal B As EH_DataIndex) As Boolean
      Dim nA As Integer = A.IndexCount
      Dim nB As Integer = B.IndexCount
      If nA < nB Then
        If nA = 0 Then Return True
        For i_a As Integer = 0 To nA - 1
          If A.m_indexspace(i_a) < B.m_indexspace(i_a) Then Return True
          If A.m_indexspace(i_a) > B.m_indexspace(i_a) Then Return False
        Next
        'still retain equality
        Return True
      ElseIf nA > nB Then
        If nB = 0 Then Return False
        For i_b As Integer = 0 To nB - 1
          If A.m_indexspace(i_b) < B.m_indexspace(i_b) Then Return True
          If A.m_indexspace(i_b) > B.m_indexspace(i_b) Then Return False
        Next
        'still retain equality
        Return False
      End If

      If nA = 0 Then Return False

      For i As Integer = 0 To nA - 1
        If A.m_indexspace(i) < B.m_indexspace(i) Then Return True
        If A.m_indexspace(i) > B.m_indexspace(i) Then Return False
      Next
      Return False
    End Operator
    ''' <summary>
    ''' Mirror of &lt;. A longer path that matches the shorter one's prefix is greater, an empty
    ''' path is never greater, and equal paths return False.
    ''' </summary>
    Public Shared Operator >(ByVal A As EH_DataIndex, ByVal B As EH_DataIndex) As Boolean
      Dim nA As Integer = A.IndexCount
      Dim nB As Integer = B.IndexCount
      If nA < nB Then
        If nA = 0 Then Return False
        For i_a As Integer = 0 To nA - 1
          If A.m_indexspace(i_a) < B.m_indexspace(i_a) Then Return False
          If A.m_indexspace(i_a) > B.m_indexspace(i_a) Then Return True
        Next
        'still retain equality
        Return False
      ElseIf nA > nB Then
        If nB = 0 Then Return True
        For i_b As Integer = 0 To nB - 1
          If A.m_indexspace(i_b) < B.m_indexspace(i_b) Then Return False
          If A.m_indexspace(i_b) > B.m_indexspace(i_b) Then Return True
        Next
        'still retain equality
        Return True
      End If

      If nA = 0 Then Return False

      For i As Integer = 0 To nA - 1
        If A.m_indexspace(i) < B.m_indexspace(i) Then Return False
        If A.m_indexspace(i) > B.m_indexspace(i) Then Return True
      Next
      Return False
    End Operator
#End Region

#Region "methods"
    ''' <summary>
    ''' Returns 0 only when the paths match element by element. Otherwise the result follows &lt;,
    ''' so sorting orders by path alone.
    ''' </summary>
    Public Function CompareTo(ByVal other As EH_DataIndex) As Integer Implements System.IComparable(Of EH_DataIndex).CompareTo
      If Me = other Then Return 0
      If Me < other Then Return -1
      Return 1
    End Function

    ''' <summary>
    ''' Moves only the cursor, with no bounds check.
    ''' </summary>
    Public Sub Increment()
      m_offset += 1
    End Sub
    Public Sub Decrement()
      m_offset -= 1
    End Sub


    ''' <summary>
    ''' Appends a new last dimension: {0,3} with i = 5 becomes {0,3,5}. Array.Resize puts a new
    ''' array in the field, so a structure copy that shared the old array keeps the old path.
    ''' </summary>
    Public Sub AddDimension(ByVal i As Integer)
      If m_indexspace Is Nothing Then
        m_indexspace = New Integer() {i}
      Else
        Dim nSpace As Integer = m_indexspace.Length
        System.Array.Resize(m_indexspace, nSpace + 1)
        m_indexspace(nSpace) = i
      End If
    End Sub
    ''' <summary>
    ''' Removes the last dimension. Removing the only dimension sets the path to Nothing, so
    ''' IndexCount becomes 0.
    ''' </summary>
    Public Sub CullDimension()
      If m_indexspace Is Nothing Then Exit Sub

      Dim nSpace As Integer = m_indexspace.Length
      If nSpace <= 1 Then
        m_indexspace = Nothing
      Else
        System.Array.Resize(m_indexspace, nSpace - 1)
      End If
    End Sub
#End Region

#Region "properties"
    Public ReadOnly Property IsFirst() As Boolean
      Get
        Return (m_offset = 0)
      End Get
    End Property
    ''' <summary>
    ''' True when the cursor sits on the last element, for example offset 2 on a path of length 3.
    ''' False when there is no path.
    ''' </summary>
    Public ReadOnly Property IsLast() As Boolean
      Get
        If (m_indexspace Is Nothing) Then Return False
        Return (m_offset = m_indexspace.GetUpperBound(0))
      End Get
    End Property
    ''' <summary>
    ''' Element at the cursor. Reading or writing it fails with a null or out-of-range array access
    ''' when the path is Nothing or the offset lies outside it.
    ''' </summary>
    Public Property Index() As Integer
      Get
        Return m_indexspace(m_offset)
      End Get
      Set(ByVal value As Integer)
        m_indexspace(m_offset) = value
      End Set
    End Property
    ''' <summary>
    ''' Relative to the cursor: at offset 2, relative_offset -1 addresses element 1.
    ''' </summary>
    Public Property Index(ByVal relative_offset As Integer) As Integer
      Get
        Return m_indexspace(m_offset + relative_offset)
      End Get
      Set(ByVal value As Integer)
        m_indexspace(m_offset + relative_offset) = value
      End Set
    End Property
    Public Property NextIndex() As Integer
      Get
        Return m_indexspace(m_offset + 1)
      End Get
      Set(ByVal value As Integer)
        m_indexspace(m_offset + 1) = value
      End Set
    End Property
    Public Property PrevIndex() As Integer
      Get
        Return m_indexspace(m_offset - 1)
      End Get
      Set(ByVal value As Integer)
        m_indexspace(m_offset - 1) = value
      End Set
    End Property
    ''' <summary>
    ''' Addresses the path directly and ignores the cursor.
    ''' </summary>
    Public Property AbsoluteIndex(ByVal abs_offset As Integer) As Integer
      Get
        Return m_indexspace(abs_offset)
      End Get
      Set(ByVal value As Integer)
        m_indexspace(abs_offset) = value
      End Set
    End Property
    Public Property Offset() As Integer
      Get
        Return m_offset
      End Get
      Set(ByVal value As Integer)
        m_offset = value
      End Set
    End Property
    ''' <summary>
    ''' Returns and stores the array itself, not a copy, so edits through it change this index.
    ''' </summary>
    Public Property StructurePath() As Integer()
      Get
        Return m_indexspace
      End Get
      Set(ByVal value As Integer())
        m_indexspace = value
      End Set
    End Property
    Public ReadOnly Property IndexCount() As Integer
      Get
        If m_indexspace Is Nothing Then
          Return 0
        Else
          Return m_indexspace.Length
        End If
      End Get
    End Property
#End Region

  End Structure
End Namespace
