' Evaluates a surface at a uv pair and outputs the surface point plus one curve for each principal
' curvature. It applies the same out-of-domain warning and the same normal and derivative
' evaluation as the other curvature components. ON_EvPrincipalCurvatures then supplies kmin and
' kmax together with their directions. Each curvature becomes a circle through the surface point,
' with its centre offset along the normal by 1/k. When that radius would be too large or too
' small, a short line along the curvature direction is output instead.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace AnalysisComponents
    Public Class Component_SurfaceOsculatingCircles
        Inherits EH_Component

#Region " Component Info "
        '''<summary>
        ''' Initializes a new instance of the Component_SurfaceOsculatingCircles class.
        '''</summary>
        Public Sub New()
            MyBase.New("Osc Circles", "Osc", "Calculate the principal osculating circles of a surface at a specified {uv} coordinate.", "Surface", "Analysis")
        End Sub

        '''<summary>
        ''' Allows you to set input parameters for your component. 
        ''' Use the pManager instance to add or remove new parameters.
        '''</summary>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            pManager.Register_SurfaceParam("Surface", "S", "Base surface", False)
            pManager.Register_PointParam("Point", "uv", "{uv} coordinate to evaluate", False)

            ' The uv input lives in parameter space, so it is not drawn as a model point.
            InputParams(1).PreviewGeometry = False
        End Sub

        '''<summary>
        ''' Allows you to set output parameters for your component. 
        ''' Use the pManager instance to add or remove new parameters.
        '''</summary>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            pManager.Register_PointParam("Point", "P", "Surface point at {uv} coordinate")
            pManager.Register_CurveParam("First circle", "C1", "First osculating circle")
            pManager.Register_CurveParam("Second circle", "C2", "Second osculating circle")
        End Sub


        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{B799B7C0-76DF-4bdb-B3CC-401B1D021AA5}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_OsculatingCircles
            End Get
        End Property
#End Region

        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            'Input Data
            Dim rhS As EH_Surface = Nothing
            Dim rhUV As EH_Point = Nothing
            If Not iData.GetData(Of EH_Surface)(0, rhS) Then Return
            If Not iData.GetData(Of EH_Point)(1, rhUV) Then Return
            If Not rhS.IsValid Then Return
            If Not rhUV.IsValid Then Return

            'Get Data
            Dim srf As OnSurface = rhS.Surface
            ' x and y of this point serve as u and v, and z is ignored.
            Dim u_ As On3dPoint = rhUV.Point

            'Compute Domains
            Dim u0 As Boolean = u_.x < srf.Domain(0).Min - 0.00001
            ' A tolerance of 0.00001 on each bound keeps rounding overshoot from triggering the
            ' warning. Outside the domain the code only warns and carries on.
            Dim u1 As Boolean = u_.x > srf.Domain(0).Max + 0.00001
            Dim v0 As Boolean = u_.y < srf.Domain(1).Min - 0.00001
            Dim v1 As Boolean = u_.y > srf.Domain(1).Max + 0.00001
            If u0 Or u1 Or v0 Or v1 Then AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Domain exludes {uv} parameter. Curvature results may be unpredictable.")

            'Compute Surface
            Dim X As New On3dPoint, Du As New On3dVector, Dv As New On3dVector
            ' Ev2Der fills X and the five derivatives, and EvNormal fills Nr. X is also the point
            ' that every output curve passes through.
            Dim Nr As New On3dVector, Duu As New On3dVector, Duv As New On3dVector, Dvv As New On3dVector

            'Evaluate Surface Information
            If Not srf.EvNormal(u_.x, u_.y, Nr) Then
                ' Any failed evaluation returns before output 0 is set, so the point and both
                ' curves are all left empty.
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Surface normal could not be determined")
                Return
            End If
            If Not srf.Ev2Der(u_.x, u_.y, X, Du, Dv, Duu, Duv, Dvv) Then
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Surface derivative could not be determined")
                Return
            End If

            'ON_EvCurvature
            Dim kapmin_dir As New On3dVector, kapmax_dir As New On3dVector
            Dim kmin As Double, kmax As Double, Gaussian As Double, Mean As Double
            ' Besides the two curvature values, this call fills kapmin_dir and kapmax_dir. Those
            ' directions set the plane and orientation of each circle or line below.
            If Not OnUtil.ON_EvPrincipalCurvatures(Du, Dv, Duu, Duv, Dvv, Nr, Gaussian, Mean, kmin, kmax, kapmin_dir, kapmax_dir) Then
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Surface curvature could not be determined")
                Return
            End If

            'Set Outputs
            iData.SetData(0, X)

            'Compute Circles
            If Math.Abs(kmin) < 0.0001 OrElse Math.Abs(kmin) > 10000 Then
                'Distance is too big - construct a line instead
                iData.SetData(1, New OnLine(X - (kapmin_dir * 5), X + (kapmin_dir * 5)))
            Else
                'Construct Circle
                Dim r1 As Double = 1 / kmin
                ' r1 = 1/kmin keeps its sign, so a negative curvature moves the centre e1 to the
                ' side opposite Nr. For example, kmin = 0.5 gives r1 = 2 and a centre at X + 2·Nr,
                ' while kmin = -0.5 gives r1 = -2 and a centre at X − 2·Nr.
                Dim e1 As On3dPoint = X + (Nr * r1)

                ' a1 and b1 lie at r1 on either side of the centre along the curvature direction.
                ' With unit-length Nr and kapmin_dir, the points a1, X and b1 are all |r1| from
                ' e1.
                Dim a1 As On3dPoint = e1 - (kapmin_dir * r1)
                Dim b1 As On3dPoint = e1 + (kapmin_dir * r1)

                ' The three-point circle passes through a1, the surface point X and b1, so it
                ' touches the surface at the evaluated point.
                iData.SetData(1, New OnCircle(a1, X, b1))
            End If

            ' Keeping |kmax| between 0.0001 and 10000 keeps the radius between 0.0001 and 10000. A
            ' curvature of exactly 0 always takes the line branch, so 1/kmax never divides by
            ' zero. The fallback runs from X − 5·dir to X + 5·dir, which is 10 units long for a
            ' unit direction.
            If Math.Abs(kmax) < 0.0001 OrElse Math.Abs(kmax) > 10000 Then
                'Distance is too big - construct a line instead
                iData.SetData(2, New OnLine(X - (kapmax_dir * 5), X + (kapmax_dir * 5)))
            Else
                'Construct Circle
                Dim r2 As Double = 1 / kmax
                ' This mirrors the kmin case. For example, kmax = 0.25 gives r2 = 4 and a centre
                ' at X + 4·Nr.
                Dim e2 As On3dPoint = X + (Nr * r2)

                Dim a2 As On3dPoint = e2 - (kapmax_dir * r2)
                Dim b2 As On3dPoint = e2 + (kapmax_dir * r2)

                iData.SetData(2, New OnCircle(a2, X, b2))
            End If
        End Sub
    End Class
End Namespace
