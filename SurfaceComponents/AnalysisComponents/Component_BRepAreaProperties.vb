Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Imports RMA.OpenNURBS


Namespace AnalysisComponents
    ''' <summary>
    ''' Outputs the surface area of a Brep and its area centroid.
    ''' </summary>
    Public Class Component_BRepAreaProperties
        Inherits EH_Component

#Region " Component Info "
        '''<summary>
        ''' Initializes a new instance of the Component_BRepAreaProperties class.
        '''</summary>
        Public Sub New()
            MyBase.New("BRep Area", "Area", "Solve BRep area properties.", "Surface", "Analysis")
        End Sub

        '''<summary>
        ''' Allows you to set input parameters for your component. 
        ''' Use the pManager instance to add or remove new parameters.
        '''</summary>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            pManager.Register_BRepParam("BRep", "B", "Base BRep", False)
        End Sub

        '''<summary>
        ''' Allows you to set output parameters for your component. 
        ''' Use the pManager instance to add or remove new parameters.
        '''</summary>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            pManager.Register_DoubleParam("Area", "A", "Area of BRep")
            pManager.Register_PointParam("Centroid", "C", "Area centroid of BRep")
        End Sub


        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{AB766B01-A3F5-4257-831A-FC84D7B288B4}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_AreaProperties
            End Get
        End Property
#End Region

        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            Dim rhB As EH_Brep = Nothing
            If Not iData.GetData(Of EH_Brep)(0, rhB) Then Return
            ' An invalid Brep ends the solve silently with no outputs.
            If Not rhB.IsValid Then Return

            'Create mass props object
            Dim mp As New OnMassProperties
            ' The flags request area and first moments, which the centroid needs. Second and
            ' product moments are skipped. On failure an error is added and nothing is output.
            If Not rhB.BRep.AreaMassProperties(mp, True, True, False, False) Then
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "BRep area mass properties could not be solved.")
                Return
            Else
                'Set Output Data
                iData.SetData(0, mp.Area)
                iData.SetData(1, mp.Centroid)
            End If
        End Sub
    End Class
End Namespace
