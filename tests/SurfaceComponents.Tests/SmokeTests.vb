Imports Grasshopper.Kernel
Imports Grasshopper.Plugin

Public Class SmokeTests
  <Fact>
  Public Sub EveryComponentSolvesWithoutInputs()
    Dim names As New List(Of String)
    For Each p As EH_ObjectProxy In EH_InstanceServer.ComponentServer.ObjectProxyCache
      ' Only component types from SurfaceComponents assemblies are counted; Solve fails on a
      ' logged exception or on a solution still running after about 30 seconds.
      If p.Type.Assembly.GetName().Name.StartsWith("SurfaceComponents") AndAlso GetType(IEH_Component).IsAssignableFrom(p.Type) Then names.Add(p.Type.Name)
    Next
    Assert.Equal(60, names.Count)
    For Each n As String In names
      Solve(n)
    Next
  End Sub
End Class
