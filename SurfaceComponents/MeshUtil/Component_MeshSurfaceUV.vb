' Builds a quad mesh over a surface by sampling a regular grid of Nu by Nv cells. UVGrid samples
' evenly in surface parameters. UVGridEqualized instead follows arc length along curves fitted
' across a series of isocurves, built with GenerateUIsoSeries, FitEqualizedIsoCurve and
' PointAtRatio. Both fill three parallel lists (points, normals, and whether each sample lies on
' the trimmed face) in U-major order with Nv + 1 samples per row. SolveInstance then turns each
' grid cell into a quad, keeping or dropping it by the trim flags. Finally it removes vertices
' that no kept quad uses.
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace MeshUtil

    Public Class Component_MeshSurfaceUV
        Inherits EH_Component

        Public Sub New()
            MyBase.New("Mesh Surface", _
                       "Mesh UV", _
                       "Create a Surface UV mesh", _
                       "Mesh", _
                       "Triangulation")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            pManager.Register_SurfaceParam("Surface", "S", "Surface geometry", False)
            pManager.Register_IntegerParam("U Count", "U", "Number of quads in U direction", 5, False)
            pManager.Register_IntegerParam("V Count", "V", "Number of quads in V direction", 5, False)
            ' When Overhang is True, a quad is kept if any one of its corners is on the face, so
            ' faces may stick out past trims. When it is False, all four corners must be on the
            ' face.
            pManager.Register_BooleanParam("Overhang", "H", "Allow faces to overhang trims", True, False)
            pManager.Register_BooleanParam("Equalize", "Q", "Equalize span length", False, False)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            pManager.Register_MeshParam("Mesh", "M", "UV Mesh")
        End Sub

        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            Dim Surface As Grasshopper.Kernel.Types.EH_Surface = Nothing
            If iData.GetData(0, Surface) = False Then
                Return
            End If

            ' get input parameters
            Dim Nu As Integer
            If iData.GetData(1, Nu) = False Then
                Return
            End If
            Dim Nv As Integer
            If iData.GetData(2, Nv) = False Then
                Return
            End If
            Dim bClipToSurface As Boolean
            If iData.GetData(3, bClipToSurface) = False Then
                Return
            End If
            Dim bEqualized As Boolean
            If iData.GetData(4, bEqualized) = False Then
                Return
            End If

            If Surface.IsValid = False Then
                Return
            End If
            ' Counts below 1 end the solve silently. A count of 1 still yields two sample rows in
            ' that direction.
            If Nu < 1 Then
                Return
            End If
            If Nv < 1 Then
                Return
            End If

            ' create mesh
            Dim pts As New List(Of RMA.OpenNURBS.On3dPoint)
            Dim nor As New List(Of RMA.OpenNURBS.On3dVector)
            Dim inc As New List(Of Boolean)
            ' Only the equalized path can fail, and it reports an error when it does. The plain
            ' grid has no failure return.
            If bEqualized = True Then
                If Not UVGridEqualized(Surface, Nu, Nv, pts, nor, inc) Then AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Equalized UV grid could not be computed") : Return
            Else
                UVGrid(Surface, Nu, Nv, pts, nor, inc)
            End If

            ' The mesh is created with room for Nu * Nv faces (the most possible) and one vertex
            ' per sample, with vertex normals enabled.
            Dim mesh As New RMA.OpenNURBS.OnMesh(Nu * Nv, pts.Count, True, False)
            For p As Integer = 0 To pts.Count - 1
                ' Points and normals are narrowed to single precision. Vertex p corresponds to
                ' sample p in all three lists, which keeps the grid indices below valid.
                mesh.m_V.Append(New RMA.OpenNURBS.On3fPoint(Convert.ToSingle(pts(p).x), Convert.ToSingle(pts(p).y), Convert.ToSingle(pts(p).z)))
                mesh.m_N.Append(New RMA.OpenNURBS.On3fVector(Convert.ToSingle(nor(p).x), Convert.ToSingle(nor(p).y), Convert.ToSingle(nor(p).z)))
            Next
            ' p0 counts only the quads actually kept, so face slots are filled densely from 0 with
            ' no gaps.
            Dim p0 As Integer = 0
            For U As Integer = 0 To Nu - 1
                For V As Integer = 0 To Nv - 1
                    ' Samples are stored U-major with Nv + 1 per row. For Nv = 3, cell U = 1, V =
                    ' 2 gives i0 = 6, i1 = 10, i2 = 11, i3 = 7, walking the cell corners in order
                    ' around it.
                    Dim i0 As Integer = U * (Nv + 1) + V
                    Dim i1 As Integer = i0 + (Nv + 1)
                    Dim i2 As Integer = i1 + 1
                    Dim i3 As Integer = i0 + 1
                    If bClipToSurface = True Then
                        If inc(i0) = True OrElse _
                           inc(i1) = True OrElse _
                           inc(i2) = True OrElse _
                           inc(i3) = True Then
                            mesh.SetQuad(p0, i0, i1, i2, i3)
                            p0 += 1
                        End If
                    Else
                        If inc(i0) = True AndAlso _
                           inc(i1) = True AndAlso _
                           inc(i2) = True AndAlso _
                           inc(i3) = True Then
                            mesh.SetQuad(p0, i0, i1, i2, i3)
                            p0 += 1
                        End If
                    End If
                Next
            Next
            ' Dropped quads can leave samples that no face references. Culling removes them, so
            ' the vertex count can end up smaller than pts.Count.
            mesh.CullUnusedVertices()
            iData.SetData(0, mesh)

        End Sub

        ''' <summary>
        ''' Produces (Nu + 1) * (Nv + 1) samples at evenly spaced normalized parameters. On an
        ''' untrimmed surface every sample is marked as included.
        ''' </summary>
        Protected Sub UVGrid(ByVal srf As EH_Surface, ByVal Nu As Integer, ByVal Nv As Integer, ByVal pts As List(Of RMA.OpenNURBS.On3dPoint), ByVal nor As List(Of RMA.OpenNURBS.On3dVector), ByVal inc As List(Of Boolean))
            Dim surface As RMA.OpenNURBS.IOnSurface = srf.Surface
            Dim trimmed As Boolean = srf.Trimmed
            For U As Integer = 0 To Nu
                ' ParameterAt maps a 0 to 1 fraction onto the domain. With Nu = 4 and domain [0,
                ' 10], U = 1 gives u0 = 2.5.
                Dim u0 As Double = surface.Domain(0).ParameterAt(CDbl(U) / CDbl(Nu))
                For V As Integer = 0 To Nv
                    Dim v0 As Double = surface.Domain(1).ParameterAt(CDbl(V) / CDbl(Nv))
                    pts.Add(surface.PointAt(u0, v0))
                    nor.Add(surface.NormalAt(u0, v0))
                    If trimmed = True Then
                        inc.Add(srf.IsPointOnFace(u0, v0))
                    Else
                        inc.Add(True)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Returns False as soon as any curve fit, arc-length lookup or closest-point projection
        ''' fails. Samples added before the failure stay in the lists, but the caller discards them.
        ''' </summary>
        Protected Function UVGridEqualized(ByVal srf As EH_Surface, ByVal Nu As Integer, ByVal Nv As Integer, ByVal pts As List(Of RMA.OpenNURBS.On3dPoint), ByVal nor As List(Of RMA.OpenNURBS.On3dVector), ByVal inc As List(Of Boolean)) As Boolean
            Dim surface As RMA.OpenNURBS.IOnSurface = srf.Surface
            Dim trimmed As Boolean = srf.Trimmed
            ' The isocurve series is computed once and reused for every U row, since only the
            ' arc-length fraction changes between rows.
            Dim isoCurves As List(Of RMA.OpenNURBS.OnCurve) = GenerateUIsoSeries(surface, 2.0)
            For U As Integer = 0 To Nu
                ' For row U, the point at arc-length fraction U / Nu is taken on every isocurve,
                ' and a curve is fitted through those points. The V samples are then placed along
                ' that fitted curve.
                Dim curve As RMA.OpenNURBS.OnCurve = FitEqualizedIsoCurve(surface, isoCurves, CDbl(U) / CDbl(Nu))
                If curve Is Nothing Then
                    Return False
                End If
                For V As Integer = 0 To Nv
                    Dim u0 As Double
                    Dim v0 As Double
                    Dim clos As RMA.OpenNURBS.On3dPoint
                    Dim vpar As Double
                    ' The V samples divide the fitted curve by arc length rather than by
                    ' parameter, which is what evens out the spans. Each point is projected back
                    ' to the surface to get its (u, v) parameters.
                    If curve.GetNormalizedArcLengthPoint(CDbl(V) / CDbl(Nv), vpar) = False Then
                        Return False
                    End If
                    clos = curve.PointAt(vpar)
                    If surface.GetClosestPoint(clos, u0, v0) = False Then
                        Return False
                    End If
                    pts.Add(surface.PointAt(u0, v0))
                    nor.Add(surface.NormalAt(u0, v0))
                    If trimmed = True Then
                        inc.Add(srf.IsPointOnFace(u0, v0))
                    Else
                        inc.Add(True)
                    End If
                Next
            Next
            Return True
        End Function

        ''' <summary>
        ''' Builds curves at evenly spaced values across the surface's second parameter domain,
        ''' using direction 0 in IsoCurve. The count is N times the span count in that direction:
        ''' with N = 2.0 and 3 spans, extent = 6, giving 7 curves from Min to Max.
        ''' </summary>
        Protected Function GenerateUIsoSeries(ByVal srf As RMA.OpenNURBS.IOnSurface, ByVal N As Double) As List(Of RMA.OpenNURBS.OnCurve)
            Dim umin As Double = srf.Domain(1).Min
            Dim umax As Double = srf.Domain(1).Max
            Dim extent As Integer = Convert.ToInt32((N * srf.SpanCount(1)))
            Dim list As New List(Of RMA.OpenNURBS.OnCurve)
            For U As Integer = 0 To extent
                Dim u0 As Double = (umin + CDbl(U) / CDbl(extent) * (umax - umin))
                list.Add(srf.IsoCurve(0, u0))
            Next
            Return list
        End Function

        ''' <summary>
        ''' Collects the surface parameters of the point at fraction dydx along each curve in c_set.
        ''' If any lookup fails, it returns Nothing, which makes UVGridEqualized return False.
        ''' </summary>
        Protected Function FitEqualizedIsoCurve(ByVal srf As RMA.OpenNURBS.IOnSurface, ByVal c_set As List(Of RMA.OpenNURBS.OnCurve), ByVal dydx As Double) As RMA.OpenNURBS.OnCurve
            Dim arr As New RMA.OpenNURBS.ArrayOn2dPoint()
            For I As Integer = 0 To c_set.Count - 1
                Dim p As RMA.OpenNURBS.On2dPoint = PointAtRatio(srf, c_set(I), dydx)
                If p Is Nothing Then
                    Return Nothing
                End If
                arr.Append(p)
            Next
            ' Interpolates a curve on the surface through the collected (u, v) points with a
            ' tolerance argument of 0.01. A Nothing result is caught by the caller.
            Return RMA.Rhino.RhUtil.RhinoInterpolatePointsOnSurface(srf, arr, 0, 0.01, 0)
        End Function

        ''' <summary>
        ''' Finds the point at normalized arc-length fraction dydx on curve c and returns its
        ''' closest-point surface parameters as a 2D point. Returns Nothing if either step fails.
        ''' </summary>
        Protected Function PointAtRatio(ByVal srf As RMA.OpenNURBS.IOnSurface, ByVal c As RMA.OpenNURBS.IOnCurve, ByVal dydx As Double) As RMA.OpenNURBS.On2dPoint
            Dim vpar As Double
            If c.GetNormalizedArcLengthPoint(dydx, vpar) = False Then
                Return Nothing
            End If
            Dim u0 As Double
            Dim v0 As Double
            If srf.GetClosestPoint(c.PointAt(vpar), u0, v0) = False Then
                Return Nothing
            End If
            Return New RMA.OpenNURBS.On2dPoint(u0, v0)
        End Function

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{58CF422F-19F7-42f7-9619-FC198C51C657}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As Bitmap
            Get
                Return My.Resources.Default_24x24_MeshSurfaceUV
            End Get
        End Property
    End Class

End Namespace
