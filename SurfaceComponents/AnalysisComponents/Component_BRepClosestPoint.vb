Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Imports RMA.Rhino
Imports RMA.OpenNURBS

Namespace AnalysisComponents
    ''' <summary>
    ''' Finds the closest point on a Brep to a sample point and returns that point with its
    ''' distance.
    ''' </summary>
    Public Class Component_BRepClosestPoint
        Inherits EH_Component

#Region " Component Info "
        '''<summary>
        ''' Initializes a new instance of the Component_BRepClosestPoint class.
        '''</summary>
        Public Sub New()
            MyBase.New("BRep CP", "BRep CP", "Find the closest point on a BRep", "Surface", "Analysis")
        End Sub

        '''<summary>
        ''' Allows you to set input parameters for your component. 
        ''' Use the pManager instance to add or remove new parameters.
        '''</summary>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            pManager.Register_PointParam("Point", "P", "Sample point", False)
            pManager.Register_BRepParam("BRep", "B", "Base BRep", False)
        End Sub

        '''<summary>
        ''' Allows you to set output parameters for your component. 
        ''' Use the pManager instance to add or remove new parameters.
        '''</summary>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            pManager.Register_PointParam("Point", "P", "Closest point")
            pManager.Register_DoubleParam("Distance", "D", "Distance between sample point and BRep")
        End Sub


        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{CDD5D441-3BAD-4f19-A370-6CF180B6F0FA}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_BRepClosestPoint
            End Get
        End Property
#End Region

        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            'Param Setup
            Dim rhS As EH_Brep = Nothing
            Dim rhCP As EH_Point = Nothing

            'Input Data
            If Not iData.GetData(Of EH_Point)(0, rhCP) Then Return
            If Not iData.GetData(Of EH_Brep)(1, rhS) Then Return

            If Not rhCP.IsValid Then Return
            If Not rhS.IsValid Then Return

            'RhinoBrepClosestPoint
            Dim IDX As New OnCOMPONENT_INDEX

            'Create Output Data
            Dim cp As New On3dPoint
            Dim cpu As Double, cpv As Double

            'SolveBrep
            If Not RhUtil.RhinoBrepClosestPoint(rhS.BRep, rhCP.Point, IDX, cpu, cpv, cp) Then
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "BRep projection failed")
                Return

            Else
                'Set Output Data
                iData.SetData(0, cp)
                ' This is zero when the sample point lies on the Brep.
                iData.SetData(1, rhCP.Point.DistanceTo(cp))
            End If
        End Sub
    End Class
End Namespace
