Imports System
Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA

Namespace DivisionComponents
    ''' <summary>
    ''' Divides a curve into a set number of equal-length segments. When Kinks is on, it also adds a
    ''' row at each place where the curve is not C1 continuous. Each row gives one point, one
    ''' tangent and one parameter to the three outputs.
    ''' </summary>
    Public Class Component_DivideCurve
        Inherits EH_Component

    #Region " Class Constructor "
        Public Sub New()
            MyBase.New("Divide Curve", "Divide", "Divide a curve into equal length segments", "Curve", "Division")
        End Sub
    #End Region

    #Region " Inputs / Outputs "
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            pManager.Register_CurveParam("Curve", "C", "Curve to divide", False)
            ' The default is 10 segments. Values of zero or less are rejected in SolveInstance.
            pManager.Register_IntegerParam("Number", "N", "Number of segments", 10, False)
            ' This is off by default, so only the division parameters are output unless the input
            ' is set to True.
            pManager.Register_BooleanParam("Kinks", "K", "Split segments at kinks", False, False)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            pManager.Register_PointParam("Points", "P", "Division points")
            pManager.Register_VectorParam("Tangents", "T", "Tangent vectors at division points")
            pManager.Register_DoubleParam("Parameters", "t", "Parameter values at division points")
        End Sub
    #End Region

        ''' <summary>
        ''' One output row holding a parameter, a point and a tangent. Ordering by parameter lets
        ''' the kink rows be merged into the division rows with a single sort.
        ''' </summary>
        Protected Class DivisionItem
            Implements IComparable(Of DivisionItem)

            Public m_Param As Double
            Public m_P As OpenNURBS.On3dPoint
            Public m_T As OpenNURBS.On3dVector

            Public Function CompareTo(ByVal other As DivisionItem) As Integer Implements IComparable(Of DivisionItem).CompareTo
                ' Only the parameter is compared, so two rows at the same t compare equal, and
                ' List.Sort gives no fixed order between them.
                Return Me.m_Param.CompareTo(other.m_Param)
            End Function
        End Class

        ''' <summary>
        ''' Rows are built from the division parameters, extended with kink parameters and sorted
        ''' when Kinks is on, and then written out. Nothing is output unless RhinoDivideCurve
        ''' succeeds.
        ''' </summary>
        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            Dim _gh_curve As EH_Curve = Nothing
            Dim _n_segments As EH_Integer = Nothing
            Dim _b_kinks As EH_Boolean = Nothing
            If Not iData.GetData(0, _gh_curve) Then Exit Sub
            If Not iData.GetData(1, _n_segments) Then Exit Sub
            If Not iData.GetData(2, _b_kinks) Then Exit Sub
            If _gh_curve.IsValid = False Then Exit Sub
            If _n_segments.IsValid = False Then Exit Sub
            If _b_kinks.IsValid = False Then Exit Sub
            ' Any invalid input, or a count of zero or less, ends the solve with no output and no
            ' message.
            If _n_segments.Value <= 0 Then Exit Sub
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim ccrv As OpenNURBS.IOnCurve = _gh_curve.Curve
            Dim a_pt As New OpenNURBS.ArrayOn3dPoint
            Dim a_ts As New OpenNURBS.Arraydouble
            Dim lsDivItems As New List(Of DivisionItem)
            ' This asks for N segments with a length of 0, so the count decides the division. A
            ' failed call ends the solve without output. Only the parameters in a_ts are read
            ' afterwards.
            If RMA.Rhino.RhUtil.RhinoDivideCurve(ccrv, CInt(_n_segments), 0, False, True, a_pt, a_ts) = False Then Exit Sub
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''
            For Each t As Double In a_ts
                Dim item As New DivisionItem
                item.m_Param = t
                ' The point and tangent are evaluated from the parameter, so each row matches its
                ' m_Param.
                item.m_P = ccrv.PointAt(t)
                item.m_T = ccrv.TangentAt(t)
                lsDivItems.Add(item)
            Next
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''
            If _b_kinks.Value Then
                ''''''''''''''''''''''''''''''''''''''''''''''
                Dim _t1 As Double = ccrv.Domain()(0)
                Dim _t2 As Double = ccrv.Domain()(1)
                Dim _t As Double = _t1
                ' Asking for C1 continuity makes the search report parameters where the first
                ' derivative is not continuous.
                Dim _c As OpenNURBS.IOn.continuity = OpenNURBS.IOn.continuity.C1_continuous
                ' Each found parameter becomes the new window start, so the next call searches
                ' past it. Without that step, the same kink would be found again on every pass.
                While ccrv.GetNextDiscontinuity(_c, _t1, _t2, _t)
                    ' A discontinuity reported at the end of the domain stops the search and is
                    ' not added.
                    If Math.Abs(_t - _t2) < 4.9407E-320 Then Exit While
                    ''''''''''''''''''''''''''''''''''
                    Dim item As New DivisionItem
                    item.m_Param = _t
                    item.m_P = ccrv.PointAt(_t)
                    item.m_T = ccrv.TangentAt(_t)
                    lsDivItems.Add(item)
                    ''''''''''''''''''''''''''''''''''
                    _t1 = _t
                End While
                ' Kinks were appended after the division items, so sorting puts every row back in
                ' parameter order. A kink that falls on a division parameter is kept as a
                ' duplicate row.
                lsDivItems.Sort()
            End If
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''
            For Each item As DivisionItem In lsDivItems
                ' The three outputs are set together, so entry k of Points, Tangents and
                ' Parameters describes the same row. For example, divisions at 0.25 and 0.5 with a
                ' kink at 0.3 come out as 0.25, 0.3, 0.5 in all three.
                iData.SetData(0, item.m_P)
                iData.SetData(1, item.m_T)
                iData.SetData(2, item.m_Param)
            Next
        End Sub

    #Region " Additional properties "
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_DivideCurve
            End Get
        End Property
        ''' <summary>
        ''' This GUID identifies the component in saved definitions, so it must stay unchanged.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{2162E72E-72FC-4bf8-9459-D4D82FA8AA14}")
            End Get
        End Property
    #End Region
    End Class
End Namespace
