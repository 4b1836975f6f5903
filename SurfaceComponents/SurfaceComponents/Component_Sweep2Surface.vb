Imports System
Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types

Imports RMA.Geometry
Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace SurfaceComponents

''' <summary>
''' Grasshopper component that sweeps section curves along two rails through RhinoSweep2. Every BRep
''' that the sweep returns goes to output 0.
''' </summary>
Public Class Component_Sweep2Surface
  Inherits Grasshopper.Kernel.EH_Component
  Public Sub New()
    MyBase.New("Sweep2", "Swp2", "Create a sweep surface with two rail curves.", "Surface", "Freeform")
  End Sub

  Protected Overrides Sub RegisterInputParams(pManager As EH_Component.EH_InputParamManager)
    pManager.Register_CurveParam("Rail 1", "R¹", "First rail curve", False)
    pManager.Register_CurveParam("Rail 2", "R²", "Second rail curve", False)
    pManager.Register_CurveParam("Sections", "S", "Section curves", True)
    pManager.Register_BooleanParam("Same Height", "H", "Create a sweep with same-height properties.", False, False)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As EH_Component.EH_OutputParamManager)
    pManager.Register_BRepParam("BRep", "S", "Resulting BRep")
  End Sub

  Protected Overrides Sub SolveInstance(iData As EH_Component.EH_IndexList)
    Dim geoRail1 As EH_Curve = Nothing
    Dim geoRail2 As EH_Curve = Nothing
    Dim geoSections As New List(Of EH_Curve)
    Dim bSameHight As Boolean = False

    'normally I would load UI parameters first since I know that they will be properly loaded.  However, I want to check the number
    'of incoming geometry params.  If zero (and the UI slider is present), then loading the slider will cause the file to throw if 
    'the file is simply opened and the component is placed on screen, but no wires have yet been drawn between this component and 
    'other components (the component has no input).  Until slider values are added to the GH component input data, this test will be left
    'so that we never try to access a UI parameter that is not there.

    'we need 3 or more geometric inputs -- curves or polycurves
    If Me.InputParams.Item(2).VolatileDataCount = 0 Then
      Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Remark, "Insufficient sweep sections defined")
      Exit Sub
    End If

    'if our input loads are not satisified, then exit immediately
    If iData.GetData(0, geoRail1) = False Then Exit Sub
    If iData.GetData(1, geoRail2) = False Then Exit Sub
    If iData.GetDataList(2, geoSections) = False Then Exit Sub
    ' If Same Height has no value it falls back to False instead of stopping the solve.
    If iData.GetData(3, bSameHight) = False Then bSameHight = False

    'at this point we know that Curve is loaded byu not whether is is valid.
    If geoRail1.LoadGeometry() = False Then
      Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "First rail curve geometry failed to load")
      Exit Sub
    End If

    If geoRail2.LoadGeometry() = False Then
      Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Second rail curve geometry failed to load")
      Exit Sub
    End If

    'The sweep2 class handles kinks using the following method.  The rail curveis assumed to have kinks that are non-tangent (otherwise a kink 
    'would not exist).  At the kink, the edge curve is divided into different bending segments.  For example, a kinked edge at m_edge[1] 
    'means that there are really 2 different bening edges (m_edge[0], m_edge[1]), and (m_edge[1], m_edge[2]).  

    'When trim is called for trimming previous sweeps at kinks, the following notation is used:
    '
    '  e0        e1
    ' O======O=========>       O: c.p., =: shoulder, >: cross-section curve pointing away
    '          (kink)
    '=========O======<        <: cross-section curve pointing into kink
    '   e2        e3
    'BOTH         OTHER

    Dim args As New MArgsRhinoSweep2
    Dim Rail1 As New MRhinoPolyEdge, Rail2 As New MRhinoPolyEdge
    Rail1.Append(geoRail1.Curve.DuplicateCurve())
    Rail2.Append(geoRail2.Curve.DuplicateCurve())
    If Rail1.IsValid() = False Then
      Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "MRhinoPolyEdge1 is invalid")
      Exit Sub
    End If
    If Rail2.IsValid() = False Then
      Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "MRhinoPolyEdge2 is invalid")
      Exit Sub
    End If

    'simple test to ensure that both rails are the same, ie., either both opened or both closed
    If (Rail1.IsClosed() Xor Rail2.IsClosed()) Then
      Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Rail curves must either both be open or closed")
      Exit Sub
    End If

    args.m_rail_curves(0) = Rail1
    args.m_rail_curves(1) = Rail2
    args.m_bClosed = Rail1.IsClosed()

    'load our section profiles and set cp rail params
    Dim sections As New List(Of OnCurve)
    For Each geo As EH_Curve In geoSections
      If Not geo.LoadGeometry Then 'invalid curve geometry
        Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Remark, "Section curve geometry failed to load")
        Continue For
      End If

      Dim sectionClone As OnCurve = geo.Curve.DuplicateCurve()
      sections.Add(sectionClone)

      'must be applied to every shape, and profile^n+1 rotates to profile^n
      'thus the AbNormal yields the appropriate cp per section curve.
      Dim d As Double
      Dim t0 As Double, cpRail As Double
      Dim pings As Integer

      ' The closest-point search from Component_Sweep1Surface is reused, once against each rail.
      Component_Sweep1Surface.CurveCPCP_Simple(sectionClone, Rail1, t0, cpRail, d, pings)
      If pings > 20 Then
        Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Remark, pings & " iterations were required to find the section/rail cp param")
      End If

      ' m_rail_params(0) and m_rail_params(1) each gain one entry per loaded section, in section
      ' order, so both stay aligned with m_shape_curves.
      args.m_rail_params(0).Append(cpRail)

      ' The search resets pings to 0, so this remark counts only the passes made against Rail2.
      Component_Sweep1Surface.CurveCPCP_Simple(sectionClone, Rail2, t0, cpRail, d, pings)
      If pings > 20 Then
        Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Remark, pings & " iterations were required to find the section/rail cp param")
      End If

      args.m_rail_params(1).Append(cpRail)
    Next

    'are there enough section curves?
    If sections.Count = 0 Then
      Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Remark, "Insufficient section curves could be constructed")
      Exit Sub
    End If

    'now assign curves and other attributes
    args.m_shape_curves = sections.ToArray()
    args.m_angle_tolerance = RhUtil.RhinoApp().ActiveDoc().AngleToleranceRadians()
    args.m_simplify = 0
    args.m_bSimpleSweep = False
    args.m_bSameHeight = bSameHight

    'run the operation
    Dim sweeps() As OnBrep = Nothing
    If Not RhUtil.RhinoSweep2(args, sweeps) Then
      Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Sweep2 operation failed")
      Exit Sub
    End If

    For Each sweep As OnBrep In sweeps
      iData.SetData(0, sweep)
    Next


  End Sub

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New System.Guid("{F2935F94-8E47-45df-919B-797044C1BACD}")
    End Get
  End Property

  Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Default_24x24_Sweep2
    End Get
  End Property

End Class

End Namespace
