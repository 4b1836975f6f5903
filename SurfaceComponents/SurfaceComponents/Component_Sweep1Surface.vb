Imports System
Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.GUI

Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports RMA.Geometry

Namespace SurfaceComponents

''' <summary>
''' Grasshopper component that sweeps section curves along one rail through RhinoSweep1. Every BRep
''' that the sweep returns goes to output 0.
''' </summary>
Public Class Component_Sweep1Surface
  Inherits Grasshopper.Kernel.EH_Component
  Public Sub New()
    MyBase.New("Sweep1", "Swp1", "Create a sweep surface with one rail curve.", "Surface", "Freeform")
  End Sub

  Protected Overrides Sub RegisterInputParams(pManager As EH_Component.EH_InputParamManager)
    pManager.Register_CurveParam("Rail", "R", "Rail curve", False)
    pManager.Register_CurveParam("Sections", "S", "Section curves", True)
    pManager.Register_BooleanParam("Trim", "T", "Trim at kinks", True, False)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As EH_Component.EH_OutputParamManager)
    pManager.Register_BRepParam("BRep", "S", "Resulting BRep")
  End Sub

  Protected Overrides Sub SolveInstance(iData As EH_Component.EH_IndexList)
    Dim geoRail As EH_Curve = Nothing
    Dim geoSections As New List(Of EH_Curve)
    Dim hbTrim As EH_Boolean = Nothing

    'normally I would load UI parameters first since I know that they will be properly loaded.  However, I want to check the number
    'of incoming geometry params.  If zero (and the UI slider is present), then loading the slider will cause the file to throw if 
    'the file is simply opened and the component is placed on screen, but no wires have yet been drawn between this component and 
    'other components (the component has no input).  Until slider values are added to the GH component input data, this test will be left
    'so that we never try to access a UI parameter that is not there.

    'we need 2 or more geometric inputs -- curves or polycurves
    If Me.InputParams.Item(1).VolatileDataCount = 0 Then Exit Sub


    'if our input loads are not satisified, then exit immediately
    If iData.GetData(0, geoRail) = False Then Exit Sub
    ' Trim is read before the section list. If any read fails, the solve stops with no output and
    ' no message.
    If iData.GetData(2, hbTrim) = False Then Exit Sub
    If iData.GetDataList(1, geoSections) = False Then Exit Sub

    'at this point we know that Curve is loaded byu not whether is is valid.
    If geoRail.IsValid = False Then Exit Sub
    If hbTrim.IsValid = False Then Exit Sub

    'The sweep1 class handles kinks using the following method.  The rail curveis assumed to have kinks that are non-tangent (otherwise a kink 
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

    Dim args As New MArgsRhinoSweep1
    Dim Rail As New MRhinoPolyEdge
    Rail.Append(geoRail.Curve.DuplicateCurve())
    If Rail.IsValid() = False Then
      Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "MRhinoPolyEdge is not valid...")
      Exit Sub
    End If

    args.m_rail_curve = Rail
    ' Whether the sweep is closed follows only the rail's own closure.
    args.m_bClosed = Rail.IsClosed()

    'load our section profiles and set cp rail params
    Dim sections As New List(Of OnCurve)
    For Each geo As EH_Curve In geoSections
      If Not geo.IsValid Then 'invalid curve geometry
        Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Remark, "Section curve geometry failed to load or is invalid")
        Continue For
      End If

      Dim sectionClone As OnCurve = geo.Curve.DuplicateCurve()
      sections.Add(sectionClone)

      'must be applied to every shape, and profile^n+1 rotates to profile^n
      'thus the AbNormal yields the appropriate cp per section curve.
      Dim d As Double
      Dim t0 As Double, cpRail As Double
      Dim pings As Integer

      ' The Boolean result and the distance are not used; only cpRail is taken from the search.
      ' More than 20 passes gets a remark but is still accepted.
      CurveCPCP_Simple(sectionClone, Rail, t0, cpRail, d, pings)
      If pings > 20 Then
        Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Remark, pings & " iterations were required to find the section/rail cp param")
      End If

      ' Exactly one rail parameter is appended for each section added above, in the same order. An
      ' invalid section skips both lists, so index n in m_rail_params always belongs to
      ' m_shape_curves(n).
      args.m_rail_params.Append(cpRail)
    Next

    'are there enough section curves?
    If sections.Count = 0 Then
      Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Remark, "Insufficient section curves could be constructed")
      Exit Sub
    End If

    'now assign curves and other attributes
    args.m_shape_curves = sections.ToArray()

    args.m_angle_tolerance = RhUtil.RhinoApp().ActiveDoc().AngleToleranceRadians()
    args.m_miter_attempts = 0
    args.m_miter_count = 0
    args.m_bUsePivotPoint = False
    args.m_bUsePoints(0) = 0
    args.m_bUsePoints(1) = 0
    args.m_pivot_point = Rail.PointAtStart()
    ' Trim on gives miter type 1 and trim off gives type 2.
    If CBool(hbTrim) Then
      args.m_miter_type = 1
    Else
      args.m_miter_type = 2
    End If

    args.m_simplify = 0
    args.m_style = 0

    'run the operation
    Dim sweeps() As OnBrep = Nothing
    If Not RhUtil.RhinoSweep1(args, sweeps) Then
      Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Sweep1 operation failed")
      Exit Sub
    End If

    ' Each result is written separately, so one sweep can produce several BReps on the output.
    For Each sweep As OnBrep In sweeps
      iData.SetData(0, sweep)
    Next

  End Sub

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New System.Guid("{CF2799CC-C200-4424-AA53-EDD97A551470}")
    End Get
  End Property

  Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Default_24x24_Sweep1
    End Get
  End Property

  ''' <summary>
  ''' Alternating closest-point search between A and B. It starts from the end of A nearest to B, or
  ''' from A's start only when A is closed. Odd passes project B(tB) onto A and even passes project
  ''' A(tA) onto B. A pass is accepted only if it cuts the distance by more than 1e-7. The search
  ''' stops under 1e-7, on no gain, on a failed projection, or after 100 passes. It returns False
  ''' only when the first projection fails; tA and tB are then left unset.
  ''' </summary>
  Public Shared Function CurveCPCP_Simple(ByVal A As IOnCurve, ByVal B As IOnCurve, ByRef tA As Double, ByRef tB As Double, ByRef distance As Double, ByRef pings As Integer) As Boolean
    ' Purpose: Simple closest point algorithm used to find the closest point between two curves.
    ' Arguments:
    '           - curve A: Reference to curve A
    '           - curve B: Reference to curve B
    '           - distance: Smallest distance separating curve A and curve B.
    '           - pings: iterations required to achieve a solution
    '           - tA: Parameter on A for which minimum distance is achieved
    '           - tB: Parameter on B for which minimum distance is achieved
    'Returns: True on success; false on failure.
    pings = 0

    'step 1: initialize values
    Dim distancei As Double
    'set the smallest distance to a very large number
    Dim distanceSmall As Double = Double.MaxValue

    'step 2: starting with the start point on the input shape...
    'project the start point onto the rail curve, find cp param and distance
    Dim daT0, daT1, daTB As Double
    ' daT0, daT1 and daTmp hold distances from ProjectParam; daTB, daTB1 and daUseT hold the
    ' parameters on B.
    Dim daTB1 As Double
    ' A closed curve ends where it starts, so only the start point is projected.
    If A.IsClosed = True Then
      daT0 = ProjectParam(A.PointAtStart(), B, daTB)
      If Double.IsNaN(daT0) = True Then Return False
      distancei = daT0

      'assign A[t0] as the starting cp on the edge
      tA = A.Domain.Min()
      tB = daTB 'assign the starting cp on the rail
    Else 'not closed, compare both ends
      daT0 = ProjectParam(A.PointAtStart(), B, daTB)
      daT1 = ProjectParam(A.PointAtEnd(), B, daTB1)
      If Double.IsNaN(daT0) Or Double.IsNaN(daT1) Then Return False
      ' On equal distances the end of A is used.
      If daT0 < daT1 Then
        distancei = daT0
        tA = A.Domain.Min()
        tB = daTB
      Else
        distancei = daT1
        tA = A.Domain.Max()
        tB = daTB1
      End If
    End If

    'step 3: initialize values for iteration
    'create loop
    Dim daTmp As Double

    'step 4: iterate until closest point is found
    Dim i As Integer = 1
    Dim daUseT As Double
    Do
      'step 5: if the distance is less than tolerance, declare success and exit the method
      If Math.Abs(distancei) < 0.0000001 Then Exit Do
      ' pings counts every pass that starts, including the last one that is rejected. Three
      ' accepted steps followed by one rejected step give pings = 4.
      pings += 1

      'step 6: determine which step to use
      If i Mod 2 = 0 Then 'even steps...'
        'step 7: given the current parameter value on the shape, what is the closest point on the rail?
        daTmp = ProjectParam(A.PointAt(tA), B, daUseT)
        If Double.IsNaN(daTmp) Then Exit Do

        'step 8: check to see if newly calculated distance is smaller than the smallest
        'error value recorded yet...if it is, reset values for next loop step starting with step 2
        'otherwise the method is diverging and/or no solution can be found---exit the method
        If daTmp < distancei - 0.0000001 Then
          distancei = daTmp
          tB = daUseT
        Else
          Exit Do
        End If
      Else 'odd steps
        'step 8: given the current parameter value on the rail, what is the closest point on the shape?
        daTmp = ProjectParam(B.PointAt(tB), A, daUseT)
        If Double.IsNaN(daTmp) Then Exit Do

        'step 9: check to see if newly calculated distance is smaller than the smallest
        'error value recorded yet...if it is, reset values for next loop step starting with step 2
        'otherwise the method is diverging and/or no solution can be found---exit the method
        If daTmp < distancei - 0.0000001 Then
          distancei = daTmp
          tA = daUseT
        Else : Exit Do
        End If
      End If
      i += 1
      ' This caps the search at 100 passes even if every step still improves.
      If (i > 100) Then Exit Do 'just to be sure
    Loop

    ' After any exit, distance, tA and tB hold the best accepted pair, never a rejected trial.
    distance = distancei
    Return True
  End Function

  ''' <summary>
  ''' Returns the distance from p to its closest point on c and sets t to that point's parameter.
  ''' Returns NaN if the closest-point search fails, which callers test with IsNaN.
  ''' </summary>
  Protected Shared Function ProjectParam(ByVal p As IOn3dPoint, ByVal c As IOnCurve, ByRef t As Double) As Double

    If (c.GetClosestPoint(p, t)) Then
      Return p.DistanceTo(c.PointAt(t))
    End If

    Return ([Double].NaN)
  End Function

End Class

End Namespace
