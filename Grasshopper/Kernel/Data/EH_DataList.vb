' Holds a list of goo values of type T, tagged with an EH_DataIndex path. The constructors copy
' items into a list owned by this object, but the index is a structure assignment, so its path
' array is shared with the source. Data returns the live list, so changes made through it change
' this object directly.
Namespace Kernel.Data
  ''' <summary>
  ''' Defines a simple datalist.
  ''' </summary>
  Public Class EH_DataList(Of T As Types.IEH_Goo)
    Implements IEH_DataList(Of T)
    Protected m_data As New List(Of T)
    Protected m_index As EH_DataIndex

#Region " Constructors "
    Public Sub New(ByVal nIndex As EH_DataIndex)
      m_index = nIndex
    End Sub
    Public Sub New(ByVal nIndex As EH_DataIndex, ByVal data As List(Of T))
      m_index = nIndex
      If (Not data Is Nothing) Then Me.m_data.AddRange(data)
    End Sub
    ''' <summary>
    ''' The items are copied into a new list, but nOther's index is assigned as a structure, so both
    ''' lists share one path array.
    ''' </summary>
    Public Sub New(ByVal nOther As EH_DataList(Of T))
      m_index = nOther.m_index
      If (Not nOther.m_data Is Nothing) Then Me.m_data.AddRange(nOther.m_data)
    End Sub
#End Region

#Region " Properties "
    Public Property Index() As EH_DataIndex Implements IEH_DataList.Index
      Get
        Return m_index
      End Get
      Set(ByVal value As EH_DataIndex)
        m_index = value
      End Set
    End Property

    Public ReadOnly Property DataCount() As Integer Implements IEH_DataList.DataCount
      Get
        Return m_data.Count
      End Get
    End Property

    Public Property Capacity() As Integer Implements IEH_DataList.Capacity
      Get
        Return m_data.Capacity
      End Get
      Set(ByVal value As Integer)
        ' Capacity cannot drop below the current count. A smaller request is raised to Count,
        ' because List rejects a capacity below its count.
        value = Math.Max(value, m_data.Count)
        m_data.Capacity = value
      End Set
    End Property
    Public Sub TrimExcess() Implements IEH_DataList.TrimExcess
      m_data.TrimExcess()
    End Sub

    Private ReadOnly Property IEH_DataList_Data() As System.Collections.IList Implements IEH_DataList.Data
      Get
        'this property is implemented explicitly as a private member to
        'discourage casts to the IEH_DataList Interface.
        Return m_data
      End Get
    End Property

    Public ReadOnly Property Data() As List(Of T)
      Get
        Return m_data
      End Get
    End Property

    ''' <summary>
    ''' Throws EH_DataListException when i is at or past DataCount, and returns False when the
    ''' stored item is Nothing.
    ''' </summary>
    Public Function GetData(Of Q)(ByVal i As Integer, ByRef target As Q) As Boolean Implements IEH_DataList.GetData
      If i >= m_data.Count Then Throw New EH_DataListException("Index out of range", "EH_DataList(Of T).GetData(Of Q)()")
      Dim obj As T = m_data(i)
      If obj Is Nothing Then Return False
    End Function
    Public Property Item(ByVal i As Integer) As T Implements IEH_DataList(Of T).Item
      Get
        Return m_data(i)
      End Get
      Set(ByVal value As T)
        m_data(i) = value
      End Set
    End Property

#End Region

#Region " Appending methods "
    Public Function AppendData(ByVal data As Object) As Boolean
    End Function

    ''' <summary>
    ''' Adds the value as given, including Nothing, and reports True.
    ''' </summary>
    Public Function AppendData(ByVal data As T) As Boolean
      m_data.Add(data)
      Return True
    End Function
#End Region

  End Class


End Namespace
