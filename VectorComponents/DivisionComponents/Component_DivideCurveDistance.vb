' Places points along a curve so that each lies a fixed straight-line distance from the one
' before, found by repeated curve–sphere intersection rather than by arc length. SolveInstance
' writes the curve start first, then loops: a sphere of radius D centred on the last point is
' intersected with the rest of the curve, the first reported hit becomes the next point, and the
' sphere is moved there. The loop ends when no hit remains, so the last point can fall short of
' the curve end.
Imports System
Imports System.Linq

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA

Namespace DivisionComponents
    Public Class Component_DivideCurveDistance
        Inherits EH_Component

        #Region " Class Constructor "
        Public Sub New()
            MyBase.New("Divide Distance", "Divide", "Divide a curve with a preset distance between points", "Curve", "Division")
        End Sub
        #End Region

        #Region " Inputs / Outputs "
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            pManager.Register_CurveParam("Curve", "C", "Curve to divide", False)
            pManager.Register_DoubleParam("Distance", "D", "Distance between points", False)
        End Sub
        ''' <summary>
        ''' Output indices 0, 1 and 2 are the ones SolveInstance writes with SetData, so a
        ''' reordering here needs matching changes there.
        ''' </summary>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            pManager.Register_PointParam("Points", "P", "Division points")
            pManager.Register_VectorParam("Tangents", "T", "Tangent vectors at division points")
            pManager.Register_DoubleParam("Parameters", "t", "Parameter values at division points")
        End Sub
        #End Region

        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            Dim _gh_curve As EH_Curve = Nothing
            Dim _l_divs As EH_Number = Nothing
            If Not iData.GetData(0, _gh_curve) Then Exit Sub
            If Not iData.GetData(1, _l_divs) Then Exit Sub
            If _gh_curve.IsValid = False Then Exit Sub
            If _l_divs.IsValid = False Then Exit Sub
            ' A sphere of no size meets the curve at its own centre, and the search never moves on.
            If _l_divs.Value <= 0.0001 Then
                AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Division distance too small, operation aborted")
                Exit Sub
            End If
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim crv As OpenNURBS.IOnCurve = _gh_curve.Curve
            ' t0 is the running lower bound of the search interval and moves forward with each
            ' hit; t1 stays at the domain end.
            Dim t0 As Double = crv.Domain().Min()
            Dim t1 As Double = crv.Domain().Max()
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim s As New OpenNURBS.OnSphere(crv.PointAtStart, _l_divs)
            ' IntersectSurface needs a surface, so the sphere is turned into its
            ' revolution-surface form, which has to be rebuilt each time the sphere moves.
            Dim srf As OpenNURBS.OnSurface = s.RevSurfaceForm()
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''
            iData.SetData(0, crv.PointAtStart)
            iData.SetData(1, crv.TangentAt(t0))
            iData.SetData(2, t0)
            While True
                Dim evts As New OpenNURBS.ArrayOnX_EVENT
                ' Limiting the search to the interval from t0 to t1 keeps hits behind the current
                ' point out; the centre itself is not on the sphere because D is positive.
                crv.IntersectSurface(srf, evts, 0, 0, New OpenNURBS.OnInterval(t0, t1))
                If evts.Count() = 0 Then Exit While
                t0 = evts.First().m_a(0)  'event parameter in curve space
                iData.SetData(0, evts.First().m_pointA(0))
                iData.SetData(1, crv.TangentAt(t0))
                iData.SetData(2, t0)
                ' The old surface is released before the rebuild, and the last one built is
                ' released after the loop.
                srf.Dispose()
                srf = Nothing
                ' Moving the plane origin recentres the sphere on the new point while its radius
                ' stays D.
                s.plane.origin = crv.PointAt(t0)
                srf = s.RevSurfaceForm()
            End While
            srf.Dispose()
        End Sub

        #Region " Additional properties "
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_DivideDistance
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{1E531C08-9C80-46d6-8850-1B50D1DAE69F}")
            End Get
        End Property
        #End Region
    End Class
End Namespace
