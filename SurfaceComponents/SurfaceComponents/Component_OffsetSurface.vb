' A Grasshopper component that offsets a surface by a distance and can retrim the result to match
' a trimmed input. The inputs are surface (0), distance (1) and retrim flag (2, default True), and
' all three must be present and valid. A zero distance returns a copy of the input. Otherwise the
' surface is offset at the active document's absolute tolerance, and for a trimmed input with the
' flag on, the input's first face is retrimmed onto the offset.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace SurfaceComponents
Public Class Component_OffsetSurface
  Inherits EH_Component

  Public Sub New()
    MyBase.New("Offset", "Offset", _
      "Offset a surface by a fixed amount.", "Surface", "Freeform")
  End Sub

#Region "Registration"
  Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
    pManager.Register_SurfaceParam("Surface", "S", "Base surface", False)
    pManager.Register_DoubleParam("Distance", "D", "Offset distance", 0.0, False)
    pManager.Register_BooleanParam("Retrim", "T", "Retrim offset", True, False)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
    pManager.Register_SurfaceParam("Surface", "S", "Offset result")
  End Sub
#End Region

  Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
    Dim inSrf As EH_Surface = Nothing
    Dim inDist As EH_Number = Nothing
    Dim inFlag As EH_Boolean = Nothing
    If Not iData.GetData(PARAM_SURF, inSrf) Then Return
    If Not iData.GetData(PARAM_DIST, inDist) Then Return
    If Not iData.GetData(PARAM_FLAG, inFlag) Then Return

    If Not inSrf.IsValid Then Return
    If Not inDist.IsValid Then Return
    If Not inFlag.IsValid Then Return

    ' With a zero distance no offset is computed, and the output is a duplicate of the input
    ' geometry.
    If inDist.Value = 0.0 Then
      iData.SetData(PARAM_OUT_SURFACE, inSrf.DuplicateSurfaceGeometry())
      Return
    End If

    Dim resA As Double = 0.0
    ' The offset uses the active document's absolute tolerance. resA is passed as the third
    ' argument but is not read afterwards.
    Dim offset As OnSurface = inSrf.Surface.Offset(inDist.Value, RhUtil.RhinoApp().ActiveDoc().AbsoluteTolerance(), resA)
    If offset Is Nothing Then Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Surface offset failed") : Return
    ' The retrim happens only when the input is trimmed and the flag is True. An untrimmed input,
    ' or a False flag, outputs the raw offset surface.
    If inSrf.Trimmed And inFlag.Value Then
      Dim res As OnBrep = RhUtil.RhinoRetrimSurface(inSrf.BRep.m_F(0), offset)
      iData.SetData(PARAM_OUT_SURFACE, res)
    Else
      iData.SetData(PARAM_OUT_SURFACE, offset)
    End If
  End Sub

#Region "Properties"
  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New System.Guid("{B25C5762-F90E-4839-9FC5-74B74AB42B1E}")
    End Get
  End Property

  Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Resources.Default_24x24_SurfaceOffset
    End Get
  End Property
#End Region

#Region "Members"
  Private Const PARAM_SURF As Integer = 0
  Private Const PARAM_DIST As Integer = 1
  Private Const PARAM_FLAG As Integer = 2

  Private Const PARAM_OUT_SURFACE As Integer = 0
#End Region
End Class
End Namespace
