' Splits a two-dimensional interval into a grid of U count by V count equal cells and emits each
' cell as its own two-dimensional interval. SolveInstance reads the interval and both counts, and
' rejects invalid input and any count below 1. It then computes one spacing per direction and
' walks the grid with nested loops.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Namespace IntervalComponents
Public Class Component_Divide2DInterval
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Divide Interval²", "Divide", _
                   "Divides a two-dimensional interval into equal segments.", _
                   "Scalar", "Interval")
    End Sub
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_2DIntervalParam("Interval", "I", "Base interval", False)
        pManager.Register_IntegerParam("U Count", "U", "Number of segments in {u} direction", 10, False)
        pManager.Register_IntegerParam("V Count", "V", "Number of segments in {v} direction", 10, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_2DIntervalParam("Segments", "S", "Individual segments")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim sInterval As EH_Interval2D = Nothing
        Dim CountU As EH_Integer = Nothing
        Dim CountV As EH_Integer = Nothing

        If Not iData.GetData(0, sInterval) Then Return
        If Not iData.GetData(1, CountU) Then Return
        If Not iData.GetData(2, CountV) Then Return
        If Not sInterval.IsValid Then Return
        ' Both counts must be at least 1, which also keeps the spacing divisions below away from
        ' zero.
        If CountU.Value < 1 Or CountV.Value < 1 Then Return

        ' Spacing is signed. U from 0 to 10 with 4 segments gives 2.5, while U from 10 to 0 gives
        ' -2.5, so the cell starts step downward.
        Dim dSpacingU As Double = (sInterval.U1 - sInterval.U0) / CountU.Value
        Dim dSpacingV As Double = (sInterval.V1 - sInterval.V0) / CountV.Value

        ' Cells are counted by index so that rounding cannot add a cell starting
        ' at the far edge. U is the outer loop, so all V cells of the first U column come first.
        ' For example, counts 2 and 3 give 6 cells in the order (u0,v0), (u0,v1), (u0,v2), (u1,v0)
        ' and so on.
        For i As Integer = 0 To CountU.Value - 1
            Dim u As Double = sInterval.U0 + i * dSpacingU
            For j As Integer = 0 To CountV.Value - 1
                Dim v As Double = sInterval.V0 + j * dSpacingV
                ' Each cell runs from its start to its start plus the spacing. Neighbouring cells
                ' therefore share edges, and the last cell ends at U1 and V1 up to rounding.
                Dim sInt As New EH_Interval2D(New OnInterval(u, u + dSpacingU), New OnInterval(v, v + dSpacingV))
                iData.SetData(0, sInt)
            Next
        Next

    End Sub

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Resources.Default_24x24_Divide2DInterval
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{75AC008B-1BC2-4edd-B967-667D628B9D24}")
        End Get
    End Property
End Class
End Namespace
