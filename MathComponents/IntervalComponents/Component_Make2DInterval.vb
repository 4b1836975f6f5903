' Combines two one-dimensional intervals into a single two-dimensional interval, with the first
' input giving the {u} range and the second the {v} range. SolveInstance reads both intervals and
' returns with no output if either is missing or invalid. Otherwise it emits one EH_Interval2D.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Namespace IntervalComponents
Public Class Component_Make2DInterval
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Interval²", "Int²", _
                   "Create a two-dimensinal numeric interval from two 1D intervals.", _
                   "Scalar", "Interval")
    End Sub
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_IntervalParam("Interval U", "U", "Interval in {u} direction", False)
        pManager.Register_IntervalParam("Interval V", "V", "Interval in {v} direction", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_2DIntervalParam("2D Interval", "I²", "Two dimensional numeric interval of {u} and {v}")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim IntervalU As EH_Interval = Nothing
        Dim IntervalV As EH_Interval = Nothing

        If Not iData.GetData(0, IntervalU) Then Return
        If Not iData.GetData(1, IntervalV) Then Return

        ' Each interval is checked separately; one invalid direction is enough to skip the whole
        ' result.
        If Not IntervalU.IsValid Then Return
        If Not IntervalV.IsValid Then Return

        ' The intervals go in as given, and this method reorders neither direction.
        iData.SetData(0, New EH_Interval2D(IntervalU, IntervalV))
    End Sub


    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Resources.Default_24x24_Make2DInterval1
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{8555A743-36C1-42b8-ABCC-06D9CB94519F}")
        End Get
    End Property


End Class
End Namespace
