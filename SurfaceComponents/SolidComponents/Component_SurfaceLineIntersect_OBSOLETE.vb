' Intersects a surface with a line and outputs all overlap curves, all intersection points, and
' each point's surface uv coordinates and normal, while staying hidden from the interface.
' SolveInstance gets the surface and the line and returns silently if either is missing or
' invalid. It turns the line into a segment for the surface's bounding box through
' Param_Line.LineThroughBox and intersects that segment with the surface's BRep. Any failing step
' posts a warning and leaves all outputs unset. Otherwise every curve and every point is written,
' with outputs 1 to 3 filled together for each point.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters

Namespace SolidComponents
Public Class Component_SurfaceLineIntersect_OBSOLETE
    Inherits Grasshopper.Kernel.EH_Component


#Region " Component Information "
    Public Sub New()
        ''' Call to base constructor
        MyBase.New( _
            "Surface | Line [OBSOLETE]", _
            "SCX", _
            "Solve intersection events for a surface and a line.", _
            "Intersect", _
            "Mathematical" _
            )
    End Sub

    ''' <summary>
    ''' Returning False keeps this component out of the menus; its ComponentGuid still identifies it
    ''' when a saved definition refers to it.
    ''' </summary>
    Public Overrides ReadOnly Property ExposeInUI() As Boolean
        Get
            Return False
        End Get
    End Property
#End Region

#Region " Compiler Overrides "
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
        pManager.Register_SurfaceParam("Surface", "S", "Base surface", False)
        pManager.Register_LineParam("Line", "L", "Intersection line", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
        pManager.Register_CurveParam("Curves", "C", "Intersection overlap curves")
        pManager.Register_PointParam("Points", "P", "Intersection points")
        ' UV points are parameter coordinates stored as (u, v, 0), so drawing them in world space
        ' has no meaning and preview for index 2 is disabled below.
        pManager.Register_PointParam("UV Points", "uv", "Surface {uv} coordinates at intersection events")
        pManager.Register_VectorParam("Normal", "N", "Surface normal vector at intersection events")

        'Deactivate preview geometry
        pManager.Param(2).PreviewGeometry = False
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
        Dim Surface As Grasshopper.Kernel.Types.EH_Surface = Nothing
        Dim Line As Grasshopper.Kernel.Types.EH_Line = Nothing

        If Not iData.GetData(Of Grasshopper.Kernel.Types.EH_Surface)(0, Surface) Then Return
        If Not iData.GetData(Of Grasshopper.Kernel.Types.EH_Line)(1, Line) Then Return

        If Not Surface.IsValid Then Return
        If Not Line.IsValid Then Return

        'Compute bounding box
        Dim BBox As RMA.OpenNURBS.IOnBoundingBox = Surface.Boundingbox
        ' A missing box stops the solve before a segment can be built.
        If BBox Is Nothing Then
            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Bounding box computatation failed")
            Return
        End If

        'Create ray through bounding box
        Dim ROut As RMA.OpenNURBS.OnLine = Param_Line.LineThroughBox(Line, BBox)
        ' The line is replaced by the LineThroughBox result for this box before intersecting, and
        ' a Nothing result ends the solve with a warning.
        If ROut Is Nothing Then
            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Ray could not be projected.")
            Return
        End If

        'Intersect ray with BRep
        Dim iCurves() As RMA.OpenNURBS.OnCurve = Nothing
        Dim iPoints As New RMA.OpenNURBS.On3dPointArray
        ' Hits are found at the active Rhino document's absolute tolerance; a False return posts a
        ' warning and writes nothing.
        If Not RMA.Rhino.RhUtil.RhinoCurveBrepIntersect(New RMA.OpenNURBS.OnLineCurve(ROut), Surface.BRep, RMA.Rhino.RhUtil.RhinoApp.ActiveDoc.AbsoluteTolerance, iCurves, iPoints) Then
            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Intersection failed")
            Return
        End If

        Dim iCurve As RMA.OpenNURBS.OnCurve
        Dim iPt As Integer
        ' All returned curves go to output 0, and no count limit applies.
        For Each iCurve In iCurves
            iData.SetData(0, New Grasshopper.Kernel.Types.EH_Curve(iCurve))
        Next

        Dim uPara As Double
        Dim vPara As Double
        For iPt = 0 To iPoints.Count - 1
            iData.SetData(1, iPoints.Item(iPt))
            ' Closest-point projection recovers u and v for each hit. A hit at u = 1.5, v = 0
            ' gives the uv output (1.5, 0, 0), and the normal is evaluated at those same
            ' parameters.
            Surface.Surface.GetClosestPoint(iPoints.Item(iPt), uPara, vPara)
            iData.SetData(2, New RMA.OpenNURBS.On3dPoint(uPara, vPara, 0))
            iData.SetData(3, Surface.Surface.NormalAt(uPara, vPara))
        Next

    End Sub


    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            ' This fixed GUID identifies the component in saved definitions.
            Return New Guid("{F61160FC-CBED-4de2-A9E2-5B1D03C97303}")
        End Get
    End Property

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            ' Uses the same icon resource as Component_SurfaceLineIntersect.
            Return My.Resources.Resources.Default_24x24_SurfaceLineIntersection
        End Get
    End Property
#End Region

End Class
End Namespace
