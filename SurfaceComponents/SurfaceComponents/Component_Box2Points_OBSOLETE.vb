' Builds a world-aligned box straight from two corner points, with no plane input and no transform
' step. It is hidden from the toolbar. The points are read as raw On3dPoint values and passed
' directly to OnBoundingBox, with no IsValid checks.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

Namespace SurfaceComponents
Public Class Component_Box2Points_OBSOLETE
    Inherits EH_Component


#Region "Component Essentials"

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{9AEF6EB4-98C3-4b0e-B875-1A7CB1BB1038}")
            '9AEF6EB4-98C3-4b0e-B875-1A7CB1BB1038
        End Get
    End Property

    Public Overrides ReadOnly Property Icon_24x24() As Bitmap
        Get
            Return My.Resources.Default_24x24_Box2Pt
        End Get
    End Property
    ''' <summary>
    ''' Returning False keeps this component out of the toolbar, although the class and its Guid
    ''' remain defined.
    ''' </summary>
    Public Overrides ReadOnly Property ExposeInUI As Boolean
        Get
            Return False
        End Get
    End Property


#End Region

#Region "Constructor"

    Public Sub New()
        MyBase.New _
        ( _
          "Box 2Pt [OBSOLETE]", _
          "Box", _
          "Create a box defined by two points.", _
          "Surface", _
          "Primitive" _
        )
    End Sub

#End Region

#Region "Registration"

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
        pManager.Register_PointParam("Point A", "A", "First corner", False)
        ' Only two inputs are registered. With no plane, the box always follows the world axes,
        ' unlike the plane-aware Box 2Pt.
        pManager.Register_PointParam("Point B", "B", "Second corner", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
        pManager.Register_BoxParam("Box", "B", "Resulting box")
    End Sub

#End Region
#Region "Evaluation"

    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.EH_Component.EH_IndexList)
        Dim em As On3dPoint = Nothing
        Dim en As On3dPoint = Nothing

        ' Obtain the data for each input parameter.
        If Not iData.GetData(0, em) Then Exit Sub
        ' There is no validity test after reading. The points go straight into the box whenever
        ' both reads succeed.
        If Not iData.GetData(1, en) Then Exit Sub


        ' Point A and point B are passed in that order as the two OnBoundingBox arguments, with no
        ' transform applied.
        Dim ehBox As New EH_Box(New OnBoundingBox(em, en)) 'this has a local world plane, so no data loss
        iData.SetData(0, ehBox)

    End Sub
#End Region
End Class
End Namespace
