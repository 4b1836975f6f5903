Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace SurfaceComponents
    ''' <summary>
    ''' Builds a sum surface from two curves. Curve A is passed first and Curve B second, so
    ''' swapping the inputs changes the parameter directions of the result.
    ''' </summary>
    Public Class Component_SumSurface
        Inherits EH_Component

#Region " Component Info "
        '''<summary>
        ''' Initializes a new instance of the Component_SumSurface class.
        '''</summary>
        Public Sub New()
            MyBase.New("Sum Surface", "SumSrf", "Create a sum surface from two edge curves.", "Surface", "Freeform")
        End Sub

        '''<summary>
        ''' Allows you to set input parameters for your component. 
        ''' Use the pManager instance to add or remove new parameters.
        '''</summary>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            pManager.Register_CurveParam("Curve A", "A", "First curve", False)
            pManager.Register_CurveParam("Curve B", "B", "Second curve", False)
        End Sub

        '''<summary>
        ''' Allows you to set output parameters for your component. 
        ''' Use the pManager instance to add or remove new parameters.
        '''</summary>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            pManager.Register_SurfaceParam("Surface", "S", "Resulting surface")
        End Sub


        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{3162F880-7BDB-4f14-A51D-375F8F1F4CEB}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_SumSurface
            End Get
        End Property
#End Region

        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            'Data I/O
            Dim rhC1 As EH_Curve = Nothing
            Dim rhC2 As EH_Curve = Nothing

            If Not iData.GetData(Of EH_Curve)(0, rhC1) Then Return
            If Not iData.GetData(Of EH_Curve)(1, rhC2) Then Return

            ' Invalid curves end the solve silently with no output.
            If Not rhC1.IsValid Then Return
            If Not rhC2.IsValid Then Return

            Dim c1 As IOnCurve = rhC1.Curve
            Dim c2 As IOnCurve = rhC2.Curve

            'Surface Creation
            Dim smS As New OnSumSurface

            ' Copies of the curves are passed, not the input curves themselves. If Create fails,
            ' no output is set and no message is added.
            If smS.Create(c1.DuplicateCurve, c2.DuplicateCurve) Then
                iData.SetData(0, smS)
                Return
            End If
        End Sub
    End Class
End Namespace
