' Intersects a curve with a surface and reports, for each intersection point, its location,
' surface uv coordinates, surface normal, curve parameter and curve tangent. SolveInstance
' validates both inputs and runs RhinoCurveBrepIntersect against the surface's BRep form. It
' writes overlap curves to output 0, then loops over the points and derives the other outputs by
' closest-point projection. Outputs 1 to 5 are set together in each pass, so their items line up
' point by point.
Imports Grasshopper.Kernel

Namespace SolidComponents
Public Class Component_SurfaceCurveIntersect
    Inherits Grasshopper.Kernel.EH_Component

#Region " Component Information "
    Public Sub New()
        ''' Call to base constructor
        MyBase.New( _
            "Surface | Curve", _
            "SCX", _
            "Solve intersection events for a surface and a curve.", _
            "Intersect", _
            "Physical" _
            )
    End Sub
#End Region

#Region " Compiler Overrides "
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
        pManager.Register_SurfaceParam("Surface", "S", "Base surface", False)
        pManager.Register_CurveParam("Curve", "C", "Intersection curve", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
        pManager.Register_CurveParam("Curves", "C", "Intersection overlap curves")
        pManager.Register_PointParam("Points", "P", "Intersection points")
        ' UV points are packed as (u, v, 0). They are parameter values, not world locations, which
        ' is why preview is switched off for this index 2 output.
        pManager.Register_PointParam("UV Points", "uv", "Surface {uv} coordinates at intersection events")
        pManager.Register_VectorParam("Normal", "N", "Surface normal vector at intersection events")
        pManager.Register_DoubleParam("Parameters", "t", "Curve parameter at intersection events")
        pManager.Register_VectorParam("Tangent", "T", "Curve tangent vector at intersection events")

        'Deactivate preview geometry
        MyBase.OutputParams(2).PreviewGeometry = False
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
        Dim Surface As Grasshopper.Kernel.Types.EH_Surface = Nothing
        Dim Curve As Grasshopper.Kernel.Types.EH_Curve = Nothing

        If Not iData.GetData(Of Grasshopper.Kernel.Types.EH_Surface)(0, Surface) Then Return
        If Not iData.GetData(Of Grasshopper.Kernel.Types.EH_Curve)(1, Curve) Then Return

        ' Invalid inputs end the solve silently, with no runtime message.
        If Not Surface.IsValid Then Return
        If Not Curve.IsValid Then Return

        'Intersect Curve with BRep
        Dim iCurves() As RMA.OpenNURBS.OnCurve = Nothing
        Dim iPoints As New RMA.OpenNURBS.On3dPointArray
        ' Curve.Curve is used as given, with no extension, so only hits within the curve's own
        ' extent are found, at the active document's tolerance.
        If Not RMA.Rhino.RhUtil.RhinoCurveBrepIntersect(Curve.Curve, Surface.BRep, RMA.Rhino.RhUtil.RhinoApp.ActiveDoc.AbsoluteTolerance, iCurves, iPoints) Then
            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Intersection failed")
            Return
        End If

        Dim cI As Integer
        For cI = 0 To iCurves.Length - 1
            iData.SetData(0, New Grasshopper.Kernel.Types.EH_Curve(iCurves(cI)))
        Next

        Dim pI As Integer
        Dim uPara As Double
        Dim vPara As Double
        Dim tPara As Double
        ' The intersection returns only world points, so u, v and t are recovered by projecting
        ' each point back onto the surface and the curve. uPara, vPara and tPara are reused across
        ' passes.
        For pI = 0 To iPoints.Count - 1
            iData.SetData(1, iPoints.Item(pI))
            Surface.Surface.GetClosestPoint(iPoints.Item(pI), uPara, vPara)
            Curve.Curve.GetClosestPoint(iPoints.Item(pI), tPara)
            ' A hit at surface parameters u = 0.25, v = 0.8 is output as the point (0.25, 0.8, 0).
            iData.SetData(2, New RMA.OpenNURBS.On3dPoint(uPara, vPara, 0))
            iData.SetData(3, Surface.Surface.NormalAt(uPara, vPara))
            iData.SetData(4, tPara)
            ' The tangent is evaluated at the projected parameter, so it belongs to the curve
            ' point nearest the hit.
            iData.SetData(5, Curve.Curve.TangentAt(tPara))
        Next

    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            ' This fixed GUID identifies the component in saved definitions.
            Return New Guid("{68546DD0-AA82-471c-87E9-81CB16AC50ED}")
        End Get
    End Property

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Resources.Default_24x24_SurfaceCurveIntersection
        End Get
    End Property
#End Region

End Class
End Namespace
