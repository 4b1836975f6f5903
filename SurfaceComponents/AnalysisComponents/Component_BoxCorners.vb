' Takes one box and returns its eight corner points as separate point outputs.
' RegisterOutputParams fixes the output order from Corner A to Corner H, and SolveInstance writes
' the box's A through H corners into output indices 0 to 7 in that same order. The two lists must
' stay aligned, because every SetData call addresses its output by position, not by name.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Namespace AnalysisComponents
    Public Class Component_BoxCorners
        Inherits EH_Component

#Region " Component Info "
        '''<summary>
        ''' Initializes a new instance of the Component_BoxCorners class.
        '''</summary>
        Public Sub New()
            MyBase.New("Box Corners", "Box Corners", "Extract the corners of a box.", "Surface", "Analysis")
        End Sub

        '''<summary>
        ''' Allows you to set input parameters for your component. 
        ''' Use the pManager instance to add or remove new parameters.
        '''</summary>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            pManager.Register_BoxParam("Box", "B", "Base box", False)
        End Sub

        '''<summary>
        ''' Allows you to set output parameters for your component. 
        ''' Use the pManager instance to add or remove new parameters.
        '''</summary>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            ' Registration order sets the output slots 0 to 7. A, B, C and D walk around the z=min
            ' face, going from (min,min) to (max,min) to (max,max) to (min,max). E to H repeat
            ' that walk on the z=max face, so E sits directly above A and G above C.
            pManager.Register_PointParam("Corner A", "A", "Corner at {x=min, y=min, z=min}")
            pManager.Register_PointParam("Corner B", "B", "Corner at {x=max, y=min, z=min}")
            pManager.Register_PointParam("Corner C", "C", "Corner at {x=max, y=max, z=min}")
            pManager.Register_PointParam("Corner D", "D", "Corner at {x=min, y=max, z=min}")
            pManager.Register_PointParam("Corner E", "E", "Corner at {x=min, y=min, z=max}")
            pManager.Register_PointParam("Corner F", "F", "Corner at {x=max, y=min, z=max}")
            pManager.Register_PointParam("Corner G", "G", "Corner at {x=max, y=max, z=max}")
            pManager.Register_PointParam("Corner H", "H", "Corner at {x=min, y=max, z=max}")
        End Sub


        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                ' The fixed GUID is how Grasshopper identifies this component, so changing it
                ' makes the component a different one.
                Return New Guid("{A10E8CDF-7C7A-4aac-AA70-DDB7010AB231}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_BoxCorners
            End Get
        End Property
#End Region

        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            Dim rhB As EH_Box = Nothing
            ' When no box arrives on input 0, the solve stops here and every output is left unset
            ' for this iteration.
            If Not iData.GetData(Of EH_Box)(0, rhB) Then Return
            ' Even after a successful fetch, a box that is Nothing is reported as an error rather
            ' than passed on.
            If rhB Is Nothing Then
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Box geometry failed to load")
                Return
            End If

            ' Each index here must match the corner's registration position. For example, index 4
            ' is Corner E at {x=min, y=min, z=max}, and it is fed from rhB.E.
            iData.SetData(0, rhB.A)
            iData.SetData(1, rhB.B)
            iData.SetData(2, rhB.C)
            iData.SetData(3, rhB.D)
            iData.SetData(4, rhB.E)
            iData.SetData(5, rhB.F)
            iData.SetData(6, rhB.G)
            iData.SetData(7, rhB.H)
        End Sub
    End Class
End Namespace
