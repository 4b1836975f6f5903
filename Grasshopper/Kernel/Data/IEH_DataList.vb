Namespace Kernel.Data

  ''' <summary>A list of data at one index of a data tree, without its item type.</summary>
  Public Interface IEH_DataList
    Property Index() As EH_DataIndex
    ReadOnly Property DataCount() As Integer
    Property Capacity() As Integer
    Sub TrimExcess()
    ReadOnly Property Data() As System.Collections.IList
    Function GetData(Of Q)(ByVal i As Integer, ByRef target As Q) As Boolean
  End Interface

  ''' <summary>A list of data of type T at one index of a data tree.</summary>
  Public Interface IEH_DataList(Of T As Types.IEH_Goo)
    Inherits IEH_DataList
    Property Item(ByVal i As Integer) As T
  End Interface

  ''' <summary>Thrown by EH_DataList on a bad access; Source names the member that threw.</summary>
  Public Class EH_DataListException
    Inherits Exception

    Public Sub New(ByVal message As String, ByVal source As String)
      MyBase.New(message)
      Me.Source = source
    End Sub
  End Class

End Namespace
