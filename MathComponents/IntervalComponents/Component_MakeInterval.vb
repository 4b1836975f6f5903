' Makes a one-dimensional numeric interval from a start value A and an end value B. SolveInstance
' reads both numbers and returns with no output if either is missing or invalid. Otherwise it
' emits one EH_Interval built from them.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Namespace IntervalComponents
Public Class Component_MakeInterval
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Interval", "Int", _
                   "Create a numeric interval from two numeric extremes.", _
                   "Scalar", "Interval")
    End Sub
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        ' Unlike the number inputs of the other components here, these two register no default
        ' value.
        pManager.Register_DoubleParam("Interval start", "A", "Start value of numeric interval", False)
        pManager.Register_DoubleParam("Interval end", "B", "End value of numeric interval", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_IntervalParam("Interval", "I", "Numeric interval between {A} and {B}")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim StartA As EH_Number = Nothing
        Dim StartB As EH_Number = Nothing

        If Not iData.GetData(0, StartA) Then Return
        If Not iData.GetData(1, StartB) Then Return

        If Not StartA.IsValid Then Return
        If Not StartB.IsValid Then Return

        ' A and B are passed in that order without being compared, so A = 3 and B = 1 reach
        ' EH_Interval as start 3 and end 1.
        iData.SetData(0, New EH_Interval(StartA, StartB))


    End Sub


    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Resources.Default_24x24_MakeInterval1
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{D1A28E95-CF96-4936-BF34-8BF142D731BF}")
        End Get
    End Property

End Class
End Namespace
