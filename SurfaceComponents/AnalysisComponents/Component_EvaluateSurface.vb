' Provides two surface analysis components. The hidden obsolete one loads the input surface
' geometry and outputs its u and v domains as one 2D interval. The evaluate component reads a
' surface and a {uv} point and evaluates the surface at u = x and v = y. It outputs the point, the
' normal and a frame at that spot, and falls back to a plane built from the point and normal when
' no frame is returned. Both components return early with no output when an input is missing.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.Rhino
Imports RMA.OpenNURBS

#Region "AnalysisComponents"
Namespace AnalysisComponents
  Public Class Component_SurfaceDomain_OBSOLETE
    Inherits EH_Component
    Public Overrides ReadOnly Property ExposeInUI() As Boolean
      Get
        Return False
      End Get
    End Property

    Public Sub New()
      MyBase.New("Surface domain [OBSOLETE]", "Dom", "Retrieve the surface domain in {u} and {v} directions. Note that 2D interval parameter automatically cast from surfaces already", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
      pManager.Register_SurfaceParam("Surface", "S", "Surface for domain retrieval", False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
      pManager.Register_2DIntervalParam("Domain", "D", "Domain in u and v directions")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
      Dim sfSrf As EH_Surface = Nothing
      If Not iData.GetData(Of EH_Surface)(0, sfSrf) Then Return
      ' The geometry must be loaded before Surface is read; if loading fails, an error is reported
      ' and no domain is output.
      If Not sfSrf.LoadGeometry() Then
        AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Surface geometry failed to load")
        Return
      End If
      Dim onSrf As OnSurface = sfSrf.Surface
      ' Domain(0) is the u range and Domain(1) the v range, so a surface with u in [0,10] and v in
      ' [0,5] yields {0 to 10, 0 to 5}.
      Dim ivDom As New EH_Interval2D(onSrf.Domain(0), onSrf.Domain(1))
      iData.SetData(0, ivDom)
    End Sub
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{304536C6-A5BE-46c3-8DFC-392382DD35D6}")
      End Get
    End Property
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return Nothing
      End Get
    End Property
  End Class

  Public Class Component_EvaluateSurface
    Inherits EH_Component

    Public Sub New()
      MyBase.New("Evaluate Surface", "Eval", "Evaluate local surface properties at a {uv} coordinate.", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
      pManager.Register_SurfaceParam("Surface", "S", "Base surface", False)
      pManager.Register_PointParam("Point", "uv", "{uv} coordinate to evaluate", False)
      ' The uv input is a parameter pair, not a location in space, so previewing it would draw a
      ' point at a meaningless spot.
      Me.InputParams(1).PreviewGeometry = False
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
      pManager.Register_PointParam("Point", "P", "Point at {uv}")
      pManager.Register_VectorParam("Normal", "N", "Normal at {uv}")
      pManager.Register_PlaneParam("Frame", "F", "Frame at {uv}")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
      Dim sfSrf As EH_Surface = Nothing
      Dim ptUV As EH_Point = Nothing
      If Not iData.GetData(Of EH_Surface)(0, sfSrf) Then Return
      If Not iData.GetData(Of EH_Point)(1, ptUV) Then Return

      If Not sfSrf.IsValid Then Return
      If Not ptUV.IsValid Then Return

      Dim onSrf As OnSurface = sfSrf.Surface
      Dim onUV As On3dPoint = ptUV.Point

      ' Only x and y of the input point are used, as u and v, and z is ignored; (0.5, 0.25, 3)
      ' evaluates at u = 0.5, v = 0.25.
      Dim onPoint As On3dPoint = onSrf.PointAt(onUV.x, onUV.y)
      Dim onVect As On3dVector = onSrf.NormalAt(onUV.x, onUV.y)
      Dim frame As New OnPlane()
      ' When FrameAt reports failure, a plane through the evaluated point with the normal as its
      ' axis is used, so the Frame output still gets a value.
      If Not onSrf.FrameAt(onUV.x, onUV.y, frame) Then
        frame = New OnPlane(onPoint, onVect)
      End If

      ' Each output is set only when its value exists, so one missing result does not block the
      ' others.
      If onPoint IsNot Nothing Then iData.SetData(0, onPoint)
      If onVect IsNot Nothing Then iData.SetData(1, onVect)
      If frame IsNot Nothing Then iData.SetData(2, frame)
    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{AA1DC107-70DE-473e-9636-836030160FC3}")
      End Get
    End Property
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_EvalSurface
      End Get
    End Property
  End Class
End Namespace
#End Region
