Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Namespace IntervalComponents
''' <summary>
''' Splits a two-dimensional interval into four numbers.
''' </summary>
Public Class Component_Decompose2DInterval_Numeric

    Inherits EH_Component

    ''' <summary>
    ''' Component_Decompose2DInterval_Numeric: splits a two-dimensional interval into its four
    ''' limits as numbers.
    ''' </summary>
    Public Sub New()
        ' This shares its name and nickname with Component_Decompose2DInterval; only the
        ' description, the four number outputs and the Guid differ.
        MyBase.New("Interval² Components", "Int", _
                   "Decompose a two-dimensional numeric interval into four numbers", _
                   "Scalar", "Interval")
    End Sub
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_2DIntervalParam("Interval", "I", "Base interval", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        ' Registration order fixes output indices 0 to 3 as U0, U1, V0 and V1, which SolveInstance
        ' relies on when it calls SetData.
        pManager.Register_DoubleParam("U min", "U0", "Lower limit of interval in {u} direction")
        pManager.Register_DoubleParam("U max", "U1", "Upper limit of interval in {u} direction")
        pManager.Register_DoubleParam("V min", "V0", "Lower limit of interval in {v} direction")
        pManager.Register_DoubleParam("V max", "V1", "Upper limit of interval in {v} direction")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim Interval2D As EH_Interval2D = Nothing

        ' Nothing is set when the read fails or the interval is invalid, so the four outputs are
        ' either all filled or all left empty.
        If Not iData.GetData(0, Interval2D) Then Return
        ' An invalid two-dimensional interval produces no output.
        If Not Interval2D.IsValid Then Return

        ' The output order U0, U1, V0, V1 mirrors the inputs of Component_Make2DInterval_Numeric.
        ' Each value is wrapped in EH_Number.
        iData.SetData(0, New EH_Number(Interval2D.U0))
        ' Each value is read from its own property of Interval2D, with no reordering or rounding
        ' applied here.
        iData.SetData(1, New EH_Number(Interval2D.U1))
        iData.SetData(2, New EH_Number(Interval2D.V0))
        iData.SetData(3, New EH_Number(Interval2D.V1))

    End Sub

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Resources.Default_24x24_Decompose2DInterval_Numeric
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            ' The Guid comes from a fixed literal, so every call returns the same value and this
            ' component stays distinct from the other one with its name.
            Return New Guid("{47C30F9D-B685-4d4d-9B20-5B60E48D5AF8}")
        End Get
    End Property
End Class
End Namespace
