' A Grasshopper component that makes a surface of revolution by revolving a profile around an axis
' while following a rail, using RhUtil.RhinoRailRevolve. The inputs are profile (0), rail (1),
' axis line (2) and a scale-profile flag (3, default False), and one surface is output.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace SurfaceComponents
Public Class Component_RevRailSurface
  Inherits EH_Component

  Public Sub New()
    MyBase.New("Rail Revolution", "RailRev", _
      "Create a surface of revolution using a sweep rail.", "Surface", "Freeform")
  End Sub

#Region "Registration"
  Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
    pManager.Register_CurveParam("Curve", "P", "Profile curve", False)
    pManager.Register_CurveParam("Rail", "R", "Rail curve", False)
    pManager.Register_LineParam("Axis", "A", "Revolution axis", False)
    pManager.Register_BooleanParam("Scale", "S", "Scale height of profile curve", False, False)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
    pManager.Register_SurfaceParam("Surface", "S", "Resulting surface")
  End Sub
#End Region

  Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
    Dim inProfile As EH_Curve = Nothing
    Dim inRail As EH_Curve = Nothing
    Dim inAxis As EH_Line = Nothing
    Dim inScale As EH_Boolean = Nothing
    If Not iData.GetData(PARAM_PROFILE, inProfile) Then Return
    If Not iData.GetData(PARAM_RAIL, inRail) Then Return
    If Not iData.GetData(PARAM_AXIS, inAxis) Then Return
    If Not iData.GetData(PARAM_SCALE_PROFILE, inScale) Then Return

    ' Profile, rail and axis are checked for validity. The scale flag is only read.
    If Not inProfile.IsValid Then Return
    If Not inRail.IsValid Then Return
    If Not inAxis.IsValid Then Return

    ' Success is judged from the surface, not from the call. An empty OnNurbsSurface is passed in
    ' to be filled, and if it is still not valid afterwards an error is raised and nothing is
    ' output.
    Dim surface As OnNurbsSurface = New OnNurbsSurface()
    RhUtil.RhinoRailRevolve(inProfile.Curve, inRail.Curve, inAxis, inScale.Value, surface)
    If Not surface.IsValid() Then Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Rail revolution failed") : Return

    iData.SetData(PARAM_OUT_SURFACE, surface)
  End Sub

#Region "Properties"
  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New System.Guid("{88F845CC-C344-4033-9A75-8232A0F85D1A}")
    End Get
  End Property

  Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Resources.Default_24x24_RailRevolve
    End Get
  End Property
#End Region

#Region "Members"
  ''' <summary>
  ''' Indices follow registration order: profile 0, rail 1, axis 2, scale 3. The single output is at
  ''' 0.
  ''' </summary>
  Private Const PARAM_PROFILE As Integer = 0
  Private Const PARAM_RAIL As Integer = 1
  Private Const PARAM_AXIS As Integer = 2
  Private Const PARAM_SCALE_PROFILE As Integer = 3

  Private Const PARAM_OUT_SURFACE As Integer = 0
#End Region
End Class
End Namespace
