Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.OpenNURBS.OnUtil

Imports System.Drawing

Namespace PointComponents
''' <summary>
''' Builds a world-coordinate point from three numbers.
''' </summary>
Public Class Component_Point
    Inherits EH_Component

    ''' <summary>
    ''' This component and Point Oriented share the nickname "Pt", so only ComponentGuid tells them
    ''' apart.
    ''' </summary>
    Sub New()
        MyBase.New( _
        "Point XYZ", _
        "Pt", _
        "Create a point from {xyz} coordinates.", _
        "Vector", _
        "Point" _
        )
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        ' Each coordinate defaults to 0, so unconnected inputs give the world origin. Only X
        ' connected, as 5, gives (5,0,0).
        pManager.Register_DoubleParam("X component", "X", "{x} component", 0.0, False)
        ' Y and Z are read back at indices 1 and 2, so their registration order must match
        ' SolveInstance.
        pManager.Register_DoubleParam("Y component", "Y", "{y} component", 0.0, False)
        pManager.Register_DoubleParam("Z component", "Z", "{z} component", 0.0, False)
    End Sub
    ''' <summary>
    ''' The single output at index 0 is filled by SolveInstance with the built point.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_PointParam("Point", "Pt", "Point coordinate")
    End Sub
    ''' <summary>
    ''' All three numbers are read before any is checked for validity, and a failed read at any
    ''' index ends the iteration with no point.
    ''' </summary>
    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim x As EH_Number = Nothing
        Dim y As EH_Number = Nothing
        Dim z As EH_Number = Nothing

        If Not iData.GetData(Of EH_Number)(0, x) Then Exit Sub
        If Not iData.GetData(Of EH_Number)(1, y) Then Exit Sub
        If Not iData.GetData(Of EH_Number)(2, z) Then Exit Sub
        ' Any invalid number leaves the output empty for this iteration instead of substituting 0.
        If Not x.IsValid Then Exit Sub
        If Not y.IsValid Then Exit Sub
        If Not z.IsValid Then Exit Sub

        ' The coordinates go straight into EH_Point as world x, y and z with no plane involved, so
        ' x=1, y=-2, z=0.5 gives (1,-2,0.5).
        iData.SetData(0, New EH_Point(x.Value, y.Value, z.Value))
    End Sub
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_PointFromXYZ
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            ' The GUID is fixed rather than generated, so the component keeps the same identity
            ' each time it is loaded.
            Return New Guid("{3581F42A-9592-4549-BD6B-1C0FC39D067B}")
        End Get
    End Property
End Class
End Namespace
