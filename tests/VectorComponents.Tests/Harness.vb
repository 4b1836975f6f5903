Imports Grasshopper.Kernel
Imports Grasshopper.Plugin
Imports RMA.OpenNURBS

' The editor's drawing code (text measuring under Mono) is not safe across threads.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Creates a component as the ribbon does (component server), puts it in a definition of its own,
''' replaces the persistent data of its inputs, solves the definition and reads the outputs.
''' </summary>
Public Module Harness
  ''' <summary>inputs(i) Is Nothing keeps input i as it is; an array feeds several items.</summary>
  Public Function Solve(ByVal id As String, ByVal ParamArray inputs() As Object) As IEH_Component
    Dim c As IEH_Component = EH_InstanceServer.ComponentServer.EmitObject(New Guid(id))
    Assert.NotNull(c)
    EH_Definition.EmitNewDefinition().AddObject(c, False, False)
    For i As Integer = 0 To inputs.Length - 1
      If inputs(i) Is Nothing Then Continue For
      Dim p As Object = c.InputParams(i)
      p.ClearPersistentData()
      Dim items As Array = If(TypeOf inputs(i) Is Array, inputs(i), New Object() {inputs(i)})
      For Each v As Object In items
        Assert.True(p.AddPersistentData(v), "input " & i)
      Next
    Next
    c.Definition.NewSolution(True, EH_SolutionCause.ForceUpdate)
    Return c
  End Function

  Public Function Out(ByVal c As IEH_Component, ByVal i As Integer) As IList
    Return c.OutputParams(i).VolatileData
  End Function

  Public Sub Near(ByVal expected As Double, ByVal actual As Double)
    Assert.True(Math.Abs(expected - actual) < 0.000001, String.Format("expected {0}, got {1}", expected, actual))
  End Sub
  ''' <summary>Compares a point, vector (x,y,z) with the expected coordinates.</summary>
  Public Sub Near(ByVal p As Object, ByVal x As Double, ByVal y As Double, ByVal z As Double)
    If TypeOf p Is Types.EH_Point Then p = p.Point
    Near(x, p.x) : Near(y, p.y) : Near(z, p.z)
  End Sub

  Public Function Pt(ByVal x As Double, ByVal y As Double, ByVal z As Double) As On3dPoint
    Return New On3dPoint(x, y, z)
  End Function
  Public Function Vec(ByVal x As Double, ByVal y As Double, ByVal z As Double) As On3dVector
    Return New On3dVector(x, y, z)
  End Function
End Module
