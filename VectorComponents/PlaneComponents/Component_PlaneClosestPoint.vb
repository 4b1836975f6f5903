' Projects a sample point onto a plane. It returns the projected point, the projection's plane
' coordinates packed as a point with z=0, and the point's distance to the plane. ClosestPointTo
' supplies the u and v coordinates, and PointAt turns them back into a world point.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.OpenNURBS.OnUtil

Imports System.Drawing

Namespace PlaneComponents
Public Class Component_PlaneClosestPoint
    Inherits EH_Component
    Sub New()
        MyBase.New( _
          "Plane CP", _
          "CP", _
          "Find the closest point on a plane.", _
          "Vector", _
          "Point" _
          )
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_PointParam("Point", "S", "Sample point", False)
        pManager.Register_PlaneParam("Plane", "P", "Projection plane", False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_PointParam("Point", "P", "Projected point")
        pManager.Register_PointParam("UV Point", "uv", "{uv} coordinates of projected point")
        pManager.Register_DoubleParam("Distance", "D", "Distance between point and plane")
        ' The uv output is a coordinate pair and not a world location, so drawing it as geometry
        ' is turned off.
        pManager(1).PreviewGeometry = False
    End Sub
    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim pt As EH_Point = Nothing
        Dim pl As EH_Plane = Nothing

        If Not iData.GetData(Of EH_Point)(0, pt) Then Exit Sub
        If Not iData.GetData(Of EH_Plane)(1, pl) Then Exit Sub
        If Not pt.IsValid Then Exit Sub
        If Not pl.IsValid Then Exit Sub

        Dim U As Double, V As Double
        If Not pl.ClosestPointTo(pt.Point, U, V) Then
            AddRuntimeMessage(Grasshopper.Kernel.EH_RuntimeMessageLevel.Error, "Point projection failed")
            ' When projection fails, an error is raised and none of the three outputs is written.
            Return
        End If

        iData.SetData(0, pl.PointAt(U, V))
        ' For the world XY plane and sample (2,3,-5), this gives uv (2,3,0) and a projected point
        ' of (2,3,0).
        iData.SetData(1, New On3dPoint(U, V, 0.0))
        ' The distance is signed. In the same example it is -5, because the sample lies on the
        ' negative z side of the plane.
        iData.SetData(2, pl.DistanceTo(pt.Point))
    End Sub
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_PlaneClosestPoint
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{B075C065-EFDA-4c9f-9CC9-288362B1B4B9}")
        End Get
    End Property
End Class
End Namespace
