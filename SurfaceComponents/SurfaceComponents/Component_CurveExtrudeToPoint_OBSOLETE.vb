' Builds a surface by extruding one profile curve to a single tip point with the Rhino SDK's
' extrude-to-point routine, and puts the raw surface on output 0. The constructor registers one
' curve input and one point input, followed by one surface output. SolveInstance reads the inputs
' by index in that same order: curve at 0, tip at 1.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.Rhino


Namespace SurfaceComponents
    Public Class Component_CurveExtrudeToPoint_OBSOLETE
        Inherits EH_Component

        ''' <summary>
        ''' Returning False hides this component from the interface. The newer Extrude Point
        ''' component registers the same nickname and also accepts surfaces and breps.
        ''' </summary>
        Public Overrides ReadOnly Property ExposeInUI() As Boolean
            Get
                Return False
            End Get
        End Property

#Region " Component Initialization "
        Public Sub New()
            MyBase.New("Extrude Point [OBSOLETE]", "Extr", "Extrude a curve to a point", "Surface", "Freeform")
        End Sub
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            pManager.Register_CurveParam("Curve", "C", "Profile curve")
            pManager.Register_PointParam("Point", "P", "Extrusion tip")
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            pManager.Register_SurfaceParam("Surface", "S", "Extrusion result")
        End Sub
#End Region

#Region " Data Handling "
        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            Dim iCurve As OnCurve
            Dim curve As EH_Curve = Nothing
            Dim tip As On3dPoint = Nothing

            ' A missing input ends the solve silently, with no output and no message.
            If Not (iData.GetData(0, curve)) Then Return
            If Not (iData.GetData(1, tip)) Then Return

            iCurve = curve.Curve
            ' GetData can succeed while the wrapper holds no curve. That case is reported as an
            ' error instead of passing Nothing to the SDK call.
            If (iCurve Is Nothing) Then
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Curve geometry could not be reconstructed")
                Return
            End If

            Dim oSurface As OnSurface = RhUtil.RhinoExtrudeCurveToPoint(iCurve, tip)

            ' A failed extrusion leaves the output empty and adds no message.
            ' Component_ExtrudeToPoint reports "Extrusion failed" in the same situation.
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
                Return New Guid("{6B7D2793-FD94-413c-8AC7-8780C89272FA}")
            End Get
        End Property
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_ExtrudeToPoint
            End Get
        End Property
    End Class
End Namespace
