' Intersects a BRep with a line in a Grasshopper component and outputs overlap curves and
' intersection points. SolveInstance reads the three inputs in registration order and stops
' without output on missing or invalid data. It then turns the line into a segment across the
' BRep's bounding box with Param_Line.LineThroughBox and passes that segment, as a line curve, to
' RhinoCurveBrepIntersect. Each failing step posts a warning and ends the solve before any output
' is set, and the Limit input cuts both result loops down to their first item.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters

Namespace SolidComponents
Public Class Component_BRepLineIntersect
    Inherits Grasshopper.Kernel.EH_Component

#Region " Component Information "
    Public Sub New()
        ''' Call to base constructor
        MyBase.New( _
            "BRep | Line", _
            "BLX", _
            "Solve intersection events for a BRep and a line.", _
            "Intersect", _
            "Mathematical" _
            )
    End Sub
#End Region

#Region " Compiler Overrides "
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
        ' Registration order sets the input indices 0, 1 and 2 that SolveInstance reads with
        ' GetData. Reordering these calls without changing those indices would read the wrong
        ' data.
        pManager.Register_BRepParam("BRep", "B", "Base BRep", False)
        pManager.Register_LineParam("Line", "L", "Intersection line", False)
        pManager.Register_BooleanParam("Limit", "Lf", "Limit to first intersection", False, False)

    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
        pManager.Register_CurveParam("Curves", "C", "Intersection overlap curves")
        pManager.Register_PointParam("Points", "P", "Intersection points")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
        Dim BRep As Grasshopper.Kernel.Types.EH_Brep = Nothing
        Dim First As Grasshopper.Kernel.Types.EH_Boolean = Nothing
        Dim Line As Grasshopper.Kernel.Types.EH_Line = Nothing

        If Not iData.GetData(Of Grasshopper.Kernel.Types.EH_Brep)(0, BRep) Then Return
        If Not iData.GetData(Of Grasshopper.Kernel.Types.EH_Line)(1, Line) Then Return
        If Not iData.GetData(Of Grasshopper.Kernel.Types.EH_Boolean)(2, First) Then Return

        If Not BRep.IsValid Then Return
        If Not Line.IsValid Then Return
        If Not First.IsValid Then Return

        'Compute bounding box
        Dim BBox As RMA.OpenNURBS.IOnBoundingBox = BRep.Boundingbox
        ' Without a box there is nothing to pass to LineThroughBox, so the solve ends here with a
        ' warning and no outputs.
        If BBox Is Nothing Then
            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "BRep bounding box could not be resolved")
            Return
        End If

        'Create ray through bounding box
        Dim ROut As RMA.OpenNURBS.OnLine = Param_Line.LineThroughBox(Line, BBox)
        If ROut Is Nothing Then
            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Line through box operation could not be resolved")
            Return
        End If

        'Intersect ray with BRep
        Dim iCurves() As RMA.OpenNURBS.OnCurve = Nothing
        Dim iPoints As New RMA.OpenNURBS.On3dPointArray
        ' The active Rhino document's absolute tolerance is used, so the same inputs can give
        ' different hits in documents with different tolerances. On a False return, iCurves and
        ' iPoints are not read.
        If Not RMA.Rhino.RhUtil.RhinoCurveBrepIntersect(New RMA.OpenNURBS.OnLineCurve(ROut), BRep.BRep, RMA.Rhino.RhUtil.RhinoApp.ActiveDoc.AbsoluteTolerance, iCurves, iPoints) Then
            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Intersection failed")
            Return
        End If

        Dim cI As Integer
        For cI = 0 To iCurves.Length - 1
            ' With Limit true only index 0 passes. For three overlap curves, cI = 1 exits the
            ' loop, so only iCurves(0) is set. And evaluates both sides, which has no side effect
            ' here.
            If First.Value And cI > 0 Then Exit For
            iData.SetData(0, New Grasshopper.Kernel.Types.EH_Curve(iCurves(cI)))
        Next

        For cI = 0 To iPoints.Count - 1
            If First.Value And cI > 0 Then Exit For
            iData.SetData(1, iPoints.Item(cI))
        Next

    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            ' This fixed GUID identifies the component in saved definitions and must not change.
            Return New Guid("{FF880808-6DAF-4f6c-88C1-058120AD6BA9}")
        End Get
    End Property

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            ' Uses the same icon resource as Component_BRepLineIntersect_OBSOLETE.
            Return My.Resources.Resources.Default_24x24_BRepLineIntersection
        End Get
    End Property
#End Region

End Class
End Namespace
