' Builds a two-dimensional interval from four numbers: the lower and upper limits in {u}, then in
' {v}. The registered defaults describe a range from 0 to 1 in both directions. SolveInstance
' reads the four values in registration order and returns without output if any is missing or
' invalid.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Namespace IntervalComponents
Public Class Component_Make2DInterval_Numeric

    Inherits EH_Component

    Public Sub New()
        MyBase.New("Interval²", "Int²", _
                   "Create a two-dimensinal numeric interval from four numbers.", _
                   "Scalar", "Interval")
    End Sub
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_DoubleParam("U min", "U0", "Lower limit of interval in {u} direction", 0.0, False)
        pManager.Register_DoubleParam("U max", "U1", "Upper limit of interval in {u} direction", 1.0, False)
        pManager.Register_DoubleParam("V min", "V0", "Lower limit of interval in {v} direction", 0.0, False)
        pManager.Register_DoubleParam("V max", "V1", "Upper limit of interval in {v} direction", 1.0, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_2DIntervalParam("2D Interval", "I²", "Two dimensional numeric interval of {u} and {v}")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim U0 As EH_Number = Nothing
        Dim U1 As EH_Number = Nothing
        Dim V0 As EH_Number = Nothing
        Dim V1 As EH_Number = Nothing

        If Not iData.GetData(0, U0) Then Return
        If Not iData.GetData(1, U1) Then Return
        If Not iData.GetData(2, V0) Then Return
        If Not iData.GetData(3, V1) Then Return

        ' All four limits must be valid; a single invalid number means no interval is produced.
        If Not U0.IsValid Then Return
        If Not U1.IsValid Then Return
        If Not V0.IsValid Then Return
        If Not V1.IsValid Then Return

        ' The limits are passed in input order, and nothing here checks that min lies below max. A
        ' U min of 5 and a U max of 2 are therefore handed over as 5 and 2.
        iData.SetData(0, New EH_Interval2D(U0.Value, U1.Value, V0.Value, V1.Value))

    End Sub

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Resources.Default_24x24_Make2DInterval_Numeric
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{9083B87F-A98C-4e41-9591-077AE4220B19}")
        End Get
    End Property
End Class
End Namespace
