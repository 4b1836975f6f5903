Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Namespace IntervalComponents
''' <summary>
''' Splits a two-dimensional interval back into its U and V intervals.
''' </summary>
Public Class Component_Decompose2DInterval
    Inherits EH_Component

    ''' <summary>
    ''' Component_Decompose2DInterval: splits a two-dimensional interval into its U and V intervals.
    ''' </summary>
    Public Sub New()
        ' The name and nickname are the same as those of Component_Decompose2DInterval_Numeric;
        ' the descriptions, outputs and ComponentGuid tell the two apart.
        MyBase.New("Interval² Components", "Int", _
                   "Decompose a two-dimensional numeric interval into separate intervals", _
                   "Scalar", "Interval")
    End Sub
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        ' Because it is registered first, this input is index 0, which SolveInstance reads.
        pManager.Register_2DIntervalParam("Interval", "I", "Base interval", False)
    End Sub

    ''' <summary>
    ''' Each output is a single interval, so a successful solve sets one value for each output.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_IntervalParam("U component", "U", "{u} component or interval")
        pManager.Register_IntervalParam("V component", "V", "{v} component of interval")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim Interval2D As EH_Interval2D = Nothing

        ' If the read fails, the method returns before either output is set, so U and V are always
        ' filled or left empty together.
        If Not iData.GetData(0, Interval2D) Then Return
        ' An invalid two-dimensional interval produces no output.
        If Not Interval2D.IsValid Then Return

        ' Index 0 is U and index 1 is V, the same order Component_Make2DInterval uses.
        iData.SetData(0, Interval2D.Interval(0))
        iData.SetData(1, Interval2D.Interval(1))
    End Sub

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            ' The icon comes from the project's embedded resources.
            Return My.Resources.Resources.Default_24x24_Decompose2DInterval
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            ' The Guid is parsed from a fixed literal, so every call returns the same value.
            Return New Guid("{F0ADFC96-B175-46a6-80C7-2B0EE17395C4}")
        End Get
    End Property
End Class
End Namespace
