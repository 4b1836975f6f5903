' Turns a plane about its own z-axis so that its x-axis points along the guide vector as projected
' into the plane. It also reports the rotation angle in radians. The plane's origin and normal
' stay unchanged. A zero-length guide raises an error and passes the input plane through with an
' angle of 0.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.OpenNURBS.OnUtil

Imports System.Drawing

Namespace PlaneComponents
Public Class Component_AlignPlane
    Inherits EH_Component

    Public Sub New()
        MyBase.New( _
          "Align Plane", "Align", _
          "Perform minimal rotation to align a plane with a guide vector", _
          "Vector", "Plane" _
        )
    End Sub
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{E76040EC-3B91-41e1-8E00-C74C23B89391}")
        End Get
    End Property
    Public Overrides ReadOnly Property Icon_24x24() As Bitmap
        Get
            Return My.Resources.Default_24x24_StraightenPlane
        End Get
    End Property
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_PlaneParam("Plane", "P", "Plane to straighten", False)
        pManager.Register_VectorParam("Direction", "D", "Straightening guide direction", False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_PlaneParam("Plane", "P", "Straightened plane")
        pManager.Register_DoubleParam("Angle", "A", "Rotation angle")
    End Sub
    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim pln As EH_Plane = Nothing
        Dim guide As EH_Vector = Nothing

        If Not iData.GetData(Of EH_Plane)(0, pln) Then Exit Sub
        If Not iData.GetData(Of EH_Vector)(1, guide) Then Exit Sub
        If Not pln.IsValid Then Exit Sub
        If Not guide.IsValid Then Exit Sub

        If guide.Length = 0.0 Then
            AddRuntimeMessage(Grasshopper.Kernel.EH_RuntimeMessageLevel.Error, "Cannot straighten a plane with a zero-length guide vector.")
            iData.SetData(0, pln)
            iData.SetData(1, 0.0)
            Exit Sub
        End If

        ' Rotate changes the plane in place, so it is applied to a duplicate of the fetched plane.
        pln = pln.DuplicatePlaneGeometry

        Dim cpU As Double, cpV As Double
        ' u and v are the guide's components along the plane's x- and y-axes.
        pln.ClosestPointTo(pln.origin + guide, cpU, cpV)
        ' The arguments are swapped on purpose, so Angle equals pi/2 minus the guide's angle from
        ' the x-axis. The rotation on the next line therefore equals that angle. For a guide along
        ' the plane's y-axis, u=0 and v=1, so Angle=0 and the turn is pi/2. For a guide along x,
        ' Angle=pi/2 and the turn is 0.
        Dim Angle As Double = System.Math.Atan2(cpU, cpV)

        pln.Rotate(-Angle + 0.5 * Math.PI, pln.zaxis, pln.origin)

        iData.SetData(0, pln)
        ' The reported angle is the same counterclockwise turn that was applied above.
        iData.SetData(1, 0.5 * Math.PI - Angle)
    End Sub
End Class
End Namespace
