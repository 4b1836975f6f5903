' Reorders a list by giving each item a random sort key drawn from a window around its own
' position, then sorting the items by those keys. The half-width of the window is the clamped
' strength times the list length, so strength 0 keeps the order and strength 1 lets any item land
' anywhere. SolveInstance reads the list, strength and seed, and handles empty and single-item
' lists early. It then builds the keys and an identity index map, and sorts both the items and the
' map by the same keys. Output 0 receives the reordered items and output 1 the original index of
' each.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Namespace FunctionComponents
Public Class Component_Jitter
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Jitter", "Jitter", _
                   "Randomly shuffles a list of values.", _
                   "Logic", "Sets")
    End Sub
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_GenericParam("List", "L", "Values to shuffle", True)
        pManager.Register_DoubleParam("Jitter", "J", "Shuffling strength. (0.0 = no shuffling, 1.0 = complete shuffling)", 1.0, False)
        pManager.Register_IntegerParam("Seed", "S", "Seed of shuffling engine", 2, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_GenericParam("Range", "R", "Range of random numbers")
        pManager.Register_IntegerParam("Indices", "I", "Index map of shuffled items")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim lsList As New List(Of EH_Object)
        Dim fStrength As Double = 1.0
        Dim iSeed As EH_Integer = Nothing

        If Not iData.GetDataList(0, lsList) Then Return
        If Not iData.GetData(1, fStrength) Then Return
        If Not iData.GetData(2, iSeed) Then Return

        ' NaN must be rejected here because Math.Min and Math.Max below would pass it through
        ' instead of clamping it.
        If Double.IsNaN(fStrength) Then Return
        If Not iSeed.IsValid Then Return

        If lsList.Count = 0 Then Return
        ' A single item is emitted as is, with index 0; no random numbers are drawn.
        If lsList.Count = 1 Then
            iData.SetData(0, lsList(0))
            iData.SetData(1, 0)
            Return
        End If

        fStrength = Math.Min(fStrength, 1.0)
        fStrength = Math.Max(fStrength, 0.0)

        Dim rnd As New Random(iSeed.Value)
        Dim dRadius As Double = fStrength * lsList.Count
        Dim ShuffleList As New List(Of Double)

        Dim IndexMap As Integer() = New Integer(lsList.Count - 1) {}

        ' Each key is a random integer in [iMin, iMax), with both bounds rounded by
        ' Convert.ToInt32. When the two bounds are equal, Next returns iMin. For 4 items at
        ' strength 0.5 the radius is 2, so item 0 draws from {0,1}, item 1 from {0,1,2} and item 3
        ' from {1,2,3}.
        For i As Integer = 0 To lsList.Count - 1
            Dim iMin As Integer = Convert.ToInt32(Math.Max(i - dRadius, 0.0))
            Dim iMax As Integer = Convert.ToInt32(Math.Min(i + dRadius, lsList.Count))

            Dim randomIndex As Double = rnd.Next(iMin, iMax)

            ShuffleList.Add(randomIndex)
            ' IndexMap starts as the identity, so after sorting each entry holds the original
            ' position of the item now at that slot.
            IndexMap(i) = i
        Next

        Dim ObjectArray As EH_Object() = lsList.ToArray

        ' ToArray is called twice, so each sort gets its own unsorted copy of the keys. Reusing
        ' one array would hand the second sort keys that the first had already sorted.
        Array.Sort(ShuffleList.ToArray, IndexMap)
        Array.Sort(ShuffleList.ToArray, ObjectArray)

        ' Both outputs are written in the same pass, so entry k of Indices belongs to entry k of
        ' the reordered list.
        For i As Integer = 0 To ObjectArray.Length - 1
            iData.SetData(0, ObjectArray(i))
            iData.SetData(1, IndexMap(i))
        Next

    End Sub

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Resources.Default_24x24_Jitter
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{F02A20F6-BB49-4e3d-B155-8ED5D3C6B000}")
        End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription() As String
        Get
            Return Description & _
            " The input list is reordered based on random noise. Jittering is a good way to get a random set with a good distribution." & _
            " The jitter parameter sets radius of the random noise. If jitter equals 0.5, then each item is allowed to reposition itself randomly" & _
            " to within half the span of the entire set. " & _
            "<BR><BR>" & vbCrLf & _
            "Input:<BR><BR>" & vbCrLf & _
            "List = {<i>A, B, C, D, E, F, G, H, I, J, K, L, M, N</i>}" & _
            "<BR><BR>" & vbCrLf & _
            "Small jitter value:<BR><BR>" & vbCrLf & _
            "List = {<i>A, C, B, D, G, E, F, H, K, J, M, I, N, L</i>}" & _
            "<BR><BR>" & vbCrLf & _
            "Large jitter value:<BR><BR>" & vbCrLf & _
            "List = {<i>D, M, K, E, A, L, H, J, B, N, C, F, G, I</i>}" & _
            "<BR><BR>"

        End Get
    End Property


End Class
End Namespace
