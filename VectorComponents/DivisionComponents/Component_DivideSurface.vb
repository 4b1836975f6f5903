' Samples a surface on an evenly spaced grid over its u and v domains and outputs, for each
' sample, the surface point, its normal and the {u,v} parameters as a point. The nested loops walk
' u then v, so with U and V segments up to (U+1)(V+1) samples are written in u-major order, and
' the three outputs are filled together and stay index-matched. Missing, invalid or non-positive
' inputs end the solve with no output.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

Namespace DivisionComponents
Public Class Component_DivideSurface
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Divide Surface", "Divide", _
          "Generate a grid of {uv} points on a surface.", _
          "Surface", "Util")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
        pManager.Register_SurfaceParam("Surface", "S", "Surface to divide", False)
        pManager.Register_IntegerParam("U Count", "U", "Number of segments in {u} direction", 10, False)
        pManager.Register_IntegerParam("V Count", "V", "Number of segments in {v} direction", 10, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
        pManager.Register_PointParam("Points", "P", "Division points")
        pManager.Register_VectorParam("Normals", "N", "Normal vectors at division points")
        pManager.Register_PointParam("Parameters", "uv", "Parameter coordinates at division points")
        ' The uv output holds parameter coordinates, not model positions, so drawing it would show
        ' points at unrelated places.
        pManager.Param(2).PreviewGeometry = False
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

        ' A zero or negative count would give an infinite or negative step, so it is rejected.
        If ghIntU.Value <= 0 Then Exit Sub
        If ghIntV.Value <= 0 Then Exit Sub

        Dim u As OnInterval = ghSurf.Surface.Domain(0)
        Dim v As OnInterval = ghSurf.Surface.Domain(1)
        Dim du As Double = u.Length() / ghIntU.Value
        Dim dv As Double = v.Length() / ghIntV.Value

        ' The bound reaches a tenth of a step past the domain end so that rounding in repeated
        ' additions cannot drop the last row: with domain [0,1] and U=10, t1 runs 0, 0.1, … to
        ' about 1.0, and even a sum just above 1 stays under 1.01, while the next value near 1.1
        ' falls outside.
        For t1 As Double = u.Min() To u.Max() + (0.1 * du) Step du
            For t2 As Double = v.Min() To v.Max() + (0.1 * dv) Step dv
                Dim pt As On3dPoint = ghSurf.PointAt(t1, t2)
                ' A sample whose point or normal cannot be evaluated is skipped whole, which keeps
                ' all three outputs aligned.
                If (pt Is Nothing) Then Continue For

                Dim vect As On3dVector = ghSurf.NormalAt(t1, t2)
                If (vect Is Nothing) Then Continue For

                'set data lines
                iData.SetData(0, pt)
                iData.SetData(1, vect)
                ' Parameters are packed as x=u, y=v, z=0.
                iData.SetData(2, New EH_Point(t1, t2, 0))
            Next
        Next
    End Sub

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_DivideSurface
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{082976F0-C741-4df8-A1D4-89891BF8619F}")
        End Get
    End Property

End Class
End Namespace
