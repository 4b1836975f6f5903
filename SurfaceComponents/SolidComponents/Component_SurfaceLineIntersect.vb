' Intersects a surface with a line and outputs overlap curves, intersection points, and each
' point's surface uv coordinates and normal. SolveInstance reads the surface, the line and the
' Limit flag, and returns quietly on missing or invalid input. It builds a segment for the
' surface's bounding box with Param_Line.LineThroughBox and intersects that line curve with the
' surface's BRep at the active document tolerance. Each failure posts a warning and ends the solve
' before output. The Limit flag cuts both result loops after their first item, and outputs 1 to 3
' are written together for each point.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters

Namespace SolidComponents
Public Class Component_SurfaceLineIntersect
    Inherits Grasshopper.Kernel.EH_Component


#Region " Component Information "
    Public Sub New()
        ''' Call to base constructor
        MyBase.New( _
            "Surface | Line", _
            "SCX", _
            "Solve intersection events for a surface and a line.", _
            "Intersect", _
            "Mathematical" _
            )
    End Sub

#End Region

#Region " Compiler Overrides "
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
        pManager.Register_SurfaceParam("Surface", "S", "Base surface", False)
        pManager.Register_LineParam("Line", "L", "Intersection line", False)
        ' This is read as index 2 in SolveInstance; when it is True, both result loops stop after
        ' index 0.
        pManager.Register_BooleanParam("Limit", "Lf", "Limit to first intersection", False, False)

    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
        pManager.Register_CurveParam("Curves", "C", "Intersection overlap curves")
        pManager.Register_PointParam("Points", "P", "Intersection points")
        ' Index 2 holds (u, v, 0) points in parameter space, not world positions, which is why its
        ' preview is switched off just below.
        pManager.Register_PointParam("UV Points", "uv", "Surface {uv} coordinates at intersection events")
        pManager.Register_VectorParam("Normal", "N", "Surface normal vector at intersection events")

        'Deactivate preview geometry
        pManager.Param(2).PreviewGeometry = False
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
        Dim Surface As Grasshopper.Kernel.Types.EH_Surface = Nothing
        Dim Line As Grasshopper.Kernel.Types.EH_Line = Nothing
        Dim First As Grasshopper.Kernel.Types.EH_Boolean = Nothing

        If Not iData.GetData(Of Grasshopper.Kernel.Types.EH_Surface)(0, Surface) Then Return
        If Not iData.GetData(Of Grasshopper.Kernel.Types.EH_Line)(1, Line) Then Return
        If Not iData.GetData(Of Grasshopper.Kernel.Types.EH_Boolean)(2, First) Then Return

        If Not Surface.IsValid Then Return
        If Not Line.IsValid Then Return
        ' Invalid inputs, including the flag, end the solve silently with no message.
        If Not First.IsValid Then Return

        'Compute bounding box
        Dim BBox As RMA.OpenNURBS.IOnBoundingBox = Surface.Boundingbox
        If BBox Is Nothing Then
            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Bounding box computatation failed")
            Return
        End If

        'Create ray through bounding box
        Dim ROut As RMA.OpenNURBS.OnLine = Param_Line.LineThroughBox(Line, BBox)
        ' The intersection runs on the LineThroughBox result, not on the input line itself. A
        ' Nothing result ends the solve with a warning.
        If ROut Is Nothing Then
            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Ray could not be projected.")
            Return
        End If

        'Intersect ray with BRep
        Dim iCurves() As RMA.OpenNURBS.OnCurve = Nothing
        Dim iPoints As New RMA.OpenNURBS.On3dPointArray
        ' The active Rhino document's absolute tolerance sets how close the segment must pass to
        ' the surface to count as a hit.
        If Not RMA.Rhino.RhUtil.RhinoCurveBrepIntersect(New RMA.OpenNURBS.OnLineCurve(ROut), Surface.BRep, RMA.Rhino.RhUtil.RhinoApp.ActiveDoc.AbsoluteTolerance, iCurves, iPoints) Then
            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Intersection failed")
            Return
        End If

        Dim cI As Integer
        For cI = 0 To iCurves.Length - 1
            ' With Limit true, cI = 1 leaves the loop, so at most iCurves(0) is output.
            If First.Value And cI > 0 Then Exit For
            iData.SetData(0, New Grasshopper.Kernel.Types.EH_Curve(iCurves(cI)))
        Next

        Dim uPara As Double
        Dim vPara As Double
        ' With Limit true and, say, two hits, cI = 1 exits before any output, so only iPoints(0),
        ' with its uv and normal, is written.
        For cI = 0 To iPoints.Count - 1
            If First.Value And cI > 0 Then Exit For
            iData.SetData(1, iPoints.Item(cI))
            ' The intersection does not return the uv pair, so it is recovered by closest-point
            ' projection. uPara and vPara carry over between passes.
            Surface.Surface.GetClosestPoint(iPoints.Item(cI), uPara, vPara)
            iData.SetData(2, New RMA.OpenNURBS.On3dPoint(uPara, vPara, 0))
            iData.SetData(3, Surface.Surface.NormalAt(uPara, vPara))
        Next

    End Sub


    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            ' This fixed GUID identifies the component in saved definitions and must stay
            ' unchanged.
            Return New Guid("{C2C73357-BFD2-45af-89FF-40CA02A3442F}")
        End Get
    End Property

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Resources.Default_24x24_SurfaceLineIntersection
        End Get
    End Property
#End Region

End Class
End Namespace
