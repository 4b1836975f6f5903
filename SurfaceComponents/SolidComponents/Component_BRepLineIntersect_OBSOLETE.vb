' Intersects a BRep with a line and outputs every overlap curve and intersection point, while the
' class stays loadable but hidden from the interface. SolveInstance fetches the BRep and the line
' and returns quietly if either is missing or invalid. It then turns the line into a segment for
' the BRep's bounding box through Param_Line.LineThroughBox and hands it as a line curve to
' RhinoCurveBrepIntersect. A warning ends the solve at each failing step, so no partial output is
' written.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters

Namespace SolidComponents
Public Class Component_BRepLineIntersect_OBSOLETE
    Inherits Grasshopper.Kernel.EH_Component

#Region " Component Information "
    Public Sub New()
        ''' Call to base constructor
        MyBase.New( _
            "BRep | Line [OBSOLETE]", _
            "BLX", _
            "Solve intersection events for a BRep and a line.", _
            "Intersect", _
            "Mathematical" _
            )
    End Sub

    ''' <summary>
    ''' Returning False keeps this component out of the menus, while its ComponentGuid still
    ''' identifies it in definitions that already contain it.
    ''' </summary>
    Public Overrides ReadOnly Property ExposeInUI() As Boolean
        Get
            Return False
        End Get
    End Property
#End Region

#Region " Compiler Overrides "
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
        pManager.Register_BRepParam("BRep", "B", "Base BRep", False)
        pManager.Register_LineParam("Line", "L", "Intersection line", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
        pManager.Register_CurveParam("Curves", "C", "Intersection overlap curves")
        pManager.Register_PointParam("Points", "P", "Intersection points")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
        Dim BRep As Grasshopper.Kernel.Types.EH_Brep = Nothing
        Dim Line As Grasshopper.Kernel.Types.EH_Line = Nothing

        If Not iData.GetData(Of Grasshopper.Kernel.Types.EH_Brep)(0, BRep) Then Return
        If Not iData.GetData(Of Grasshopper.Kernel.Types.EH_Line)(1, Line) Then Return

        If Not BRep.IsValid Then Return
        If Not Line.IsValid Then Return

        'Compute bounding box
        Dim BBox As RMA.OpenNURBS.IOnBoundingBox = BRep.Boundingbox
        ' A missing bounding box stops the solve before LineThroughBox is called.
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
        ' The active document's absolute tolerance decides how close the segment must come to a
        ' face to count as a hit.
        If Not RMA.Rhino.RhUtil.RhinoCurveBrepIntersect(New RMA.OpenNURBS.OnLineCurve(ROut), BRep.BRep, RMA.Rhino.RhUtil.RhinoApp.ActiveDoc.AbsoluteTolerance, iCurves, iPoints) Then
            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Intersection failed")
            Return
        End If

        Dim iCurve As RMA.OpenNURBS.OnCurve
        Dim cI As Integer
        ' No count limit applies here: every returned curve is wrapped in EH_Curve for output 0,
        ' then every point goes to output 1.
        For Each iCurve In iCurves
            iData.SetData(0, New Grasshopper.Kernel.Types.EH_Curve(iCurve))
        Next

        For cI = 0 To iPoints.Count - 1
            iData.SetData(1, iPoints.Item(cI))
        Next

    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            ' This GUID differs from Component_BRepLineIntersect's, so the two classes are
            ' resolved separately.
            Return New Guid("{56D07F15-E6D5-448c-B96F-6B36AF0F5547}")
        End Get
    End Property

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Resources.Default_24x24_BRepLineIntersection
        End Get
    End Property
#End Region

End Class
End Namespace
