' Grasshopper loft components that turn a list of section curves into NURBS surfaces with
' RhUtil.RhinoSdkLoftSurface. Both classes follow the same path. Each input curve is copied into
' an MRhinoLoftCurve. Closed sections can then have their direction and seam aligned with the
' section before them. An MArgsRhinoLoft is filled, the loft is run, and each valid surface it
' returns is output. Component_LoftSurface_OBSOLETE takes the closed and adjust settings as two
' booleans and is hidden from the UI. Component_LoftSurface takes them from one loft-options input
' whose ApplyArguments fills the loft arguments. A section with no curve gives a warning and is
' skipped, and fewer than two usable sections end the solve with no output.
Imports System
Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace SurfaceComponents
Public Class Component_LoftSurface_OBSOLETE
  Inherits EH_Component

  Public Sub New()
    MyBase.New("Loft [OBSOLETE]", "Loft", _
      "Create a lofted surface through a set of section curves.", "Surface", "Freeform")
  End Sub

#Region "Registration"
  ''' <summary>
  ''' Returning False hides this component from the UI, although it keeps its own GUID below.
  ''' </summary>
  Public Overrides ReadOnly Property ExposeInUI() As Boolean
    Get
      Return False
    End Get
  End Property

  Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
    pManager.Register_CurveParam("Section", "S", "Section curves", True)
    pManager.Register_BooleanParam("Closed", "C", "Closed loft", False, False)
    pManager.Register_BooleanParam("Adjust", "A", "Adjust sections to simplify output", False, False)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
    pManager.Register_SurfaceParam("Surface", "S", "Resulting loft")
  End Sub
#End Region

  Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
    Dim inClosed As Boolean = False
    Dim inAdjust As Boolean = False
    If Not iData.GetData(PARAM_CLOSED, inClosed) Then Return
    If Not iData.GetData(PARAM_ADJUST, inAdjust) Then Return

    Dim inProfiles As List(Of EH_Curve) = New List(Of EH_Curve)()
    ' An empty section input ends the solve here, before the list is read.
    If Me.InputParams(PARAM_PROFILE).VolatileDataCount = 0 Then Return
    If Not iData.GetDataList(PARAM_PROFILE, inProfiles) Then Return

    Dim loftCrvs As List(Of MRhinoLoftCurve) = New List(Of MRhinoLoftCurve)()
    ' Each curve is duplicated so every loft curve holds its own copy, with its planar and closed
    ' state recorded alongside.
    For Each profile In inProfiles
      Dim crv As OnCurve = profile.Curve
      If crv Is Nothing Then
        Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "One of the profile curves failed to reconstruct")
      Else
        Dim loftCrv As MRhinoLoftCurve = New MRhinoLoftCurve()
        loftCrv.m_curve = crv.DuplicateCurve()
        loftCrv.m_bPlanar = crv.IsPlanar()
        loftCrv.m_bClosed = crv.IsClosed()
        loftCrvs.Add(loftCrv)
      End If
    Next
    ' A loft needs at least two sections. After bad curves are skipped, zero or one usable section
    ' means nothing to loft.
    If loftCrvs.Count < 2 Then Return

    ' Sections are processed in order, each compared with the start point and start tangent of the
    ' section before it. Those reference values are updated at the end of every pass, so the
    ' alignment carries down the chain. Open curves are left unchanged but still become the
    ' reference for the next section.
    If inAdjust Then
      Dim startPt As On3dPoint = loftCrvs(0).m_curve.PointAtStart()
      Dim startTan As On3dVector = loftCrvs(0).m_curve.TangentAt(loftCrvs(0).m_curve.Domain.Min)
      For i As Integer = 1 To loftCrvs.Count - 1 Step 1
        Dim crv As OnCurve = loftCrvs(i).m_curve
        If crv.IsClosed() Then
          Dim t As Double
          crv.GetClosestPoint(startPt, t)

          ' Tangents are treated as points. For unit tangents, a distance over sqrt(2) (about
          ' 1.414) means the angle between them exceeds 90 degrees, so the curve runs the other
          ' way and is reversed. For example, opposite tangents are 2 apart and trigger a reverse,
          ' while matching tangents are 0 apart and do not.
          Dim startTan_2 As On3dPoint = startTan
          Dim curTan As On3dPoint = crv.TangentAt(t)
          If startTan_2.DistanceTo(curTan) > Math.Sqrt(2) Then crv.Reverse()
          ' Reversing changes the curve's parameterisation, so the closest parameter to the
          ' reference point must be found again.
          crv.GetClosestPoint(startPt, t)

          ' The seam moves only if the current start lies more than 1% of the curve length from
          ' the closest point. For a curve of length 200 the limit is 2, so a start 1.5 away stays
          ' and a start 3 away is moved to t.
          Dim distStartPt As Double = crv.PointAtStart().DistanceTo(crv.PointAt(t))
          Dim crvlength As Double
          crv.GetLength(crvlength)
          If distStartPt > 0.01 * crvlength Then crv.ChangeClosedCurveSeam(t)

          startPt = crv.PointAtStart()
          startTan = crv.TangentAt(crv.Domain.Min)
        Else
          startPt = crv.PointAtStart()
          startTan = crv.TangentAt(crv.Domain.Min)
        End If
      Next
    End If

    Dim loftArgs As MArgsRhinoLoft = New MArgsRhinoLoft()
    loftArgs.m_bClosed = inClosed
    loftArgs.m_loft_type = 0
    loftArgs.m_loftcurves = loftCrvs.ToArray() ' These are IRhinoLoftCurve, should be "safe"
    ' Results are checked before output: a Nothing array, Nothing entries and invalid surfaces are
    ' dropped without any message.
    Dim surfaces() As OnNurbsSurface = New OnNurbsSurface(0) {}
    If RhUtil.RhinoSdkLoftSurface(loftArgs, surfaces) Then
      If Not surfaces Is Nothing Then
        For Each srf In surfaces
          If Not srf Is Nothing Then
            If srf.IsValid Then
              iData.SetData(PARAM_OUT_SURFACE, srf)
            End If
          End If
        Next
      End If
    Else
      Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Loft operation failed")
    End If

    For Each crv In loftCrvs
      crv.m_curve = Nothing
    Next
  End Sub

#Region "Properties"
  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New System.Guid("{4DB5BC7F-BF75-41ed-98B7-F96A47EDE9AB}")
    End Get
  End Property

  Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Resources.Default_24x24_Loft
    End Get
  End Property
#End Region

#Region "Members"
  ''' <summary>
  ''' Input indices follow registration order: sections 0, closed 1, adjust 2. The single output is
  ''' at 0.
  ''' </summary>
  Private Const PARAM_PROFILE As Integer = 0
  Private Const PARAM_CLOSED As Integer = 1
  Private Const PARAM_ADJUST As Integer = 2

  Private Const PARAM_OUT_SURFACE As Integer = 0
#End Region
End Class

Public Class Component_LoftSurface
  Inherits EH_Component

  Public Sub New()
    MyBase.New("Loft", "Loft", _
      "Create a lofted surface through a set of section curves.", "Surface", "Freeform")
  End Sub

#Region "Registration"
  Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
    ' The options parameter is given a default EH_LoftOptions as persistent data, so it has a
    ' value to read when nothing is connected.
    Dim pOpts As New Param_LoftOptions()
    pOpts.AddPersistentData(New EH_LoftOptions())

    pManager.Register_CurveParam("Section", "S", "Section curves", True)
    pManager.RegisterParam(pOpts, "Options", "O", "Loft options", False)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
    pManager.Register_SurfaceParam("Loft", "L", "Resulting Loft surfaces")
  End Sub
#End Region

  Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
    Dim ghOpts As EH_LoftOptions = Nothing
    ' Options must be present and valid before any curve is read.
    If Not iData.GetData(PARAM_OPTS, ghOpts) Then Return
    If Not ghOpts.IsValid Then Return

    Dim inProfiles As List(Of EH_Curve) = New List(Of EH_Curve)()
    If Me.InputParams(PARAM_PROFILE).VolatileDataCount = 0 Then Return
    If Not iData.GetDataList(PARAM_PROFILE, inProfiles) Then Return

    Dim loftCrvs As List(Of MRhinoLoftCurve) = New List(Of MRhinoLoftCurve)()
    For Each profile In inProfiles
      Dim crv As OnCurve = profile.Curve
      If crv Is Nothing Then
        Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "One of the profile curves failed to reconstruct")
      Else
        Dim loftCrv As MRhinoLoftCurve = New MRhinoLoftCurve()
        loftCrv.m_curve = crv.DuplicateCurve()
        loftCrv.m_bPlanar = crv.IsPlanar()
        loftCrv.m_bClosed = crv.IsClosed()
        loftCrvs.Add(loftCrv)
      End If
    Next
    If loftCrvs.Count < 2 Then Return

    ' The seam and direction alignment here works exactly as in Component_LoftSurface_OBSOLETE,
    ' but it is switched on by the options' AdjustSeams.
    If ghOpts.AdjustSeams Then
      Dim startPt As On3dPoint = loftCrvs(0).m_curve.PointAtStart()
      Dim startTan As On3dVector = loftCrvs(0).m_curve.TangentAt(loftCrvs(0).m_curve.Domain.Min)
      For i As Integer = 1 To loftCrvs.Count - 1 Step 1
        Dim crv As OnCurve = loftCrvs(i).m_curve
        If crv.IsClosed() Then
          Dim t As Double
          crv.GetClosestPoint(startPt, t)

          Dim startTan_2 As On3dPoint = startTan
          Dim curTan As On3dPoint = crv.TangentAt(t)
          If startTan_2.DistanceTo(curTan) > Math.Sqrt(2) Then crv.Reverse()
          crv.GetClosestPoint(startPt, t)

          Dim distStartPt As Double = crv.PointAtStart().DistanceTo(crv.PointAt(t))
          Dim crvlength As Double
          crv.GetLength(crvlength)
          If distStartPt > 0.01 * crvlength Then crv.ChangeClosedCurveSeam(t)

          startPt = crv.PointAtStart()
          startTan = crv.TangentAt(crv.Domain.Min)
        Else
          startPt = crv.PointAtStart()
          startTan = crv.TangentAt(crv.Domain.Min)
        End If
      Next
    End If

    Dim loftArgs As MArgsRhinoLoft = New MArgsRhinoLoft()
    ' The options fill the loft arguments first, and the curve array is attached afterwards.
    ghOpts.ApplyArguments(loftArgs)
    loftArgs.m_loftcurves = loftCrvs.ToArray() ' These are IRhinoLoftCurve, should be "safe"

    Dim surfaces() As OnNurbsSurface = New OnNurbsSurface(0) {}
    If RhUtil.RhinoSdkLoftSurface(loftArgs, surfaces) Then
      If Not surfaces Is Nothing Then
        For Each srf In surfaces
          If Not srf Is Nothing Then
            If srf.IsValid Then
              ' Index 0 is the single output registered above.
              iData.SetData(0, srf)
            End If
          End If
        Next
      End If
    Else
      Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Loft operation failed")
    End If

    For Each crv In loftCrvs
      crv.m_curve = Nothing
    Next
  End Sub

#Region "Properties"
  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New System.Guid("{69EDE63C-4CA0-40c6-A684-E2E4FF8946C5}")
    End Get
  End Property

  Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Resources.Default_24x24_Loft
    End Get
  End Property
#End Region

#Region "Members"
  ''' <summary>
  ''' Sections are input 0 and options input 1, matching registration order.
  ''' </summary>
  Private Const PARAM_PROFILE As Integer = 0
  Private Const PARAM_OPTS As Integer = 1
#End Region
End Class
End Namespace
