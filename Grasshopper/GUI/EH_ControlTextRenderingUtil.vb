' Turns off compatible text rendering on a control and, recursively, on all of its descendants, by
' calling the UseCompatibleTextRendering setter through reflection.
Imports System.Reflection
Imports System.Windows.Forms.Control

Namespace GUI
  Public NotInheritable Class EH_ControlTextRenderingUtil

#Region " Private constructor "
    Private Sub New()

    End Sub
#End Region

    Public Shared Sub FixTextRenderingDefault(ByVal iControl As System.Windows.Forms.Control)
      If iControl Is Nothing Then Exit Sub
      Dim methods() As MethodInfo = iControl.GetType.GetMethods()
      For Each M As MethodInfo In methods
        ' Matching the setter by name lets controls without the property pass silently; only the
        ' first match is invoked.
        If Not M.Name.Equals("set_UseCompatibleTextRendering", StringComparison.OrdinalIgnoreCase) Then Continue For
        M.Invoke(iControl, BindingFlags.SetProperty, Nothing, New Object() {False}, Nothing)
        Exit For
      Next M
    End Sub

    Public Shared Sub FixTextRenderingDefault(ByVal iControls As System.Windows.Forms.Control.ControlCollection)
      If iControls Is Nothing Then Exit Sub
      If iControls.Count = 0 Then Exit Sub
      Dim C As Control
      ' Depth-first: each control is fixed, then its own child collection, so nesting of any depth
      ' is reached.
      For Each C In iControls
        FixTextRenderingDefault(C)
        FixTextRenderingDefault(C.Controls)
      Next
    End Sub

  End Class
End Namespace
