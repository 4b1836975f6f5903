' Maps three normalized parameters to a point in a box's own frame. It returns a plane with the
' box's orientation centred at that point, the point itself, and an inclusion flag. Each parameter
' moves linearly from corner A towards the adjacent corner along one box edge. A parameter of 0 is
' at A's face and 1 is at the opposite face. The Include flag comes purely from the parameter
' ranges; no point is tested against the box.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Namespace SurfaceComponents
Public Class Component_BoxEvaluate
    Inherits EH_Component
#Region "Constructor"

    Public Sub New()
        MyBase.New("Evaluate Box", "Box", "Evaluate a box in {UVW} space.", "Surface", "Analysis")
    End Sub

#End Region

#Region "Essentials"

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{13B40E9C-3AED-4669-B2E8-60BD02091421}")
        End Get
    End Property

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_EvaluateBox
        End Get
    End Property

#End Region

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
        pManager.Register_BoxParam("Box", "B", "Base box", False)
        ' All three parameters default to 0.5, which puts the point at the centre of the box.
        pManager.Register_DoubleParam("U parameter", "U", "{u} parameter (values between 0.0 and 1.0 are inside the box)", 0.5, False)
        pManager.Register_DoubleParam("V parameter", "V", "{v} parameter (values between 0.0 and 1.0 are inside the box)", 0.5, False)
        pManager.Register_DoubleParam("W parameter", "W", "{w} parameter (values between 0.0 and 1.0 are inside the box)", 0.5, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
        pManager.Register_PlaneParam("Plane", "Pl", "Plane at {uvw} coordinate")
        pManager.Register_PointParam("Point", "Pt", "Point at {uvw} coordinate")
        pManager.Register_BooleanParam("Include", "I", "True if point is inside or on box")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.EH_Component.EH_IndexList)
        ' Declare a variable for each input parameter.
        Dim eB As EH_Box = Nothing

        Dim iUpar As EH_Number = Nothing
        Dim iVpar As EH_Number = Nothing
        Dim iWpar As EH_Number = Nothing

        ' Obtain the data for each input parameter.
        If Not iData.GetData(0, eB) Then Exit Sub
        If Not iData.GetData(1, iUpar) Then Exit Sub
        If Not iData.GetData(2, iVpar) Then Exit Sub
        If Not iData.GetData(3, iWpar) Then Exit Sub
        ' All four inputs are read first and then validated. Any invalid one ends the solve with
        ' no outputs set.
        If Not eB.IsValid Then Exit Sub
        If Not iUpar.IsValid Then Exit Sub
        If Not iVpar.IsValid Then Exit Sub
        If Not iWpar.IsValid Then Exit Sub

        ' oBool starts True, and any parameter outside 0..1 clears it. The bounds are inclusive,
        ' so 0 and 1 (on a face) still count as inside. For example, u = 1.2 gives False.
        Dim oBool As Boolean = True

        If iUpar.Value < 0 Or iUpar.Value > 1 Then oBool = False
        If iVpar.Value < 0 Or iVpar.Value > 1 Then oBool = False
        If iWpar.Value < 0 Or iWpar.Value > 1 Then oBool = False

        ' pM is the common base for all three coordinates; pX, py and pz are the far corners
        ' along the box's u, v and w edges.
        Dim pM As On3dPoint = eB.A
        Dim pX As On3dPoint = eB.B
        Dim py As On3dPoint = eB.D
        Dim pz As On3dPoint = eB.E


        ' The point is pM plus u, v and w times the three box edges, so it follows the box's own
        ' axes; u = 1.5 lies beyond the box and gives Include False.
        Dim dX As Double = pM.x + (iUpar.Value * (pX.x - pM.x)) + (iVpar.Value * (py.x - pM.x)) + (iWpar.Value * (pz.x - pM.x))
        ' With A=(0,0,0), B=(2,0,0), D=(0,4,0), E=(0,0,6) and u=v=w=0.5, dX = 0+1+0+0 = 1. In the
        ' same way dY = 2 and dZ = 3, which is the box centre.
        Dim dY As Double = pM.y + (iUpar.Value * (pX.y - pM.y)) + (iVpar.Value * (py.y - pM.y)) + (iWpar.Value * (pz.y - pM.y))
        Dim dZ As Double = pM.z + (iUpar.Value * (pX.z - pM.z)) + (iVpar.Value * (py.z - pM.z)) + (iWpar.Value * (pz.z - pM.z))


        ' The output plane starts from the box plane and only its origin is moved, so its axes
        ' stay parallel to the box edges.
        Dim pLP As New OnPlane(eB.Plane)
        pLP.origin = New On3dPoint(dX, dY, dZ)


        iData.SetData(0, pLP)
        ' The point output is the plane's origin, so the first two outputs always share the same
        ' location.
        iData.SetData(1, pLP.origin)
        iData.SetData(2, oBool)


    End Sub
End Class
End Namespace
