' Hidden legacy component that divides a curve into N segments and outputs a plane at each
' division parameter, with the plane normal along the curve tangent. SolveInstance stops without
' output when the curve is missing or the count is not positive, reports an error when no curve
' object can be obtained, and writes each plane together with its parameter.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace DivisionComponents
Public Class Component_CurvePerpendicular_OBSOLETE
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Perp Frames [OBSOLETE]", "Frm", _
          "OBSOLETE_COMPONENT replaced by a new Perpendicular frame routine", "Curve", "Util")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
        pManager.Register_CurveParam("Curve", "C", "Curve to divide", False)
        pManager.Register_IntegerParam("Number", "N", "Number of segments", 10, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
        pManager.Register_PlaneParam("Frames", "F", "Curvature frames")
        pManager.Register_DoubleParam("Parameters", "t", "Parameter values at division points")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
        Dim ghCurve As EH_Curve = Nothing
        Dim num As Integer = -1

        If Not iData.GetData(Of EH_Curve)(0, ghCurve) Then Return
        If Not iData.GetData(Of Integer)(1, num) Then Return
        If ghCurve Is Nothing Or num <= 0 Then Return

        Dim inCurve As OnCurve = ghCurve.Curve

        If inCurve Is Nothing Then
            AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Curve object could not be reconstructed")
            Exit Sub
        End If

        Dim Points As New ArrayOn3dPoint
        Dim ParKnots As New Arraydouble

        ' A failed division ends the solve with neither a message nor output.
        If Not RMA.Rhino.RhUtil.RhinoDivideCurve(inCurve, num, 0, False, True, Points, ParKnots) Then Return

        For Each kn As Double In ParKnots

            'Must always have a plane
            Dim pl As New OnPlane(inCurve.PointAt(kn), inCurve.TangentAt(kn))

            'setdata
            iData.SetData(0, pl)
            ' Both outputs are written in the same iteration, so entry i of frames and of
            ' parameters refer to the same division point.
            iData.SetData(1, kn)
        Next

    End Sub

    Public Overrides ReadOnly Property ExposeInUI() As Boolean
        Get
            ' False keeps this component from being exposed in the user interface.
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{6DA4B70C-CE98-4d52-A2BB-2FADCCF39DA0}")
        End Get
    End Property
End Class
End Namespace
