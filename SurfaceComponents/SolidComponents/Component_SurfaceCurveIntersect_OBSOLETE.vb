' Intersects a curve with a surface and outputs overlap curves, intersection points, and each
' point's surface uv coordinates and normal, while the class is hidden from the interface.
' SolveInstance fetches both inputs and requires LoadGeometry to succeed on each, posting a
' warning otherwise. It then intersects the curve with the surface's BRep and projects each hit
' back to the surface to find its uv and normal. Outputs 1, 2 and 3 are written together for each
' point, which keeps their items aligned.
Imports Grasshopper.Kernel

Namespace SolidComponents
Public Class Component_SurfaceCurveIntersect_OBSOLETE
    Inherits Grasshopper.Kernel.EH_Component

#Region " Component Information "
    Public Sub New()
        ''' Call to base constructor
        MyBase.New( _
            "SC Intersect [OBSOLETE]", _
            "SCX", _
            "Solve intersection events for a surface and a curve.", _
            "Intersect" _
            )
    End Sub


    ''' <summary>
    ''' False keeps this out of the component menus; the GUID below still identifies it in saved
    ''' files.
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
        pManager.Register_CurveParam("Curve", "C", "Intersection curve", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
        pManager.Register_CurveParam("Curves", "C", "Intersection overlap curves")
        pManager.Register_PointParam("Points", "P", "Intersection points")
        ' Index 2 holds (u, v, 0) parameter points rather than world positions, so its preview is
        ' turned off below.
        pManager.Register_PointParam("UV Points", "uvP", "Intersection {uv} coordinates")
        pManager.Register_VectorParam("Normal", "N", "Normal vector at intersection")

        'Deactivate preview geometry
        MyBase.OutputParams(2).PreviewGeometry = False
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
        Dim Surface As Grasshopper.Kernel.Types.EH_Surface = Nothing
        Dim Curve As Grasshopper.Kernel.Types.EH_Curve = Nothing

        If Not iData.GetData(Of Grasshopper.Kernel.Types.EH_Surface)(0, Surface) Then Return
        If Not iData.GetData(Of Grasshopper.Kernel.Types.EH_Curve)(1, Curve) Then Return

        ' Each input must report True from LoadGeometry. A False result posts a warning naming the
        ' failing input and ends the solve with no outputs.
        If Not Surface.LoadGeometry Then
            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Surface geometry failed to load")
            Return
        End If
        If Not Curve.LoadGeometry Then
            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Curve geometry failed to load")
            Return
        End If

        'Intersect curve with BRep
        Dim iCurves() As RMA.OpenNURBS.OnCurve = Nothing
        Dim iPoints As New RMA.OpenNURBS.On3dPointArray
        ' Hits are judged at the active Rhino document's absolute tolerance; on a False return a
        ' warning is posted and nothing is output.
        If Not RMA.Rhino.RhUtil.RhinoCurveBrepIntersect(Curve.Curve, Surface.BRep, RMA.Rhino.RhUtil.RhinoApp.ActiveDoc.AbsoluteTolerance, iCurves, iPoints) Then
            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Intersection failed")
            Return
        End If

        Dim iCurve As RMA.OpenNURBS.OnCurve
        Dim iPt As Integer
        ' Every returned overlap curve goes to output 0, with no count limit.
        For Each iCurve In iCurves
            iData.SetData(0, New Grasshopper.Kernel.Types.EH_Curve(iCurve))
        Next

        Dim uPara As Double
        Dim vPara As Double
        ' Each hit is projected back onto the surface to recover u and v, because the intersection
        ' call returns only world points. uPara and vPara are reused from pass to pass.
        For iPt = 0 To iPoints.Count - 1
            iData.SetData(1, iPoints.Item(iPt))
            Surface.Surface.GetClosestPoint(iPoints.Item(iPt), uPara, vPara)
            ' The uv pair is stored as a point with z = 0, so u = 2, v = 5 becomes (2, 5, 0).
            iData.SetData(2, New RMA.OpenNURBS.On3dPoint(uPara, vPara, 0))
            iData.SetData(3, Surface.Surface.NormalAt(uPara, vPara))
        Next

    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            ' This fixed GUID identifies the component in saved definitions.
            Return New Guid("{BDA0FF8B-C83A-4c3b-A11E-053756812F53}")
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
