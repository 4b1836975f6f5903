' Builds a box from a base plane and three intervals given directly in that plane's coordinates.
' Unlike Center Box, the intervals need not be symmetric. The plane origin can sit at a corner, a
' face or outside the box. The inputs are read, validated and copied unchanged into the box's
' plane and interval parts.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Namespace SurfaceComponents
Public Class Component_IntervalBox
    Inherits EH_Component
#Region "Constructor"

    Public Sub New()
        MyBase.New("Interval Box", "Box", "Create a box defined by a base plane and size intervals.", "Surface", "Primitive")
    End Sub

#End Region

#Region "Essentials"

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{79AA7F47-397C-4d3f-9761-AAF421BB7F5F}")
        End Get
    End Property

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_BoxInterval
        End Get
    End Property

#End Region

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
        pManager.Register_PlaneParam("Base", "B", "Base plane", New OnPlane(OnPlane.World_xy), False)
        ' Each interval defaults to 0..1, so an unconnected component gives a unit box with one
        ' corner at the plane origin.
        pManager.Register_IntervalParam("X", "X", "Interval of the box in the {x} direction.", New OnInterval(0.0, 1.0), False)
        pManager.Register_IntervalParam("Y", "Y", "Interval of the box in the {y} direction.", New OnInterval(0.0, 1.0), False)
        pManager.Register_IntervalParam("Z", "Z", "Interval of the box in the {z} direction.", New OnInterval(0.0, 1.0), False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
        pManager.Register_BoxParam("Box", "B", "Resulting box")
    End Sub
    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.EH_Component.EH_IndexList)
        ' Declare a variable for each input parameter.
        Dim iPlne As EH_Plane = Nothing
        Dim iXint As EH_Interval = Nothing
        Dim iYint As EH_Interval = Nothing
        Dim iZint As EH_Interval = Nothing

        ' Obtain the data for each input parameter.
        If Not iData.GetData(0, iPlne) Then Exit Sub
        If Not iData.GetData(1, iXint) Then Exit Sub
        If Not iData.GetData(2, iYint) Then Exit Sub
        If Not iData.GetData(3, iZint) Then Exit Sub
        ' All four inputs are validated after reading. Any invalid one leaves the output empty.
        If Not iPlne.IsValid Then Exit Sub
        If Not iXint.IsValid Then Exit Sub
        If Not iYint.IsValid Then Exit Sub
        If Not iZint.IsValid Then Exit Sub

        Dim oBOX As New EH_Box

        ' The plane and intervals are set exactly as given, with no sorting. An interval such as
        ' 5..2 keeps its order, and Box Components would report it back unchanged.
        oBOX.Plane = New OnPlane(iPlne)
        oBOX.X = New OnInterval(iXint)
        oBOX.Y = New OnInterval(iYint)
        oBOX.Z = New OnInterval(iZint)

        ' Set the value into the 0th output parameter.
        iData.SetData(0, oBOX)

    End Sub
End Class

End Namespace
