Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace AnalysisComponents
    ''' <summary>
    ''' Finds the closest point on a surface to a sample point and returns it with its {uv}
    ''' parameters and distance.
    ''' </summary>
    Public Class Component_SurfaceClosestPoint
        Inherits EH_Component

#Region " Component Info "
        '''<summary>
        ''' Initializes a new instance of the Component_SurfaceClosestPoint class.
        '''</summary>
        Public Sub New()
            MyBase.New("Surface CP", "Srf CP", "Find the closest point on a surface.", "Surface", "Analysis")
        End Sub

        '''<summary>
        ''' Allows you to set input parameters for your component. 
        ''' Use the pManager instance to add or remove new parameters.
        '''</summary>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            pManager.Register_PointParam("Point", "P", "Sample point", False)
            pManager.Register_SurfaceParam("Surface", "S", "Base surface", False)
        End Sub

        '''<summary>
        ''' Allows you to set output parameters for your component. 
        ''' Use the pManager instance to add or remove new parameters.
        '''</summary>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            pManager.Register_PointParam("Point", "P", "Closest point")
            pManager.Register_PointParam("UV Point", "uvP", "{uv} coordinates of closest point")
            pManager.Register_DoubleParam("Distance", "D", "Distance between sample point and surface")

            ' The uv output holds parameters, not a position, so it is not previewed.
            OutputParams(1).PreviewGeometry = False
        End Sub


        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{4A9E9A8E-0943-4438-B360-129C30F2BB0F}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_SurfaceClosestPoint
            End Get
        End Property
#End Region


        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            'Param Setup
            Dim rhS As EH_Surface = Nothing
            Dim rhCP As EH_Point = Nothing

            'Input Data
            If Not iData.GetData(Of EH_Point)(0, rhCP) Then Return
            If Not iData.GetData(Of EH_Surface)(1, rhS) Then Return

            If Not rhCP.IsValid Then Return
            If Not rhS.IsValid Then Return

            'Create working Brep
            Dim M As IOnBrep = rhS.BRep

            'RhinoBrepClosestPoint
            Dim IDX As New OnCOMPONENT_INDEX

            'Create Output Data
            Dim cp As New On3dPoint
            Dim cpu As Double, cpv As Double

            'SolveBrep
            If Not RhUtil.RhinoBrepClosestPoint(M, rhCP.Point, IDX, cpu, cpv, cp) Then
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "BRep projection failed")
                Return

            Else
                'Project Point
                If Not rhS.Surface.GetClosestPoint(cp, cpu, cpv) Then
                    AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Surface projection failed")
                    Return
                End If

                'Set Output Data
                iData.SetData(0, cp)
                ' u is stored in x, v in y and z is zero, the layout the curvature components read
                ' from a uv point.
                iData.SetData(1, New On3dPoint(cpu, cpv, 0))
                iData.SetData(2, rhCP.Point.DistanceTo(cp))
            End If
        End Sub
    End Class
End Namespace
