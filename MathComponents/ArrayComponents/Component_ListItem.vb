' Returns one item of a list, chosen by an integer index that can optionally be wrapped. The index
' and the wrap flag are read first, then the list. A missing input or an empty list ends the solve
' with no output. An index that still lies outside 0 to Count - 1 produces an error message
' instead of an item.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.GUI.HTML

Namespace ArrayComponents

  Public Class Component_ListItem
    Inherits EH_Component

    Public Sub New()
      MyBase.New("List Item", "Item", "Retrieve a specific item from a list.", "Logic", "List")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
      pManager.Register_GenericParam("List", "L", "Base list", True)
      pManager.Register_IntegerParam("Index", "i", "Item index", False)
      pManager.Register_BooleanParam("Wrap", "W", "Wrap index to list bounds", False, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
      pManager.Register_GenericParam("Element", "E", "Item at {i'}")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

      Dim iIndex As EH_Integer = Nothing
      Dim bWrap As EH_Boolean = Nothing
      If Not iData.GetData(Of EH_Integer)(1, iIndex) Then Return
      If Not iData.GetData(Of EH_Boolean)(2, bWrap) Then Return

      Dim iItems As List(Of EH_Object) = New List(Of EH_Object)
      If Not iData.GetDataList(Of EH_Object)(0, iItems) Then Return
      ' Returning on an empty list also means WrapInteger is never called with a count of zero.
      If iItems.Count = 0 Then Return

      ' The wrapped value replaces iIndex as a new EH_Integer, and the range checks below still
      ' run on it, so they guard both the wrapped and the unwrapped path; with three items and
      ' Wrap off, index 3 fails the upper check.
      If bWrap Then iIndex = New EH_Integer(EH_MathUtil.WrapInteger(iIndex.Value, iItems.Count))
      If iIndex.Value < 0 Then AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Supplied index too low, no possible solution") : Return
      If iIndex.Value >= iItems.Count Then AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Supplied index too high, no possible solution") : Return

      iData.SetData(0, iItems(iIndex.Value))

    End Sub


    Public Overrides ReadOnly Property Icon_24x24 As Bitmap
      Get
        Return My.Resources.Default_24x24_ArrayIndex
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{285DDD8A-5398-4a3e-B3C2-361025711A51}")
      End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription As String
      Get
        Return Me.Description & " Elements in a list are identified by their index. The first element is stored at index zero, the second element is stored at " & _
          "index one and so on and so forth. This component allows you to extract a single item from a list by index. <BR><BR> If Wrap equals true, then the index " & _
          "is always remapped (tiled) to be within the valid range of indices."
      End Get
    End Property

  End Class
End Namespace
