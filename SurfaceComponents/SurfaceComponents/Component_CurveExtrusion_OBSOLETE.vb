' Makes a straight extrusion surface from one profile curve and a direction vector through the
' Rhino SDK, and emits the raw surface on output 0. Inputs are read by index: the curve at 0 and
' the vector at 1. This matches the order in RegisterInputParams.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.Rhino


Namespace SurfaceComponents
    Public Class Component_CurveExtrusion_OBSOLETE
        Inherits EH_Component

        ''' <summary>
        ''' Returning False hides this component from the interface. Component_Extrude uses the same
        ''' "Extr" nickname and extends this behaviour to surfaces and breps.
        ''' </summary>
        Public Overrides ReadOnly Property ExposeInUI() As Boolean
            Get
                Return False
            End Get
        End Property

#Region " Component Initialization "
        Public Sub New()
            MyBase.New("Extrude [OBSOLETE]", "Extr", "A 3D curve extrusion", "Surface", "Freeform")
        End Sub
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            pManager.Register_CurveParam("Curve", "C", "Profile curve")
            pManager.Register_VectorParam("Direction", "D", "Extrusion direction")
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            pManager.Register_SurfaceParam("Surface", "S", "Extrusion result")
        End Sub
#End Region

#Region " Data Handling "
        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            Dim iCurve As OnCurve
            Dim curve As EH_Curve = Nothing
            Dim dir As On3dVector = Nothing

            ' Missing inputs end the solve silently, with no output and no message.
            If Not (iData.GetData(0, curve)) Then Return
            ' The vector is used as given, so its length is the extrusion distance. For example,
            ' (0,0,3) gives a wall 3 units tall.
            If Not (iData.GetData(1, dir)) Then Return

            iCurve = curve.Curve
            ' Guards against a wrapper whose curve could not be reconstructed. Without this check
            ' the SDK call would receive Nothing.
            If (iCurve Is Nothing) Then
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Curve geometry could not be reconstructed")
                Return
            End If

            Dim oSurface As OnSurface = RhUtil.RhinoExtrudeCurveStraight(iCurve, dir)

            ' On failure nothing is output and no runtime message is added.
            If Not (oSurface Is Nothing) Then
                iData.SetData(0, oSurface)
            End If

        End Sub
#End Region

        ''' <summary>
        ''' Identifies this component in saved definitions. It must differ from every other
        ''' component's GUID and must stay fixed for existing files to resolve it.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{72CCC605-FE2F-4781-996F-1B2923718954}")
            End Get
        End Property
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_ExtrudeStraight
            End Get
        End Property
    End Class
End Namespace
