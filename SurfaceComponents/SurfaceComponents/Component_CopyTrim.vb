' Two Grasshopper components that move trim information from one surface onto another.
' Component_CopyTrims builds a new brep from a single-face source, points that face at a copy of
' the target surface and rebuilds the edges, so the face's UV trims now apply in the target's
' parameter space. Component_ReTrim instead passes the source's first face and a copy of the
' target to RhUtil.RhinoRetrimSurface. Both read the source from input 0 and the target from input
' 1, and write one result to output 0. Both end without output or message when either input is
' missing or invalid.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace SurfaceComponents

Public Class Component_CopyTrims
  Inherits EH_Component

  Public Sub New()
    MyBase.New("Copy Trim", "Trim", _
      "Copy UV trim data from one surface to another.", "Surface", "Util")
  End Sub

#Region "Registration"
  Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
    pManager.Register_SurfaceParam("Source", "S", "Source surface", False)
    pManager.Register_SurfaceParam("Target", "T", "Target distance", False)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
    pManager.Register_SurfaceParam("Surface", "S", "Retrimmed surface")
  End Sub
#End Region

  Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
    Dim inSrcBrep As EH_Surface = Nothing
    Dim inTgtSrf As EH_Surface = Nothing
    If Not iData.GetData(PARAM_SRC_BREP, inSrcBrep) Then Return
    If Not iData.GetData(PARAM_TGT_SRF, inTgtSrf) Then Return

    If Not inSrcBrep.IsValid Then Return
    If Not inTgtSrf.IsValid() Then Return

    ' ReplaceBRepFace returns Nothing for any source that does not have exactly one face, so
    ' multi-face input ends up here with an error message and no output.
    Dim res As OnBrep = ReplaceBRepFace(inSrcBrep.BRep, inTgtSrf.Surface)
    If res Is Nothing Then
      Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Trim data could not be copied")
      Return
    End If

    iData.SetData(PARAM_OUT_SURFACE, res)
  End Sub

#Region "Properties"
  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New System.Guid("{5D192B90-1AE3-4439-BBDE-B05976FC4AC3}")
    End Get
  End Property

  Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Resources.Default_24x24_ReTrim
    End Get
  End Property
#End Region

#Region "Members"
  ''' <summary>
  ''' These indices follow the registration order above: the source is registered first (0) and the
  ''' target second (1). The only output is at 0.
  ''' </summary>
  Private Const PARAM_SRC_BREP As Integer = 0
  Private Const PARAM_TGT_SRF As Integer = 1

  Private Const PARAM_OUT_SURFACE As Integer = 0
#End Region

#Region "Methods"
  ''' <summary>
  ''' Returns Nothing when either argument is Nothing, when the source does not have exactly one
  ''' face, or when the edge rebuild fails. Otherwise it returns a new brep whose single face sits
  ''' on a copy of the target. It is Shared, so it needs no component instance.
  ''' </summary>
  Public Shared Function ReplaceBRepFace(ByVal source As IOnBrep, ByVal target As IOnSurface) As OnBrep
    If source Is Nothing Then Return Nothing
    If target Is Nothing Then Return Nothing
    ' Only m_F(0) is retargeted below, so a two-face brep is rejected rather than half converted.
    If source.m_F.Count <> 1 Then Return Nothing

    Dim res As OnBrep = New OnBrep(source)
    Dim curFace As OnBrepFace = res.m_F(0)

    ' The target is duplicated so the new brep gets its own surface. AddSurface returns that
    ' surface's index in the brep's surface list, and ChangeSurface needs this index. That is why
    ' the surface must be added before the face is switched.
    Dim newSrfCopy As OnSurface = target.DuplicateSurface()
    Dim index As Integer = res.AddSurface(newSrfCopy)
    curFace.ChangeSurface(index)
    ' RebuildEdges recomputes the edges of the retargeted face on its new surface, using the
    ' active document's absolute tolerance. Only after it succeeds is the old surface, which the
    ' face no longer uses, culled from the brep. If the rebuild fails, the whole result is
    ' dropped.
    If res.RebuildEdges(curFace, RhUtil.RhinoApp().ActiveDoc().AbsoluteTolerance(), True, True) Then
      res.CullUnusedSurfaces()
      Return res
    Else
      Return Nothing
    End If
  End Function
#End Region
End Class

Public Class Component_ReTrim
  Inherits EH_Component

  Public Sub New()
    MyBase.New("Retrim", "Retrim", _
      "Retrim a surface based on 3D trim data from another surface.", "Surface", "Util")
  End Sub

#Region "Registration"
  Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
    pManager.Register_SurfaceParam("Source", "S", "Source surface", False)
    pManager.Register_SurfaceParam("Target", "T", "Target distance", False)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
    pManager.Register_SurfaceParam("Surface", "S", "Retrimmed surface")
  End Sub
#End Region

  Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
    Dim inSrcSrf As EH_Surface = Nothing
    Dim inTgtSrf As EH_Surface = Nothing
    If Not iData.GetData(PARAM_SRC_BREP, inSrcSrf) Then Return
    If Not iData.GetData(PARAM_TGT_SRF, inTgtSrf) Then Return

    If Not inSrcSrf.IsValid Then Return
    If Not inTgtSrf.IsValid() Then Return

    ' The target is copied before anything else so that this same copy can be output unchanged on
    ' both fallback paths below.
    Dim srf As OnSurface = inTgtSrf.Surface.DuplicateSurface()
    ' An untrimmed source has no trims to carry over, so the plain target copy is the result.
    If Not inSrcSrf.Trimmed Then
      iData.SetData(PARAM_OUT_SURFACE, srf)
      Return
    End If

    ' Only the source's first face is used. When the retrim returns Nothing, the error is reported
    ' but the untrimmed target copy is still output.
    Dim res As OnBrep = RhUtil.RhinoRetrimSurface(inSrcSrf.BRep.m_F(0), srf)
    If res Is Nothing Then
      Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Retrim operation failed")
      iData.SetData(PARAM_OUT_SURFACE, srf)
    Else
      iData.SetData(PARAM_OUT_SURFACE, res)
    End If
  End Sub

#Region "Properties"
  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New System.Guid("{A1DA39B7-6387-4522-BF2B-2EAEE6B14072}")
    End Get
  End Property

  Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Resources.Default_24x24_CopyTrims
    End Get
  End Property
#End Region

#Region "Members"
  ''' <summary>
  ''' Same index layout as Component_CopyTrims: source 0, target 1, single output 0.
  ''' </summary>
  Private Const PARAM_SRC_BREP As Integer = 0
  Private Const PARAM_TGT_SRF As Integer = 1

  Private Const PARAM_OUT_SURFACE As Integer = 0
#End Region
End Class
End Namespace
