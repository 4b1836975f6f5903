' Three components route items from a generic input into one of two outputs according to Boolean
' values. The first obsolete variant reads a whole list and one flag and sends every item to the
' same output. The second obsolete variant reads one item and one flag per solve.
' Component_Dispatch pairs each list item with an entry of a repeating Boolean pattern. Every
' SolveInstance fetches its inputs first and returns with no output as soon as a fetch fails, and
' each SetData call on an output index adds one more item to that output.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.GUI.HTML

Namespace ArrayComponents

  Public Class Component_BooleanDataSplit_OBSOLETE
    Inherits EH_Component

    Public Sub New()
      MyBase.New("Split [OBSOLETE]", "Split", "This componet is OBSOLETE. It has ben replaced", "Logic", "Sets")
    End Sub

    Public Overrides ReadOnly Property ExposeInUI As Boolean
      Get
        Return False
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
      pManager.Register_GenericParam("Data", "D", "Input data stream", True)
      pManager.Register_BooleanParam("Boolean", "B", "Boolean evaluation flag", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
      pManager.Register_GenericParam("False", "F", "Output stream in case of B = False")
      pManager.Register_GenericParam("True", "T", "Output stream in case of B = True")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
      Dim bFlag As Boolean = False
      ' The flag is read before the list, so a missing flag ends the solve without the data input
      ' ever being read.
      If Not iData.GetData(Of Boolean)(1, bFlag) Then Return
      Dim iList As New List(Of Object)
      If Not iData.GetDataList(Of Object)(0, iList) Then Return

      ' Output index 1 is registered as "True" and index 0 as "False", so a True flag sends the
      ' whole list to index 1; with a list {A, B} and B = False, F receives A, B and T stays
      ' empty.
      If bFlag Then
        For Each Item As Object In iList : iData.SetData(1, Item) : Next
      Else
        For Each Item As Object In iList : iData.SetData(0, Item) : Next
      End If
    End Sub

    Public Overrides ReadOnly Property Icon_24x24 As System.Drawing.Bitmap
      Get
        Return Nothing
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        ' The GUID is a constant identity for this component type, and each class in this file
        ' returns a different one.
        Return New Guid("{FBCF0D42-C9A5-4ca5-8D5B-567FB54ABC43}")
      End Get
    End Property

  End Class

  Public Class Component_BooleanDataSplit_OBSOLETE_AS_WELL
    Inherits EH_Component

    Public Sub New()
      MyBase.New("Separate List [OBSOLETE]", "Separate", "Separate the items in a list with a custom filter.", "Logic", "Streams")
    End Sub

    Public Overrides ReadOnly Property ExposeInUI As Boolean
      Get
        Return False
      End Get
    End Property


    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
      pManager.Register_GenericParam("Data", "D", "Base list", False)
      pManager.Register_BooleanParam("Flag", "F", "Split redirection flag", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
      pManager.Register_GenericParam("True", "T", "Items for {F = True}")
      pManager.Register_GenericParam("False", "F", "Items for {F = False}")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

      Dim bFlag As EH_Boolean = Nothing
      ' Flag and data are single items here, so each solve routes exactly one item; output index 0
      ' is "True" in this class, the reverse of the class above.
      If Not iData.GetData(Of EH_Boolean)(1, bFlag) Then Return
      Dim oItem As EH_Object = Nothing
      If Not iData.GetData(Of EH_Object)(0, oItem) Then Return

      If bFlag.Value Then
        iData.SetData(0, oItem)
      Else
        iData.SetData(1, oItem)
      End If

    End Sub

    Public Overrides ReadOnly Property Icon_24x24 As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_BooleanSplit
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{1D55B516-CEEC-4bf1-8864-08C895AB2A70}")
      End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription As String
      Get
        Return Me.Description & " List separation is very similar to the [Cull Pattern] component, with the exception that both lists are provided as outputs."
      End Get
    End Property

  End Class

  Public Class Component_Dispatch
    Inherits EH_Component

    Public Sub New()
      MyBase.New("Dispatch", "Dispatch", "Dispatch the items in a list into two target lists.", "Logic", "Streams")
    End Sub


    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
      pManager.Register_GenericParam("List", "L", "List to filter", True)
      pManager.Register_BooleanParam("Dispatch pattern", "P", "Dispatch pattern", True)
      ' InputParams(1) is the pattern parameter registered on the line before, and the cast
      ' requires Register_BooleanParam to have created a Param_Boolean. Its persistent data {True,
      ' False} is the pattern used when nothing else is supplied, which gives an alternating
      ' split.
      With DirectCast(InputParams(1), Grasshopper.Kernel.Parameters.Param_Boolean)
        .AddPersistentData(True)
        .AddPersistentData(False)
      End With
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
      pManager.Register_GenericParam("List A", "A", "Dispatch target for True values")
      pManager.Register_GenericParam("List B", "B", "Dispatch target for False values")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

      Dim iList As New List(Of EH_Object)
      Dim iPattern As New List(Of EH_Boolean)

      If Not iData.GetDataList(Of EH_Object)(0, iList) Then Return
      If Not iData.GetDataList(Of EH_Boolean)(1, iPattern) Then Return

      ' An empty list has nothing to route, and an empty pattern has to be rejected because
      ' iPattern(0) would be out of range in the loop.
      If iList.Count = 0 Then Return
      If iPattern.Count = 0 Then Return

      ' index walks the pattern in step with the list and resets to zero at the pattern's end, so
      ' a short pattern repeats. With pattern {True, True, False} and five items, index runs 0, 1,
      ' 2, 0, 1, sending items 0, 1, 3 and 4 to A and item 2 to B.
      Dim index As Integer = 0
      For item As Integer = 0 To iList.Count - 1
        ' CBool turns the EH_Boolean pattern entry into a plain Boolean for the test.
        If CBool(iPattern(index)) Then
          iData.SetData(0, iList(item))
        Else
          iData.SetData(1, iList(item))
        End If

        index += 1
        If index >= iPattern.Count Then index = 0
      Next

    End Sub


    Public Overrides ReadOnly Property Icon_24x24 As Bitmap
      Get
        Return My.Resources.Default_24x24_BooleanSplit
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{D8332545-21B2-4716-96E3-8559A9876E17}")
      End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription As String
      Get
        Return Me.Description & " List dispatching is very similar to the [Cull Pattern] component, with the exception that both lists are provided as outputs.<BR><BR>" & vbCrLf & _
          "Input:<BR><BR>" & vbCrLf & _
          "List = {<i>A, B, C, D, E, F, G, H, I, J, K, L, M, N</i>}<BR>" & vbCrLf & _
          "Dispatch pattern = {<i>True, False</i>}<BR><BR>" & vbCrLf & _
          "Result:<BR><BR>" & vbCrLf & _
          "List A = {A, C, E, G, I, K, M</i>}<BR>" & vbCrLf & _
          "List B = {B, D, F, H, J, L, N</i>}"
      End Get
    End Property

  End Class

End Namespace
