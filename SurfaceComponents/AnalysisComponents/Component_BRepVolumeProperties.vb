Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Imports RMA.OpenNURBS


Namespace AnalysisComponents
    ''' <summary>
    ''' Outputs the enclosed volume of a solid Brep and its volume centroid.
    ''' </summary>
    Public Class Component_BRepVolumeProperties
        Inherits EH_Component

#Region " Component Info "
        '''<summary>
        ''' Initializes a new instance of the Component_BRepVolumeProperties class.
        '''</summary>
        Public Sub New()
            MyBase.New("BRep Volume", "Volume", "Solve BRep volume properties.", "Surface", "Analysis")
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
            pManager.Register_DoubleParam("Volume", "V", "Volume of BRep")
            pManager.Register_PointParam("Centroid", "C", "Volume centroid of BRep")
        End Sub


        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{C72D0184-BB99-4af4-A629-4662E1C3D428}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_VolumeProperties
            End Get
        End Property
#End Region


        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            Dim rhB As EH_Brep = Nothing
            If Not iData.GetData(Of EH_Brep)(0, rhB) Then Return
            If Not rhB.IsValid Then Return

            ' Only a closed Brep encloses a volume, so open input ends with a warning rather than
            ' an error, and nothing is output.
            If Not rhB.BRep.IsSolid Then
                AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "BRep geometry is not solid. It has no volumetric properties.")
                Return
            End If

            'Create mass props object
            Dim mp As New OnMassProperties

            ' The flags request volume and first moments, which the centroid needs. Second and
            ' product moments are skipped.
            If Not rhB.BRep.VolumeMassProperties(mp, True, True, False, False) Then
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "BRep volumetric mass properties could not be solved.")
                Return
            Else
                'Set Output Data
                iData.SetData(0, mp.Volume)
                iData.SetData(1, mp.Centroid)
            End If
        End Sub
    End Class
End Namespace
