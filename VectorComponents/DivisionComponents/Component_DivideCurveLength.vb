Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA

Namespace DivisionComponents
    ''' <summary>
    ''' Divides a curve into segments of a given length by calling RhinoDivideCurve with a count of
    ''' zero. It then writes a point, a tangent and a parameter for each division parameter
    ''' returned.
    ''' </summary>
    Public Class Component_DivideCurveLength
        Inherits EH_Component

    #Region " Class Constructor "
        Public Sub New()
            MyBase.New("Divide Length", "Divide", "Divide a curve into segments with a preset length", "Curve", "Division")
        End Sub
    #End Region

    #Region " Inputs / Outputs "
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            pManager.Register_CurveParam("Curve", "C", "Curve to divide", False)
            ' This input is required and has no default. Its value is checked against 0.0001
            ' before use.
            pManager.Register_DoubleParam("Length", "L", "Length of segments", False)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            pManager.Register_PointParam("Points", "P", "Division points")
            pManager.Register_VectorParam("Tangents", "T", "Tangent vectors at division points")
            pManager.Register_DoubleParam("Parameters", "t", "Parameter values at division points")
        End Sub
    #End Region

        ''' <summary>
        ''' The curve and length are read and validated, the curve is divided, and then the rows are
        ''' emitted. A failed division ends silently, while a length that is too small is reported.
        ''' </summary>
        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            Dim _gh_curve As EH_Curve = Nothing
            Dim _l_divs As EH_Number = Nothing
            If Not iData.GetData(0, _gh_curve) Then Exit Sub
            If Not iData.GetData(1, _l_divs) Then Exit Sub
            If _gh_curve.IsValid = False Then Exit Sub
            If _l_divs.IsValid = False Then Exit Sub
            ' Any length of 0.0001 or less, including zero and negative values, stops with a
            ' warning and never reaches the division call.
            If _l_divs.Value <= 0.0001 Then
                ' The message only reports the problem, and the solve still ends with no output.
                AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Division length too small, operation aborted")
                Exit Sub
            End If
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim ccrv As OpenNURBS.IOnCurve = _gh_curve.Curve
            ' These arrays receive the division points and parameters. Only the parameters are
            ' read below, and the points are evaluated again from them.
            Dim a_pt As New OpenNURBS.ArrayOn3dPoint
            Dim a_ts As New OpenNURBS.Arraydouble
            ' A count of 0 makes the length the division criterion.
            If RMA.Rhino.RhUtil.RhinoDivideCurve(ccrv, 0, _l_divs, False, True, a_pt, a_ts) = False Then Exit Sub
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''
            For Each t As Double In a_ts
                ' The outputs are appended together, so entry k of P, T and t refers to the same
                ' division parameter.
                iData.SetData(0, ccrv.PointAt(t))
                iData.SetData(1, ccrv.TangentAt(t))
                iData.SetData(2, t)
            Next
        End Sub

    #Region " Additional properties "
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_DivideCurveLength
            End Get
        End Property
        ''' <summary>
        ''' This GUID identifies the component in saved definitions and must stay fixed.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{FDC466A9-D3B8-4056-852A-09DBA0F74ACA}")
            End Get
        End Property
    #End Region

    End Class
End Namespace
