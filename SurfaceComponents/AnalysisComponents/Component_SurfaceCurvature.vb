' Evaluates a surface at a parameter pair, given as the x and y of a point, and reports the local
' frame with the Gaussian and mean curvature there. SolveInstance reads both inputs and warns if
' the pair lies outside the surface domain. It then evaluates the normal, the frame and the second
' derivatives in that order, and stops with an error at the first one that fails. The derivatives
' and the normal feed ON_EvPrincipalCurvatures. Only its Gaussian and mean results reach the
' outputs; the principal values and directions it also returns are dropped.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace AnalysisComponents
    Public Class Component_SurfaceCurvature
        Inherits EH_Component

#Region " Component Info "
        '''<summary>
        ''' Initializes a new instance of the Component_SurfaceCurvature class.
        '''</summary>
        Public Sub New()
            MyBase.New("Surface Curvature", "Curvature", "Evaluate the surface curvature properties at a specified {uv} coordinate.", "Surface", "Analysis")
        End Sub

        '''<summary>
        ''' Allows you to set input parameters for your component. 
        ''' Use the pManager instance to add or remove new parameters.
        '''</summary>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            pManager.Register_SurfaceParam("Surface", "S", "Base surface", False)
            pManager.Register_PointParam("Point", "uv", "{uv} coordinate to evaluate", False)

            ' The uv input is a parameter pair, not a model-space location, so drawing it in the
            ' viewport would place a point that has no meaning there.
            InputParams(1).PreviewGeometry = False
        End Sub

        '''<summary>
        ''' Allows you to set output parameters for your component. 
        ''' Use the pManager instance to add or remove new parameters.
        '''</summary>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            pManager.Register_PlaneParam("Frame", "F", "Surface frame at {uv} coordinate")
            pManager.Register_DoubleParam("Gaussian", "G", "Gaussian curvature")
            pManager.Register_DoubleParam("Mean", "M", "Mean curvature")

            OutputParams(0).PreviewGeometry = False
        End Sub


        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{4139F3A3-CF93-4fc0-B5E0-18A3ACD0B003}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_Curvature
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
            ' Only x and y of this point are used, as u and v. Its z value plays no part in the
            ' evaluation.
            Dim u_ As On3dPoint = rhUV.Point

            'Compute Domains
            Dim u0 As Boolean = u_.x < srf.Domain(0).Min - 0.00001
            ' Each bound is widened by 0.00001, so values that overshoot only through rounding
            ' still count as inside. For a u domain of [0, 1], u = 1.000005 leaves u1 False, while
            ' u = 1.00002 sets it.
            Dim u1 As Boolean = u_.x > srf.Domain(0).Max + 0.00001
            Dim v0 As Boolean = u_.y < srf.Domain(1).Min - 0.00001
            Dim v1 As Boolean = u_.y > srf.Domain(1).Max + 0.00001
            ' Leaving the domain only raises a warning, and the evaluation below still runs with
            ' the given u and v.
            If u0 Or u1 Or v0 Or v1 Then AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Domain exludes {uv} parameter. Curvature results may be unpredictable.")

            'Compute Surface
            Dim X As New On3dPoint, Du As New On3dVector, Dv As New On3dVector
            ' Ev2Der fills X, the surface point, along with Du and Dv, the first partials, and
            ' Duu, Duv and Dvv, the second partials. EvNormal fills Nr. All of these start empty,
            ' and the curvature call reads them only after both evaluations succeed.
            Dim Nr As New On3dVector, Duu As New On3dVector, Duv As New On3dVector, Dvv As New On3dVector
            Dim F As New OnPlane

            'Evaluate Surface Information
            If Not srf.EvNormal(u_.x, u_.y, Nr) Then
                ' Each evaluation returns early on failure, so an error here leaves all three
                ' outputs unset.
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Surface normal could not be determined")
                Return
            End If
            If Not srf.FrameAt(u_.x, u_.y, F) Then
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Surface frame could not be determined")
                Return
            End If
            If Not srf.Ev2Der(u_.x, u_.y, X, Du, Dv, Duu, Duv, Dvv) Then
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Surface derivative could not be determined")
                Return
            End If

            'ON_EvCurvature
            Dim kapmin_dir As New On3dVector, kapmax_dir As New On3dVector
            Dim kmin As Double, kmax As Double, Gaussian As Double, Mean As Double
            ' The principal curvatures kmin and kmax come from the first and second derivatives
            ' together with the normal. Gaussian is their product and Mean their average. For
            ' example, kmin = 0.5 and kmax = 1.5 give a Gaussian of 0.75 and a Mean of 1.
            If Not OnUtil.ON_EvPrincipalCurvatures(Du, Dv, Duu, Duv, Dvv, Nr, Gaussian, Mean, kmin, kmax, kapmin_dir, kapmax_dir) Then
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Surface curvature could not be determined")
                Return
            End If

            'Set Outputs
            iData.SetData(0, F)
            ' Output indices follow registration order: 0 is the frame, 1 is Gaussian and 2 is
            ' Mean.
            iData.SetData(1, Gaussian)
            iData.SetData(2, Mean)
        End Sub
    End Class
End Namespace
