' Outputs the number of items in the connected list as an integer.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.GUI.HTML

Namespace ArrayComponents
  Public Class Component_ListLength
    Inherits EH_Component

    Public Sub New()
      MyBase.New("List Length", "Lng", "Measure the length of a list.", "Logic", "List")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
      pManager.Register_GenericParam("List", "L", "Base list", True)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
      pManager.Register_IntegerParam("Length", "L", "Number of items in L")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

      Dim iList As New List(Of EH_Object)
      ' A failed fetch returns with no output, but a successful fetch of an empty list still
      ' outputs 0, because there is no Count check before SetData.
      If Not iData.GetDataList(Of EH_Object)(0, iList) Then Return

      ' The items are only counted and their contents are never inspected, so any data type gives
      ' the same length.
      iData.SetData(0, iList.Count)

    End Sub

    Public Overrides ReadOnly Property Icon_24x24 As Bitmap
      Get
        Return My.Resources.Default_24x24_ListLength
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{1817FD29-20AE-4503-B542-F0FB651E67D7}")
      End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription As String
      Get
        Return Me.Description & " Elements in a list are identified by their index. The first element is stored at index zero, the second element is stored at " & _
          "index one and so on and so forth. The highest possible index in a list equals the length of the list minus one."
      End Get
    End Property

  End Class
End Namespace
