' Solves a perpendicular frame at one curve parameter with Rhino's one-rail frame solver, which
' takes a list of parameters rather than a single value. SolveInstance warns but carries on when
' the parameter lies outside the curve domain, builds a two-entry list that contains t, and
' outputs the solved plane belonging to t. Missing or invalid inputs stop silently; a failed or
' empty solve stops with an error.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace DivisionComponents
Public Class Component_CurvePerpFrame
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Perp Frame", "Frame", _
          "Solve the perpendicular (zero-twisting) frame at a specified curve parameter.", _
          "Curve", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
        pManager.Register_CurveParam("Curve", "C", "Curve to evaluate", False)
        pManager.Register_DoubleParam("Parameter", "t", "Parameter on curve domain to evaluate", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
        pManager.Register_PlaneParam("Frame", "F", "Perpendicular curve frame at {t}")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
        Dim ghCurve As EH_Curve = Nothing
        Dim ghNumber As EH_Number = Nothing

        If Not iData.GetData(Of EH_Curve)(0, ghCurve) Then : Exit Sub : End If
        If Not iData.GetData(Of EH_Number)(1, ghNumber) Then : Exit Sub : End If
        If Not ghCurve.IsValid Then : Exit Sub : End If
        If Not ghNumber.IsValid Then : Exit Sub : End If

        'get frame parameter ranges
        Dim inCurve As IOnCurve = ghCurve.Curve
        Dim tMin As Double = inCurve.Domain.Min()
        Dim tMax As Double = inCurve.Domain.Max()
        Dim t As Double = ghNumber.Value

        'double value check the parameter is contained within the curve domain
        '- if not true, issue a warning but attempt to solve topmost frame
        Dim domainEpsilon As Double = 0.000000000001
        If t < (tMin - domainEpsilon) OrElse t > (tMax + domainEpsilon) Then
            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Parameter is not within curve domain, results may be unexpected")
        End If

        Dim planes As OnPlane() = Nothing
        Dim params(1) As Double

        'Get Frame at parameter {t}
        If t <= tMin + domainEpsilon Then
            params(0) = t
            params(1) = (0.5 * (tMin + tMax))
        Else
            params(0) = tMin
            params(1) = t
        End If

        ' No start direction is supplied, only the unset vector.
        If Not RMA.Rhino.RhUtil.RhinoGet1RailFrames(inCurve, params, OnUtil.On_UNSET_VECTOR, planes) Then
            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Perpendicular frame could not be solved")
            Exit Sub
        End If
        If planes Is Nothing Then
            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Perpendicular frame could not be solved")
            Exit Sub
        End If

        ' Repeats the test used to fill params, so the plane taken is the one solved at t: index 0
        ' in the first case, index 1 otherwise.
        If t <= tMin + domainEpsilon Then
            iData.SetData(0, planes(0))
        Else
            iData.SetData(0, planes(1))
        End If
    End Sub

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_CurvePerpendicularFrame
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{69F3E5EE-4770-44b3-8851-AE10AE555398}")
        End Get
    End Property
End Class
End Namespace
