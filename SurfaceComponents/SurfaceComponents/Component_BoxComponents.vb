' Splits a box into its plane and its three intervals along that plane's axes. These are the same
' four values that Center Box and Interval Box use to build a box. SolveInstance reads one box and
' writes each part to the output whose index matches the registration order.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Namespace SurfaceComponents
Public Class Component_BoxComponents
    Inherits EH_Component
#Region "Constructor"

    Public Sub New()
        MyBase.New("Box Components", "Box", "Decompose a Box object into its component parts.", "Surface", "Analysis")
    End Sub

#End Region

#Region "Essentials"

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{DB7D83B1-2898-4ef9-9BE5-4E94B4E2048D}")
        End Get
    End Property

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_DecomposeBox
        End Get
    End Property

#End Region

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
        pManager.Register_BoxParam("Box", "B", "Base box", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
        ' Registration order fixes the output indices that SolveInstance uses: 0 is the plane, and
        ' 1, 2 and 3 are the X, Y and Z intervals.
        pManager.Register_PlaneParam("Plane", "P", "Box plane")
        pManager.Register_IntervalParam("X", "X", "{x} dimension of box")
        pManager.Register_IntervalParam("Y", "Y", "{y} dimension of box")
        pManager.Register_IntervalParam("Z", "Z", "{z} dimension of box")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.EH_Component.EH_IndexList)
        ' Declare a variable for each input parameter.
        Dim iBOX As EH_Box = Nothing

        ' Obtain the data for each input parameter.
        If Not iData.GetData(0, iBOX) Then Exit Sub
        ' Only a Nothing box stops the solve here; there is no IsValid test. A box that exists is
        ' always decomposed.
        If iBOX Is Nothing Then Exit Sub

        ' Send data to the output parameters.
        iData.SetData(0, New OnPlane(iBOX.Plane))
        ' Each interval is measured along the box's own plane axes, not the world axes. For a box
        ' from Interval Box with X 0..2, output X is 0..2.
        iData.SetData(1, New OnInterval(iBOX.X))
        iData.SetData(2, New OnInterval(iBOX.Y))
        iData.SetData(3, New OnInterval(iBOX.Z))

    End Sub
End Class
End Namespace
