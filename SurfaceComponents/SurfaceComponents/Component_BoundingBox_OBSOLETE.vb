' Takes a single geometry item per solve and outputs its world-aligned bounding box as a box,
' warning when none can be computed. It has no Union input. It is hidden from the toolbar and has
' its own Guid, separate from the list-based Bounding Box component.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

Namespace SurfaceComponents
Public Class Component_BoundingBox_OBSOLETE
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Bounding Box [OBSOLETE]", "BBox", "Solve world oriented geometry bounding boxes.", "Surface", "Primitive")
    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{9D375779-649D-49f1-BAAF-04560A51CD3D}")
            '9D375779-649D-49f1-BAAF-04560A51CD3D
        End Get
    End Property
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_BoundingBox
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

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
        ' The last argument is False here, and SolveInstance reads a single item with GetData. The
        ' list-based component passes True and reads with GetDataList.
        pManager.Register_GeometryParam("Content", "C", "Geometry to contain", False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
        pManager.Register_BoxParam("Box", "B", "World aligned bounding box")
    End Sub
    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.EH_Component.EH_IndexList)
        Dim pcGuest As IEH_GeometricGoo = Nothing

        If Not iData.GetData(0, pcGuest) Then Exit Sub
        ' Invalid geometry ends the solve silently. The only warning is for a bounding box that
        ' comes back as Nothing.
        If Not pcGuest.IsValid Then Exit Sub

        Dim oBBOX As OnBoundingBox = pcGuest.Boundingbox

        If oBBOX IsNot Nothing Then
            Dim ehBOX As New EH_Box(oBBOX)
            iData.SetData(0, ehBOX)
        Else
            AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Bounding box for EH_Geometry could not be calculated")
        End If
    End Sub

End Class
End Namespace
