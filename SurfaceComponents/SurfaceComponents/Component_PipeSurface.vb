' A Grasshopper component that builds a pipe by sweeping a circle along a curve with
' RhUtil.RhinoSweep1. A copy of the curve is wrapped in an MRhinoPolyEdge that acts as the rail.
' One circle of the given radius is placed at the rail start, square to the start tangent, and the
' sweep arguments are filled before the call. Every brep the sweep returns is written to the
' single output. A failed sweep gives a warning, and a radius of zero or less gives an error.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace SurfaceComponents
Public Class Component_PipeSurface
  Inherits EH_Component

  Public Sub New()
    MyBase.New("Pipe", "Pipe", "Create a pipe surface around a rail curve.", "Surface", "Freeform")
  End Sub

#Region "Registration"
  Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
    pManager.Register_CurveParam("Curve", "C", "Base curve", False)
    pManager.Register_DoubleParam("Radius", "R", "Pipe radius", 1.0, False)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
    pManager.Register_BRepParam("BRep", "S", "Resulting BRep")
  End Sub
#End Region

  Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
    Dim inCrv As EH_Curve = Nothing
    Dim inRad As EH_Number = Nothing
    If Not iData.GetData(PARAM_CRV, inCrv) Then Return
    If Not iData.GetData(PARAM_RAD, inRad) Then Return

    If Not inCrv.IsValid Then Return
    If Not inRad.IsValid Then Return
    ' The radius must be strictly positive: 0 or -1 both stop the solve with an error.
    If inRad.Value <= 0.0 Then
      Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Invalid radius value")
      Return
    End If

    Dim args As MArgsRhinoSweep1 = New MArgsRhinoSweep1()

    Dim rail As MRhinoPolyEdge = New MRhinoPolyEdge()
    ' The rail holds a copy of the curve. Its domain is read once and used both to place the
    ' circle and as that circle's rail parameter.
    rail.Append(inCrv.Curve.DuplicateCurve())
    Dim domain As OnInterval = rail.Domain()

    args.m_rail_curve = rail
    ' The sweep is told whether the rail is closed, taken straight from the rail itself.
    args.m_bClosed = rail.IsClosed

    Dim shapes(0) As OnCurve ' We cannot supply more that one here because GH is handling the repeat...
    ' The plane is built from the rail's start point and its start tangent as normal, so the
    ' circle lies across the rail. For example, radius 2 gives a circle of radius 2 centred on the
    ' rail start.
    shapes(0) = New OnArcCurve(New OnCircle(New OnPlane(rail.PointAtStart(), rail.TangentAt(domain.Min)), inRad.Value))
    ' The single shape gets one rail parameter, domain.Min, which matches where the circle was
    ' placed.
    args.m_rail_params.Append(domain.Min)
    args.m_shape_curves = shapes

    args.m_pivot_point = rail.PointAtStart()
    ' The angle tolerance comes from the active document, in radians.
    args.m_angle_tolerance = RhUtil.RhinoApp().ActiveDoc().AngleToleranceRadians()
    args.m_miter_attempts = 0
    args.m_miter_count = 0
    args.m_bUsePivotPoint = False
    args.m_bUsePoints(0) = False
    args.m_bUsePoints(1) = False
    args.m_pivot_point = rail.PointAtStart()

    args.m_miter_type = 1 ' Rotate
    args.m_simplify = 0 ' Do not simplify
    args.m_style = 0 ' Loose

    Dim breps() As OnBrep = Nothing
    ' breps starts as Nothing and is filled by RhinoSweep1. Each brep is sent to the same output
    ' index.
    If RhUtil.RhinoSweep1(args, breps) Then
      For Each brep In breps
        iData.SetData(PARAM_BREP, brep)
      Next
    Else
      Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Pipe operation failed")
    End If
  End Sub

#Region "Properties"
  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New System.Guid("{427019BA-933E-40fe-B78A-2212714767A5}")
    End Get
  End Property

  Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Resources.Default_24x24_Pipe
    End Get
  End Property
#End Region

#Region "Members"
  Private Const PARAM_CRV As Integer = 0
  Private Const PARAM_RAD As Integer = 1

  Private Const PARAM_BREP As Integer = 0
#End Region
End Class
End Namespace
