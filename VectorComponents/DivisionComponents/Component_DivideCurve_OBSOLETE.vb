' Divides a curve into N equal segments through the Rhino SDK and outputs a point, a tangent and a
' parameter for each division parameter. It registers under an obsolete name and returns False
' from ExposeInUI.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA

Namespace DivisionComponents
    Public Class Component_DivideCurve_OBSOLETE
        Inherits EH_Component

    #Region " Class Constructor "
        Public Sub New()
            MyBase.New("Divide curve [OBSOLETE]", "Div", "[OBSOLETE; Replaced by new Divide Component]", "Curve", "Util")
        End Sub
    #End Region

    #Region " Inputs / Outputs "
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            pManager.Register_CurveParam("Curve", "C", "Curve to divide", False)
            pManager.Register_IntegerParam("Number", "N", "Number of segments", 10, False)
        End Sub
        ''' <summary>
        ''' Output indices 0, 1 and 2 match the SetData calls in SolveInstance.
        ''' </summary>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            pManager.Register_PointParam("Points", "P", "Division points")
            pManager.Register_VectorParam("Tangents", "T", "Tangent vectors at division points")
            pManager.Register_DoubleParam("Parameters", "t", "Parameter values at division points")
        End Sub
    #End Region

        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            Dim crv As EH_Curve = Nothing
            Dim c As Integer = -1
            If Not iData.GetData(0, crv) Then Return
            If Not iData.GetData(1, c) Then Return
            ' A zero or negative segment count returns before any division, so nothing is written.
            If crv Is Nothing Or c <= 0 Then Return
            ''''''''''''''''''''''''''''''''''''''''''''
            Dim rCrv As OpenNURBS.OnCurve = crv.Curve
            ' The curve taken from the input can come back as Nothing; an error message is added
            ' instead of dividing.
            If rCrv Is Nothing Then
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Curve object could not be reconstructed")
                Return
            End If
            ''''''''''''''''''''''''''''''''''''''''''''
            Dim a_pt As New OpenNURBS.ArrayOn3dPoint
            Dim a_ts As New OpenNURBS.Arraydouble
            ' With count c and a zero length the curve is split by count, and the True flag keeps
            ' the end point, so an open curve with c = 4 gives five parameters; a False result
            ' writes nothing.
            If RMA.Rhino.RhUtil.RhinoDivideCurve(rCrv, c, 0, False, True, a_pt, a_ts) Then
                ' Points are evaluated again from each parameter rather than read from a_pt, so
                ' the three outputs line up item by item.
                For Each t As Double In a_ts
                    iData.SetData(0, rCrv.PointAt(t))
                    iData.SetData(1, rCrv.TangentAt(t))
                    iData.SetData(2, t)
                Next
            End If
        End Sub

    #Region " Additional properties "
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return Nothing
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{93B1066F-060E-440d-A638-AAE8CBE7ACB7}")
            End Get
        End Property
        ''' <summary>
        ''' This is the only component here that overrides ExposeInUI, returning False.
        ''' </summary>
        Public Overrides ReadOnly Property ExposeInUI() As Boolean
            Get
                Return False
            End Get
        End Property
    #End Region
    End Class
End Namespace
