' Builds a box centred on a base plane from three size values. Each value v becomes the interval
' -v..+v along the matching plane axis. The edge length is therefore twice the input, with the
' plane origin at the box centre. The inputs are read and validated first, then assembled into an
' EH_Box from plane and intervals.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Namespace SurfaceComponents
Public Class Component_CenterBox
    Inherits EH_Component
#Region "Constructor"

    Public Sub New()
        MyBase.New("Center Box", "Box", "Create a box centered on a plane.", "Surface", "Primitive")
    End Sub

#End Region

#Region "Essentials"

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{28061AAE-04FB-4cb5-AC45-16F3B66BC0A4}")
        End Get
    End Property

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_PlaneBox
        End Get
    End Property

#End Region

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
        pManager.Register_PlaneParam("Base", "B", "Base plane", New OnPlane(OnPlane.World_xy), False)
        ' With the defaults of 1, each interval is -1..1, giving a 2 by 2 by 2 box around the
        ' plane origin.
        pManager.Register_DoubleParam("X", "X", "Size of box in {x} direction.", 1, False)
        pManager.Register_DoubleParam("Y", "Y", "Size of box in {y} direction.", 1, False)
        pManager.Register_DoubleParam("Z", "Z", "Size of box in {z} direction.", 1, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
        pManager.Register_BoxParam("Box", "B", "Resulting box")
    End Sub
    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.EH_Component.EH_IndexList)
        ' Declare a variable for each input parameter.
        Dim iPlne As EH_Plane = Nothing
        Dim iX As EH_Number = Nothing
        Dim iY As EH_Number = Nothing
        Dim iZ As EH_Number = Nothing

        ' Obtain the data for each input parameter.
        If Not iData.GetData(0, iPlne) Then Exit Sub
        If Not iData.GetData(1, iX) Then Exit Sub
        If Not iData.GetData(2, iY) Then Exit Sub
        If Not iData.GetData(3, iZ) Then Exit Sub
        ' Any invalid plane or size ends the solve with no box written.
        If Not iPlne.IsValid Then Exit Sub
        If Not iX.IsValid Then Exit Sub
        If Not iY.IsValid Then Exit Sub
        If Not iZ.IsValid Then Exit Sub

        ' The box is set from a plane plus three intervals in that plane's frame, the same parts
        ' that Box Components outputs.
        Dim oBOX As New EH_Box

        oBOX.Plane = New OnPlane(iPlne)
        ' The sign is applied as given. X = 3 gives the interval -3..3 (length 6). X = -3 gives
        ' 3..-3, so the interval runs in the reverse direction.
        oBOX.X = New OnInterval(-iX.Value, +iX.Value)
        oBOX.Y = New OnInterval(-iY.Value, +iY.Value)
        oBOX.Z = New OnInterval(-iZ.Value, +iZ.Value)

        ' Set the value into the 0th output parameter.
        iData.SetData(0, oBOX)

    End Sub
End Class

End Namespace
