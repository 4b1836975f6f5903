' Builds a point from spherical-style coordinates relative to a base plane. The xy angle turns
' around the plane's z-axis, the z angle lifts the point out of the plane, and d is the distance
' from the origin. The point is first computed as coordinates in the plane's frame, then converted
' to world coordinates through a change of basis.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.OpenNURBS.OnUtil

Imports System.Drawing

Namespace PointComponents
Public Class Component_PointPolar
    Inherits EH_Component
    Sub New()
        MyBase.New( _
        "Point Polar", _
        "Pt", _
        "Create a point from polar {phi,theta,offset} coordinates.", _
        "Vector", _
        "Point" _
        )
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_PlaneParam("Base plane", "P", "Plane defining polar coordinate space", New OnPlane(OnPlane.World_xy), False)
        pManager.Register_DoubleParam("XY angle", "xy", "Angle in radians for P(x,y) rotation", 0.0, False)
        pManager.Register_DoubleParam("Z angle", "z", "Angle in radians for P(z) rotation", 0.0, False)
        pManager.Register_DoubleParam("Offset", "d", "Offset distance for point", 1.0, False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_PointParam("Point", "Pt", "Polar point coordinate")
    End Sub
    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim plane As EH_Plane = Nothing
        Dim xy As EH_Number = Nothing
        Dim z As EH_Number = Nothing
        Dim d As EH_Number = Nothing

        If Not iData.GetData(Of EH_Plane)(0, plane) Then Exit Sub
        If Not iData.GetData(Of EH_Number)(1, xy) Then Exit Sub
        ' Inputs 2 and 3 go into z and d in that order, so the z angle is read before the offset.
        If Not iData.GetData(Of EH_Number)(2, z) Then Exit Sub
        If Not iData.GetData(Of EH_Number)(3, d) Then Exit Sub
        If Not plane.IsValid Then Exit Sub
        If Not xy.IsValid Then Exit Sub
        If Not z.IsValid Then Exit Sub
        If Not d.IsValid Then Exit Sub

        ' The z angle is measured up from the base plane, not down from its normal. For xy=0,
        ' z=pi/2 and d=1, the local coordinates are about (0,0,1). With both angles at 0, they are
        ' (d,0,0).
        Dim p As New EH_Point(d.Value * Math.Cos(xy.Value) * Math.Cos(z.Value), d.Value * Math.Sin(xy.Value) * Math.Cos(z.Value), d.Value * Math.Sin(z.Value))

        Dim xf As New OnXform
        ' This treats p's numbers as coordinates in the base plane's frame and maps them to world
        ' coordinates. With a base plane at origin (10,0,0) and world-aligned axes, d=1 and both
        ' angles 0, the result is (11,0,0).
        xf.ChangeBasis(plane, OnPlane.World_xy)
        p.Transform(xf)

        iData.SetData(0, p)
    End Sub
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_PolarPoint
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{A435F5C8-28A2-43e8-A52A-0B6E73C2E300}")
        End Get
    End Property
End Class
End Namespace
