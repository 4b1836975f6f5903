Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Namespace IntervalComponents
''' <summary>
''' Cuts an interval into Count equal, adjacent segments.
''' </summary>
Public Class Component_DivideInterval
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Divide Interval", "Div", _
                   "Divide an interval into equal segments.", _
                   "Scalar", "Interval")
    End Sub
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_IntervalParam("Interval", "I", "Base interval", False)
        pManager.Register_IntegerParam("Count", "C", "Number of segments", 10, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_IntervalParam("Segments", "S", "Division segments")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim sInterval As EH_Interval = Nothing
        Dim Count As EH_Integer = Nothing

        If Not iData.GetData(0, sInterval) Then Return
        If Not iData.GetData(1, Count) Then Return
        If Not sInterval.IsValid Then Return
        ' A count below 1 produces no output, and this check also keeps the division below from
        ' using zero.
        If Count.Value < 1 Then Return

        ' The spacing keeps the interval's sign. For example, 0 to 10 with Count 4 gives 2.5 and
        ' segments [0,2.5], [2.5,5], [5,7.5] and [7.5,10].
        Dim dSpacing As Double = (sInterval.Value.m_t(1) - sInterval.Value.m_t(0)) / Count.Value
        ' Segments are counted by index, as in Divide Interval², so rounding cannot add a segment
        ' that starts at the end. An interval whose start equals its end gives Count segments of
        ' zero length, and a negative spacing makes the segments count down.
        For i As Integer = 0 To Count.Value - 1
            Dim fnumber As Double = sInterval.Value.m_t(0) + i * dSpacing
            Dim sInt As New EH_Interval(fnumber, fnumber + dSpacing)
            iData.SetData(0, sInt)
        Next
    End Sub

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Resources.Default_24x24_DivideInterval
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{75EF4190-91A2-42d9-A245-32A7162B0384}")
        End Get
    End Property
End Class
End Namespace
