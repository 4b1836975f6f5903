' Rotates a copy of a plane about its own z-axis through its origin, by an angle given in radians.
' The origin and normal are unchanged, and only the x- and y-axes turn.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.OpenNURBS.OnUtil

Imports System.Drawing

Namespace PlaneComponents
Public Class Component_RotatePlane
    Inherits EH_Component

    Public Sub New()
        MyBase.New( _
          "Rotate Plane", "Rot", _
          "Perform plane rotation around plane z-axis", _
          "Vector", "Plane" _
        )
    End Sub
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{F6F14B09-6497-4564-8403-09E4EB5A6B82}")
        End Get
    End Property
    Public Overrides ReadOnly Property Icon_24x24() As Bitmap
        Get
            Return My.Resources.Default_24x24_RotatePlane
        End Get
    End Property
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_PlaneParam("Plane", "P", "Plane to rotate", False)
        pManager.Register_DoubleParam("Angle", "A", "Rotation (counter clockwise) around plane z-axis in radians", False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_PlaneParam("Plane", "P", "Rotated plane")
    End Sub
    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim pln As EH_Plane = Nothing
        Dim Ang As EH_Number = Nothing

        If Not iData.GetData(Of EH_Plane)(0, pln) Then Exit Sub
        If Not iData.GetData(Of EH_Number)(1, Ang) Then Exit Sub
        If Not pln.IsValid Then Exit Sub
        If Not Ang.IsValid Then Exit Sub

        ' Rotate changes the plane in place, so a duplicate is rotated rather than the fetched
        ' input.
        pln = pln.DuplicatePlaneGeometry
        ' A positive angle turns counterclockwise when seen from the +z side. For the world XY
        ' plane and pi/2, the x-axis becomes (0,1,0) and the y-axis becomes (-1,0,0).
        pln.Rotate(Ang.Value, pln.zaxis, pln.origin)

        iData.SetData(0, pln)
    End Sub
End Class
End Namespace
