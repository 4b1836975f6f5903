' Places a frame at each point of an evenly spaced {u,v} grid on a surface and outputs it with its
' parameter pair. The grid is walked u then v, but on a trimmed surface only samples inside the
' face are kept, and samples whose frame cannot be evaluated are dropped, so the count may fall
' below (U+1)(V+1). Frames and parameters are written together and stay index-matched.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

Namespace DivisionComponents
Public Class Component_SurfaceFrames
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Surface Frames", "Frames", _
          "Generate a grid of {uv} frames on a surface", _
          "Surface", "Util")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
        pManager.Register_SurfaceParam("Surface", "S", "Surface to divide", False)
        pManager.Register_IntegerParam("U Count", "U", "Number of segments in U-direction", 10, False)
        pManager.Register_IntegerParam("V Count", "V", "Number of segments in V-direction", 10, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
        pManager.Register_PlaneParam("Frames", "F", "Surface Frames")
        pManager.Register_PointParam("Parameters", "uv", "Parameter coordinates at division points")
        ' Hidden from preview because the uv values are parameter coordinates, not model points.
        pManager.Param(1).PreviewGeometry = False
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
        Dim ghSurf As EH_Surface = Nothing
        Dim ghIntU As EH_Integer = Nothing
        Dim ghIntV As EH_Integer = Nothing

        If Not iData.GetData(Of EH_Surface)(0, ghSurf) Then : Exit Sub : End If
        If Not iData.GetData(Of EH_Integer)(1, ghIntU) Then : Exit Sub : End If
        If Not iData.GetData(Of EH_Integer)(2, ghIntV) Then : Exit Sub : End If

        If Not ghSurf.IsValid Then : Exit Sub : End If
        If Not ghIntU.IsValid Then : Exit Sub : End If
        If Not ghIntV.IsValid Then : Exit Sub : End If

        ' A zero or negative count would give an infinite or negative step, so the solve ends with
        ' no output.
        If ghIntU.Value <= 0 Then Exit Sub
        If ghIntV.Value <= 0 Then Exit Sub

        Dim u As OnInterval = ghSurf.Surface.Domain(0)
        Dim v As OnInterval = ghSurf.Surface.Domain(1)
        Dim du As Double = u.Length() / ghIntU.Value
        Dim dv As Double = v.Length() / ghIntV.Value

        ' Half a step of slack past the domain end keeps the last row despite rounding, while the
        ' next value, a full step beyond, still falls outside: with domain [0,2] and U=4, du is
        ' 0.5 and the bound is 2.25.
        For t1 As Double = u.Min() To u.Max() + (0.5 * du) Step du
            For t2 As Double = v.Min() To v.Max() + (0.5 * dv) Step dv
                ' OrElse runs the face test only on trimmed surfaces; an untrimmed surface keeps
                ' every grid sample.
                If Not ghSurf.Trimmed OrElse ghSurf.IsPointOnFace(t1, t2) Then
                    Dim frame As OnPlane = ghSurf.FrameAt(t1, t2)
                    ' Skipping here leaves both outputs unwritten for this sample.
                    If (frame Is Nothing) Then Continue For
                    iData.SetData(0, ghSurf.FrameAt(t1, t2))
                    iData.SetData(1, New EH_Point(t1, t2, 0))
                End If
            Next
        Next
    End Sub

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_SurfaceFrames
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{59143F40-32F3-47c1-B9AE-1A09EB9C926B}")
        End Get
    End Property
End Class
End Namespace
