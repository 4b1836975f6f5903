Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Plugin
Imports System.Windows.Forms

' The kernel's servers are shared statics and the drawing library is not thread-safe: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Builds definitions from the kernel's own parameters and the component server's components.</summary>
Public Module Harness

  ''' <summary>A floating number parameter in def holding the values given as persistent data.</summary>
  Public Function Num(ByVal def As EH_Definition, ByVal ParamArray values() As Double) As Param_Number
    Dim p As New Param_Number
    Assert.True(def.AddObject(p, False, False))
    For Each v As Double In values
      Assert.True(p.AddPersistentData(CObj(v)))
    Next
    Return p
  End Function

  ''' <summary>The component named so in the ribbon, as the component server emits it, added to def.</summary>
  Public Function Make(ByVal name As String, ByVal def As EH_Definition) As IEH_Component
    Dim hits = EH_InstanceServer.ComponentServer.ObjectProxyCache.Where(Function(p) p.Name = name AndAlso p.ExposeInUI).ToList()
    Assert.Equal(1, hits.Count)
    Dim c As IEH_Component = DirectCast(EH_InstanceServer.ComponentServer.EmitObject(hits(0).Guid), IEH_Component)
    Assert.True(def.AddObject(c, False, False))
    Return c
  End Function

  ''' <summary>The numbers a parameter holds after a solution (no dialog may have come up on the way).</summary>
  Public Function Values(ByVal p As IEH_Param) As Double()
    Assert.Empty(Dialogs)
    Return p.VolatileData.Cast(Of Object).Select(Function(g) CDbl(g.Value)).ToArray()
  End Function

  ''' <summary>
  ''' The program reports some faults in modal dialogs, which would wait for a click for ever. A
  ''' watcher answers each with Cancel and keeps its text, so the test fails instead of hanging.
  ''' </summary>
  Public ReadOnly Dialogs As List(Of String) = WatchDialogs()
  Private Function WatchDialogs() As List(Of String)
    Dim seen As New List(Of String)
    Dim t As New Threading.Thread(
      Sub()
        Do
          Threading.Thread.Sleep(300)
          For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Modal Then Continue For
            seen.Add(f.Text)
            f.BeginInvoke(Sub() f.DialogResult = DialogResult.Cancel)
          Next
        Loop
      End Sub) With {.IsBackground = True}
    t.Start()
    Return seen
  End Function

  Public Sub Solve(ByVal def As EH_Definition)
    def.NewSolution(True, EH_SolutionCause.ForceUpdate)
  End Sub

End Module
