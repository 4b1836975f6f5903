' Unions a list of planar closed curves into region outlines, either passing a single valid curve
' straight through or running the full pipeline. The pipeline picks a plane, flattens the closed
' curves onto it with ProjectCurves and turns each into planar breps with FillCurves. It then
' unions those breps with the document's absolute tolerance and rebuilds outlines from the
' boundary edges of each resulting region. The plane is either the supplied one or one fitted by
' FindPlane through the control points of all input curves, and that same plane drives both the
' projection and the boolean.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Imports RMA.OpenNURBS
Imports RMA.Rhino


Namespace SolidComponents
Public Class Component_CurveBooleanUnion
    Inherits EH_Component

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{1222394F-0D33-4f31-9101-7281BDE89FE5}")
        End Get
    End Property

    Public Sub New()
        MyBase.New("Curve Union", "Union", "Union of a set of planar curves", _
                    "Intersect", "Boolean")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)

        pManager.Register_CurveParam("Curves", "C", "Curves for boolean union operation")
        pManager.Register_PlaneParam("Plane", "P", "Optional plane for boolean solution", False)
        pManager(1).OptionalParameter = True

    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)

        pManager.Register_CurveParam("Result", "R", "Result outlines of boolean union")

    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)

        '1 - Get input parameters
        Dim infile As New List(Of EH_Curve)
        Dim in_plane As EH_Plane = Nothing
        Dim inplane As OnPlane = Nothing

        ' An empty input list ends the solve with no output and no message.
        If Not iData.GetDataList(0, infile) Then Return
        If infile.Count = 0 Then Return
        ' A lone valid curve is returned untouched, without projection or a closed check; a lone
        ' invalid curve falls through to the full pipeline.
        If infile.Count = 1 AndAlso infile(0).IsValid Then
            iData.SetData(0, infile(0))
            Return
        End If

        ' The return value is ignored, so in_plane stays Nothing when no plane is connected.
        iData.GetData(Of EH_Plane)(1, in_plane)

        ' Both a missing and an invalid plane lead to a plane fitted through the curves' control
        ' points.
        If in_plane Is Nothing Then
            inplane = FindPlane(infile)
        ElseIf in_plane.IsValid Then
            inplane = in_plane.DuplicatePlaneGeometry()
        Else
            inplane = FindPlane(infile)
        End If

        '2 - Execute

        'a)  project
        Dim lCurves = ProjectCurves(infile, inplane)

        'b)  make planar breps
        Dim lBreps = FillCurves(lCurves)

        ' Reached when every curve was null, open, invalid after projection or could not be
        ' filled.
        If lBreps.Count = 0 Then
            AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, _
                              "No valid curves remained after projection")
            Return
        End If

        'c)  boolean union
        Dim regions() As OnBrep = Nothing
        RhUtil.RhPlanarRegionBoolean(lBreps.ToArray(), inplane, RhUtil.RhinoApp.ActiveDoc.AbsoluteTolerance, regions)

        '3 - Set Output
        If regions Is Nothing Then
            AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Region union returned no results.")
            Return
        End If

        For Each region In regions

            'get outlines
            Dim rcurve As New List(Of OnCurve)()
            For Each be As OnBrepEdge In region.m_E

                ' Only edges used by exactly one trim lie on a region's outer or hole boundary;
                ' edges shared by two trims are interior seams. Edges without a 3d curve index
                ' have nothing to duplicate.
                If be.m_ti.Count() <> 1 OrElse be.m_c3i < 0 Then
                    Continue For
                End If

                Dim c As OnCurve = be.DuplicateCurve()
                ' Set c direction to match the way it appears in face c
                ' (Because (m_bRev&&m_bRev3d)||(!m_bRev&&!m_bRev3d) determines
                ' the natural direction for c)
                If (region.m_T(be.m_ti(0)).m_bRev3d) Then
                    c.Reverse()
                End If
                If (region.m_T(be.m_ti(0)).Face().m_bRev) Then
                    c.Reverse()
                End If
                rcurve.Add(c)
            Next

            Dim m_Curves As OnCurve() = Nothing
            ' Joins the separate edge pieces of a region into longer outlines; a failed merge
            ' stops the whole solve.
            If Not RhUtil.RhinoMergeCurves(rcurve.ToArray(), m_Curves) Then

                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Region merge failed")
                Return
            End If

            For Each c In m_Curves

                iData.SetData(0, c)

            Next c

        Next

    End Sub

    Public Shared Function FindPlane(ByVal C As List(Of EH_Curve)) As OnPlane

        Dim p_points As New ArrayOn3dPoint(500)

        For Each EC In C

            If Not EC.IsValid Then Continue For

            Dim NC As OnNurbsCurve = EC.Curve.NurbsCurve()

            If NC Is Nothing Then Continue For

            ' Control points stand in for curve shape; invalid curves and curves without a NURBS
            ' form add no points.
            For j As Integer = 0 To NC.CVCount() - 1

                Dim P As New On3dPoint()
                NC.GetCV(j, P)
                p_points.Append(P)

            Next

        Next


        Dim plane As New OnPlane()
        Dim bb As New OnBoundingBox()
        RhUtil.RhinoFitPlaneToPoints(p_points, plane, bb)

        Return plane

    End Function

    Public Shared Function ProjectCurves(ByVal C As List(Of EH_Curve), ByVal P As IOnPlane) As List(Of OnCurve)

        Dim returns As New List(Of OnCurve)

        Dim proj As New OnXform()
        ' The transform flattens geometry onto the plane along its normal, so curves in parallel
        ' planes end up coplanar.
        proj.PlanarProjection(P)

        For Each E As EH_Curve In C

            Dim cur As OnCurve = E.Curve

            If cur Is Nothing Then Continue For
            ' Open curves are dropped because they cannot bound a planar region.
            If Not cur.IsClosed() Then Continue For

            ' Works on a copy so the incoming curve is not transformed in place.
            Dim m_curve As OnCurve = cur.DuplicateCurve()
            m_curve.Transform(proj)

            If m_curve.IsValid Then
                returns.Add(m_curve)
            End If
        Next

        Return returns

    End Function

    Public Shared Function FillCurves(ByVal C As List(Of OnCurve)) As List(Of OnBrep)

        Dim returns As New List(Of OnBrep)

        For Each ECurve In C


            Dim srf() As OnBrep = Nothing
            ' Each curve is filled on its own, so overlaps are left for the boolean step; a single
            ' curve may yield several breps, and a failed or empty fill is skipped.
            If RhUtil.RhinoMakePlanarBreps(New IOnCurve() {ECurve}, srf) Then

                If srf Is Nothing Then Continue For

                returns.AddRange(srf)

            End If

        Next

        Return returns

    End Function

End Class
End Namespace
