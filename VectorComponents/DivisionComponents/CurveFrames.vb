' Builds oriented planes on curves. One component evaluates a single parameter; the other two
' divide the curve into N equal segments with the Rhino SDK and build a plane at each division
' parameter, writing plane and parameter in matching order. Curvature frames come from FrameAt,
' and where that fails a plane is built from the tangent and its cross product with a world axis.
' The horizontal variant ignores curvature and builds planes whose axes both lie parallel to world
' XY.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA

Namespace DivisionComponents
    Public Class Component_CurveFrame
        Inherits EH_Component

    #Region " Class Constructor "
        Public Sub New()
            MyBase.New("Curve Frame", "Frame", "Get the curvature frame of a curve at a specified parameter.", "Curve", "Analysis")
        End Sub
    #End Region

    #Region " Inputs / Outputs "
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            pManager.Register_CurveParam("Curve", "C", "Curve to evaluate", False)
            pManager.Register_DoubleParam("Parameter", "t", "Parameter on curve domain to evaluate", False)
        End Sub
        ''' <summary>
        ''' The single output index 0 is the one SolveInstance writes.
        ''' </summary>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            pManager.Register_PlaneParam("Frame", "F", "Curve frame at {t}")
        End Sub
    #End Region

        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            Dim gh_curve As EH_Curve = Nothing
            Dim gh_numeric As EH_Number = Nothing
            ' Missing or invalid inputs exit without writing a frame.
            If Not iData.GetData(0, gh_curve) Then Exit Sub
            If Not iData.GetData(1, gh_numeric) Then Exit Sub
            If gh_curve.IsValid = False Then Exit Sub
            If gh_numeric.IsValid = False Then Exit Sub
            ''''''''''''''''''''''''''''''''''''''''''''''
            Dim ccrv As OpenNURBS.IOnCurve = gh_curve.Curve
            Dim t As Double = gh_numeric.Value
            Dim frame As New OpenNURBS.OnPlane
            ''''''''''''''''''''''''''''''''''''''''''''''
            If ccrv.FrameAt(t, frame) Then
                iData.SetData(0, frame)
            Else
                ' Z holds the tangent and becomes the plane's X axis; Y starts as world Z and ends
                ' as the plane's Y axis.
                Dim Z As OpenNURBS.On3dVector = ccrv.TangentAt(t)
                Dim Y As New OpenNURBS.On3dVector(0.0#, 0.0#, 1.0#)
                ' IsParallelTo is nonzero for both parallel and opposite vectors, so a vertical
                ' tangent swaps in world X; otherwise the cross product would be zero and Unitize
                ' would fail.
                If Z.IsParallelTo(Y) <> 0 Then Y = New OpenNURBS.On3dVector(1.0#, 0.0#, 0.0#)
                ' The cross product is perpendicular to the tangent: tangent (1,0,0) with world Z
                ' gives (0,-1,0), and a vertical tangent (0,0,1) with world X gives (0,1,0).
                Y = OpenNURBS.OnUtil.ON_CrossProduct(Z, Y)
                Y.Unitize()
                ' The plane is built from origin, X direction and Y direction, so its normal is
                ' their cross product.
                Dim FR As New OpenNURBS.OnPlane(ccrv.PointAt(t), Z, Y)
                iData.SetData(0, FR)
            End If
            ''''''''''''''''''''''''''''''''''''''''''''''
        End Sub

    #Region " Additional properties "
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_CurveFrame
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{6B2A5853-07AA-4329-BA84-0A5D46B51DBD}")
            End Get
        End Property
    #End Region
    End Class

    Public Class Component_CurveFramesHorizontal
        Inherits EH_Component

        #Region " Class Constructor "
        Public Sub New()
            MyBase.New("Horizontal Frames", "Frames", "Generate a number of equally spaced, horizontally aligned curve frames.", "Curve", "Division")
        End Sub
        #End Region

        #Region " Inputs / Outputs "
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            pManager.Register_CurveParam("Curve", "C", "Curve to divide", False)
            pManager.Register_IntegerParam("Number", "N", "Number of segments", 10, False)
        End Sub
        ''' <summary>
        ''' Output indices 0 and 1 match the SetData calls in SolveInstance.
        ''' </summary>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            pManager.Register_PlaneParam("Frames", "F", "Curvature frames")
            pManager.Register_DoubleParam("Parameters", "t", "Parameter values at division points")
        End Sub
        #End Region

        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            Dim gh_curve As EH_Curve = Nothing
            Dim _n_segments As EH_Integer = Nothing
            If Not iData.GetData(0, gh_curve) Then Exit Sub
            If Not iData.GetData(1, _n_segments) Then Exit Sub
            If gh_curve.IsValid = False Then Exit Sub
            If _n_segments.IsValid = False Then Exit Sub
            ''''''''''''''''''''''''''''''''''''''''''''''
            Dim ccrv As OpenNURBS.IOnCurve = gh_curve.Curve
            Dim a_pt As New OpenNURBS.ArrayOn3dPoint
            Dim a_ts As New OpenNURBS.Arraydouble
            ' N segments with the end included gives N+1 parameters on an open curve; if the call
            ' returns False nothing is written.
            If RMA.Rhino.RhUtil.RhinoDivideCurve(ccrv, CInt(_n_segments), 0, False, True, a_pt, a_ts) Then
                For Each t As Double In a_ts
                    ' Despite its name, frame is a vector: the tangent flattened onto the XY
                    ' plane, later used as the plane's X axis.
                    Dim frame As OpenNURBS.On3dVector = ccrv.TangentAt(t)
                    frame.z = 0
                    ' A vertical tangent flattens to zero and cannot be unitized, so that
                    ' parameter is skipped in both outputs together; planes and parameters stay
                    ' paired, but the lists can be shorter than N+1.
                    If (Not frame.Unitize) Then Continue For
                    ' The second axis is world Z crossed with the flattened tangent: tangent
                    ' (3,4,5) flattens to (0.6,0.8,0), which gives (-0.8,0.6,0). It is already
                    ' unit length, and the plane's normal is (0,0,1) at every division.
                    Dim up As OpenNURBS.On3dVector = OpenNURBS.OnUtil.ON_CrossProduct(New OpenNURBS.On3dVector(0, 0, 1), frame)
                    Dim FR As New OpenNURBS.OnPlane(ccrv.PointAt(t), frame, up)
                    iData.SetData(0, FR)
                    iData.SetData(1, t)
                Next
            End If
            ''''''''''''''''''''''''''''''''''''''''''''''
        End Sub

        #Region " Additional properties "
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_CurveFramesHorizontal
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{8D058945-CE47-4e7c-82AF-3269295D7890}")
            End Get
        End Property
        #End Region
    End Class

    Public Class Component_CurveFrames
        Inherits EH_Component

        #Region " Class Constructor "
        Public Sub New()
            MyBase.New("Curve Frames", "Frames", "Generate a number of equally spaced curve frames.", "Curve", "Division")
        End Sub
        #End Region

        #Region " Inputs / Outputs "
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            pManager.Register_CurveParam("Curve", "C", "Curve to divide", False)
            pManager.Register_IntegerParam("Number", "N", "Number of segments", 10, False)
        End Sub
        ''' <summary>
        ''' Output indices 0 and 1 match the SetData calls in SolveInstance.
        ''' </summary>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            pManager.Register_PlaneParam("Frames", "F", "Curve frames")
            pManager.Register_DoubleParam("Parameters", "t", "Parameter values at division points")
        End Sub
        #End Region

        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            Dim gh_curve As EH_Curve = Nothing
            Dim _n_segments As EH_Integer = Nothing
            If Not iData.GetData(0, gh_curve) Then Exit Sub
            If Not iData.GetData(1, _n_segments) Then Exit Sub
            If gh_curve.IsValid = False Then Exit Sub
            If _n_segments.IsValid = False Then Exit Sub
            ''''''''''''''''''''''''''''''''''''''''''''''
            Dim ccrv As OpenNURBS.IOnCurve = gh_curve.Curve
            Dim a_pt As New OpenNURBS.ArrayOn3dPoint
            Dim a_ts As New OpenNURBS.Arraydouble
            ''''''''''''''''''''''''''''''''''''''''''''''
            If RMA.Rhino.RhUtil.RhinoDivideCurve(ccrv, CInt(_n_segments), 0, False, True, a_pt, a_ts) Then
                For Each t As Double In a_ts
                    Dim frame As New OpenNURBS.OnPlane
                    ' FrameAt gives the curvature frame at this parameter; where it fails the Else
                    ' branch builds the same fallback as the single-parameter component.
                    If ccrv.FrameAt(t, frame) Then
                        iData.SetData(0, frame)
                        iData.SetData(1, t)
                    Else
                        ' The tangent becomes the plane's X axis.
                        Dim tangent As OpenNURBS.On3dVector = ccrv.TangentAt(t)
                        Dim up As OpenNURBS.On3dVector = New OpenNURBS.On3dVector(0, 0, 1)
                        ' A vertical or downward tangent is parallel to world Z, so world X is
                        ' used instead to keep the cross product from vanishing.
                        If tangent.IsParallelTo(up) <> 0 Then up = New OpenNURBS.On3dVector(1, 0, 0)
                        ' The result is perpendicular to the tangent and becomes the plane's Y
                        ' axis once unitized.
                        up = OpenNURBS.OnUtil.ON_CrossProduct(tangent, up)
                        up.Unitize()
                        Dim FR As New OpenNURBS.OnPlane(ccrv.PointAt(t), tangent, up)
                        iData.SetData(0, FR)
                        iData.SetData(1, t)
                    End If
                Next
            End If
        End Sub

    #Region " Additional properties "
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_CurveFrames
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{0E94542A-2E46-4793-9F98-2200B06B28F4}")
            End Get
        End Property
    #End Region
    End Class
End Namespace
