Imports Grasshopper.Kernel
Imports Grasshopper.Plugin

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Creates components through the component server, feeds, solves and reads them.</summary>
Public Module Harness

  ''' <summary>The component of that id, or named so in the ribbon, as the server emits it, added to a new definition.</summary>
  Public Function Make(ByVal name As String) As IEH_Component
    Dim id As Guid
    Dim hits = EH_InstanceServer.ComponentServer.ObjectProxyCache.Where(Function(p) If(Guid.TryParse(name, id), p.Guid = id, p.Name = name AndAlso p.ExposeInUI)).ToList()
    Assert.Equal(1, hits.Count)
    Dim c As IEH_Component = DirectCast(EH_InstanceServer.ComponentServer.EmitObject(hits(0).Guid), IEH_Component)
    EH_Definition.EmitNewDefinition().AddObject(c, False, False)
    Return c
  End Function

  ''' <summary>Replaces the persistent data of input i by the values given.
  ''' An input without persistent data (generic data, variables) gets a wired source parameter that holds them.</summary>
  Public Sub Feed(ByVal c As IEH_Component, ByVal i As Integer, ByVal ParamArray values() As Object)
    Assert.True(i < c.InputParams.Count, DirectCast(c, IEH_DefinitionObject).Name & " has no input " & i)
    Dim p As Object = c.InputParams(i)
    If p.GetType().GetMethod("ClearPersistentData") Is Nothing Then
      Dim src As IEH_Param
      Select Case values(0).GetType()
        Case GetType(String) : src = New Parameters.Param_String
        Case GetType(Boolean) : src = New Parameters.Param_Boolean
        Case GetType(RMA.OpenNURBS.On3dPoint) : src = New Parameters.Param_Point
        Case Else : src = New Parameters.Param_Number
      End Select
      DirectCast(c, IEH_DefinitionObject).Definition.AddObject(src, 0, False, False)
      c.InputParams(i).RemoveAllSources()
      c.InputParams(i).AddSource(src)
      p = src
    End If
    p.ClearPersistentData()
    For Each v In values
      Assert.True(p.AddPersistentData(v), "input " & i & " refused " & v.ToString())
    Next
  End Sub

  ''' <summary>Makes the component, feeds input i with inputs(i) (an array feeds a list), solves it.</summary>
  Public Function Run(ByVal name As String, ByVal ParamArray inputs() As Object) As IEH_Component
    Dim c = Make(name)
    For i As Integer = 0 To inputs.Length - 1
      If TypeOf inputs(i) Is Array Then Feed(c, i, DirectCast(inputs(i), Array).Cast(Of Object)().ToArray()) Else Feed(c, i, inputs(i))
    Next
    Solve(c)
    Return c
  End Function

  ''' <summary>Solves the definition; a modal dialog (an exception shown during the solution) is closed and fails the test.</summary>
  Public Sub Solve(ByVal c As IEH_Component)
    Dim shown As New List(Of String)
    Dim guard As New System.Windows.Forms.Timer With {.Interval = 300}
    AddHandler guard.Tick, Sub()
                             For Each f In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().Where(Function(x) x.Modal).ToList()
                               shown.Add(EH_LogServer.MessageLog.Last(Function(m) m.Type = EH_RuntimeMessageType.Error).Message)
                               f.Close()
                             Next
                           End Sub
    guard.Start()
    DirectCast(c, IEH_DefinitionObject).Definition.NewSolution(True, EH_SolutionCause.ForceUpdate)
    guard.Dispose()
    Assert.Empty(shown)
  End Sub

  ''' <summary>The goo items of output i.</summary>
  Public Function Goos(ByVal c As IEH_Component, ByVal i As Integer) As List(Of Object)
    Return c.OutputParams(i).VolatileData.Cast(Of Object)().ToList()
  End Function

  ''' <summary>The values of output i (each goo's Value).</summary>
  Public Function Out(ByVal c As IEH_Component, ByVal i As Integer) As List(Of Object)
    Dim l As New List(Of Object)
    For Each g As Object In c.OutputParams(i).VolatileData
      Dim v As Object = g
      For k As Integer = 1 To 2 ' generic data wraps the goo of the source
        If TypeOf v Is Grasshopper.Kernel.Types.IEH_Goo Then v = v.Value
      Next
      l.Add(v)
    Next
    Return l
  End Function

  Public Function Nums(ByVal c As IEH_Component, ByVal i As Integer) As Double()
    Return Out(c, i).Select(Function(v) CDbl(v)).ToArray()
  End Function

  Public Sub Near(ByVal expected() As Double, ByVal actual() As Double)
    Assert.Equal(expected.Length, actual.Length)
    For k As Integer = 0 To expected.Length - 1
      Assert.Equal(expected(k), actual(k), 9)
    Next
  End Sub

End Module
