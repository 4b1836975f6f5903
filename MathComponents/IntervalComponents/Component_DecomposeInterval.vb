Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Namespace IntervalComponents
''' <summary>
''' Splits an interval into its two stored ends.
''' </summary>
Public Class Component_DecomposeInterval
    Inherits EH_Component

    ''' <summary>
    ''' Component_DecomposeInterval: outputs the two stored ends of an interval as numbers.
    ''' </summary>
    Public Sub New()
        MyBase.New("Interval Components", "Int", _
                   "Decompose a numeric interval into its component parts.", _
                   "Scalar", "Interval")
    End Sub
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_IntervalParam("Interval", "I", "Base interval", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        ' Start and End take output indices 0 and 1 in registration order, matching m_t(0) and
        ' m_t(1) in SolveInstance.
        pManager.Register_DoubleParam("Start", "S", "Start of interval")
        pManager.Register_DoubleParam("End", "E", "End of interval")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        ' This stays Nothing until GetData succeeds; if the read fails, the method returns before
        ' Value is touched.
        Dim sInterval As EH_Interval = Nothing

        ' Unlike the other interval components, no IsValid check follows, so whatever ends the
        ' interval holds are output once the read succeeds.
        If Not iData.GetData(0, sInterval) Then Return
        ' m_t(0) and m_t(1) are output exactly as stored. For a decreasing interval, Start is
        ' greater than End.
        iData.SetData(0, sInterval.Value.m_t(0))
        iData.SetData(1, sInterval.Value.m_t(1))

    End Sub

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            ' The icon is taken from the embedded resources.
            Return My.Resources.Resources.Default_24x24_DecomposeInterval
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            ' The Guid is parsed from a fixed literal, so each call returns the same value.
            Return New Guid("{825EA536-AEBB-41e9-AF32-8BAEB2ECB590}")
        End Get
    End Property

End Class
End Namespace
