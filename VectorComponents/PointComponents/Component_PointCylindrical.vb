' Builds a point from cylindrical coordinates in a base plane. The angle and radius give a
' position in the plane's x-y directions, and the elevation moves along the plane's z-axis. With
' all inputs left at their defaults (world XY, angle 0, radius 1, elevation 0), the result is
' (1,0,0).
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.OpenNURBS.OnUtil

Imports System.Drawing

Namespace PointComponents
Public Class Component_PointCylindrical
    Inherits EH_Component
    Sub New()
        MyBase.New( _
        "Point Cylindrical", _
        "Pt", _
        "Create a point from cylindrical {angle,radius,elevation} coordinates.", _
        "Vector", _
        "Point" _
        )
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_PlaneParam("Base plane", "P", "Plane defining cylindrical coordinate space", New OnPlane(OnPlane.World_xy), False)
        pManager.Register_DoubleParam("Angle", "A", "Angle in radians for P(x,y) rotation", 0.0, False)
        pManager.Register_DoubleParam("Radius", "R", "Radius of cylinder", 1.0, False)
        pManager.Register_DoubleParam("Elevation", "E", "Elevation of point", 0.0, False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_PointParam("Point", "Pt", "Cylindrical point coordinate")
    End Sub
    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim pl As EH_Plane = Nothing
        Dim xy As EH_Number = Nothing
        Dim z As EH_Number = Nothing
        Dim d As EH_Number = Nothing

        If Not iData.GetData(Of EH_Plane)(0, pl) Then Exit Sub
        If Not iData.GetData(Of EH_Number)(1, xy) Then Exit Sub
        ' Input 2 (radius) goes into d and input 3 (elevation) goes into z. The letter usage
        ' differs from the polar component.
        If Not iData.GetData(Of EH_Number)(2, d) Then Exit Sub
        If Not iData.GetData(Of EH_Number)(3, z) Then Exit Sub
        If Not pl.IsValid Then Exit Sub
        If Not xy.IsValid Then Exit Sub
        If Not z.IsValid Then Exit Sub
        If Not d.IsValid Then Exit Sub

        ' For angle pi/2 and radius 2, u is about 0 and v is 2. A negative radius puts the point
        ' on the opposite side of the axis.
        Dim u As Double = d.Value * Math.Cos(xy.Value)
        Dim v As Double = d.Value * Math.Sin(xy.Value)

        ' The result is origin + u*x + v*y + elevation*z in the plane's own axes. The elevation is
        ' therefore measured along the plane's normal, not along world Z.
        iData.SetData(0, pl.PointAt(u, v, z.Value))
    End Sub
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_CylindricalPoint
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{23603075-BE64-4d86-9294-C3C125A12104}")
        End Get
    End Property
End Class
End Namespace
