Imports System.Threading
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Plugin
Imports RMA.OpenNURBS

' The component server and the solutions share one WinForms/GDI+ state: tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Creates components of SurfaceComponents.gha through the component server (as the ribbon does),
' feeds their inputs as persistent data, solves them in an EH_Definition and reads their outputs.
Friend Module Harness

  Function Emit(ByVal typeName As String) As IEH_Component
    For Each p As EH_ObjectProxy In EH_InstanceServer.ComponentServer.ObjectProxyCache
      If p.Type.Name = typeName Then Return DirectCast(EH_InstanceServer.ComponentServer.EmitObject(p.Guid), IEH_Component)
    Next
    Throw New Exception(typeName & " not loaded")
  End Function

  ' Inputs: one value or an array of values per input parameter; Nothing leaves the input empty.
  ' The solution runs on its own thread: a component that throws makes the definition log the
  ' exception and open a message box, which fails the test here instead of hanging it.
  Function Solve(ByVal typeName As String, ByVal ParamArray inputs() As Object) As IEH_Component
    Dim c As IEH_Component = Emit(typeName)
    Dim d As EH_Definition = EH_Definition.EmitNewDefinition()
    d.AddObject(c, False, False)
    For i As Integer = 0 To inputs.Length - 1
      If inputs(i) Is Nothing Then Continue For
      ' Given values replace the input's default.
      If c.InputParams(i).GetType().GetMethod("ClearPersistentData") IsNot Nothing Then CObj(c.InputParams(i)).ClearPersistentData()
      Dim values As IEnumerable = If(TypeOf inputs(i) Is Array, DirectCast(inputs(i), IEnumerable), New Object() {inputs(i)})
      For Each v As Object In values
        If TypeOf v Is IEH_Component Then
          ' An upstream component: its first output is wired to this input.
          d.AddObject(v, False, False)
          c.InputParams(i).AddSource(DirectCast(v, IEH_Component).OutputParams(0))
        Else
          Assert.True(CObj(c.InputParams(i)).AddPersistentData(v), typeName & ": input " & i & " refused " & v.GetType.Name)
        End If
      Next
    Next
    Dim logStart As Integer = EH_LogServer.MessageLog.Count
    Dim t As New Thread(Sub() d.NewSolution(False, EH_SolutionCause.ForceUpdate))
    t.IsBackground = True
    t.Start()
    For n As Integer = 1 To 600
      If t.Join(50) OrElse Thrown(logStart) IsNot Nothing Then Exit For
    Next
    Assert.True(Thrown(logStart) Is Nothing, typeName & " threw: " & Thrown(logStart))
    Assert.False(t.IsAlive, typeName & " did not finish solving")
    Return c
  End Function

  ' The exception message the definition logged since the given log entry, if any.
  Private Function Thrown(ByVal logStart As Integer) As String
    For j As Integer = logStart To EH_LogServer.MessageLog.Count - 1
      If EH_LogServer.MessageLog(j).Message.StartsWith("---->") Then Return EH_LogServer.MessageLog(j).Message
    Next
    Return Nothing
  End Function

  Function P(ByVal x As Double, ByVal y As Double, ByVal z As Double) As On3dPoint
    Return New On3dPoint(x, y, z)
  End Function

  Function Line(ByVal a As On3dPoint, ByVal b As On3dPoint) As EH_Curve
    Return New EH_Curve(New OnLineCurve(a, b))
  End Function

  ' A plane surface on world XY spanning x 0..2 and y 0..3; its domain stays 0..1 in u and v.
  Function Rect() As OnPlaneSurface
    Dim s As New OnPlaneSurface(OnPlane.World_xy)
    s.SetExtents(0, New OnInterval(0, 2))
    s.SetExtents(1, New OnInterval(0, 3))
    Return s
  End Function

  Function Sphere(ByVal r As Double) As OnSurface
    Dim s As New OnSphere
    s.plane = New OnPlane(OnPlane.World_xy)
    s.radius = r
    Return s.RevSurfaceForm()
  End Function

  ' The surface's points at the corners of its domain: (u0,v0), (u1,v0), (u0,v1), (u1,v1).
  Sub AssertCorners(ByVal s As IOnSurface, ByVal ParamArray xyz() As Double)
    Dim u As OnInterval = s.Domain(0), v As OnInterval = s.Domain(1)
    AssertPoint(xyz(0), xyz(1), xyz(2), s.PointAt(u.Min, v.Min))
    AssertPoint(xyz(3), xyz(4), xyz(5), s.PointAt(u.Max, v.Min))
    AssertPoint(xyz(6), xyz(7), xyz(8), s.PointAt(u.Min, v.Max))
    AssertPoint(xyz(9), xyz(10), xyz(11), s.PointAt(u.Max, v.Max))
  End Sub

  Function Out(ByVal c As IEH_Component, ByVal index As Integer) As IList
    Return c.OutputParams(index).VolatileData
  End Function

  Function Errors(ByVal c As IEH_Component) As String
    Return String.Join("|", c.RuntimeErrors.ToArray())
  End Function

  Function Warnings(ByVal c As IEH_Component) As String
    Return String.Join("|", c.RuntimeWarnings.ToArray())
  End Function

  Sub AssertPoint(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal p As On3dPoint)
    Assert.True(Math.Abs(p.x - x) < 0.000001 AndAlso Math.Abs(p.y - y) < 0.000001 AndAlso Math.Abs(p.z - z) < 0.000001, _
                String.Format("expected ({0},{1},{2}), got ({3},{4},{5})", x, y, z, p.x, p.y, p.z))
  End Sub

End Module
