Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.OpenNURBS.OnUtil

Imports System.Drawing

Namespace PointComponents
''' <summary>
''' Builds a point from coordinates measured along a plane's own axes.
''' </summary>
Public Class Component_PointOriented
    Inherits EH_Component
    Sub New()
        MyBase.New( _
        "Point Oriented", _
        "Pt", _
        "Create a point from plane {u,v,w} coordinates.", _
        "Vector", _
        "Point" _
        )
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        ' The base plane defaults to a new OnPlane built from OnPlane.World_xy, so with that
        ' default PointAt(u, v, w) gives the same point as Point XYZ with x=u, y=v and z=w.
        pManager.Register_PlaneParam("Base plane", "P", "Plane defining coordinate space", New OnPlane(OnPlane.World_xy), False)
        ' With U, V and W all left at 0, the output is the base plane's origin.
        pManager.Register_DoubleParam("U component", "U", "U parameter on plane", 0.0, False)
        pManager.Register_DoubleParam("V component", "V", "V parameter on plane", 0.0, False)
        ' W is taken along the plane's z-axis, so it lifts the point off the plane, and a negative
        ' W places it on the other side.
        pManager.Register_DoubleParam("W component", "W", "W parameter on plane (elevation)", 0.0, False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_PointParam("Point", "Pt", "Oriented point coordinate")
    End Sub
    ''' <summary>
    ''' Inputs are read by index 0 to 3 in registration order, plane first, and only then validated.
    ''' Any failed read or invalid value leaves this iteration without a point.
    ''' </summary>
    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim pl As EH_Plane = Nothing
        Dim u As EH_Number = Nothing
        Dim v As EH_Number = Nothing
        Dim w As EH_Number = Nothing

        If Not iData.GetData(Of EH_Plane)(0, pl) Then Exit Sub
        If Not iData.GetData(Of EH_Number)(1, u) Then Exit Sub
        If Not iData.GetData(Of EH_Number)(2, v) Then Exit Sub
        If Not iData.GetData(Of EH_Number)(3, w) Then Exit Sub
        If Not pl.IsValid Then Exit Sub
        If Not u.IsValid Then Exit Sub
        If Not v.IsValid Then Exit Sub
        If Not w.IsValid Then Exit Sub

        ' PointAt gives origin + u*xaxis + v*yaxis + w*zaxis. Example: origin (1,0,0) with world
        ' axes, u=2, v=3, w=4 gives (3,3,4).
        iData.SetData(0, pl.PointAt(u.Value, v.Value, w.Value))
    End Sub
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_PlanePoint
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            ' A fixed GUID keeps the component's identity stable from one load to the next.
            Return New Guid("{AA333235-5922-424c-9002-1E0B866A854B}")
        End Get
    End Property
End Class
End Namespace
