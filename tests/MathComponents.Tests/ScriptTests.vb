Imports GH_IO
Imports GH_IO.Serialization
Imports Grasshopper.Kernel

Public Class ScriptTests

  ''' <summary>Writes the component with other script source and reads it back, as a file load does.</summary>
  Private Class WithSource
    Implements GH_ISerializable
    Public Owner As GH_ISerializable, Code As String
    Public Function Write(ByVal writer As GH_IWriter) As Boolean Implements GH_ISerializable.Write
      Owner.Write(writer)
      writer.SetString("ScriptSource", Code)
      Return True
    End Function
    Public Function Read(ByVal reader As GH_IReader) As Boolean Implements GH_ISerializable.Read
      Return Owner.Read(reader)
    End Function
  End Class

  ''' <summary>xs given: x is set to List with the double hint, as its menu does, and fed xs.</summary>
  Private Shared Function Script(ByVal name As String, ByVal code As String, Optional ByVal xs() As Object = Nothing) As IEH_Component
    Dim c = Make(name)
    If xs IsNot Nothing Then
      Dim x As Parameters.Param_ScriptVariable = c.InputParams(0)
      x.IsListParameter = True : x.TypeHint = "double"
    End If
    Dim a As New GH_Archive()
    Assert.True(a.AppendObject(New WithSource With {.Owner = c, .Code = code}, "Script"))
    Assert.True(a.ExtractObject(c, "Script"))
    Feed(c, 0, If(xs, {3.0}))
    Feed(c, 1, 4.0)
    Solve(c)
    Return c
  End Function

  <Fact> Public Sub CSharpAndVBScriptsReturnValues()
    Near({25}, Nums(Script("C#.NET Script", "A = Math.Pow((double)x, 2) + Math.Pow((double)y, 2);"), 1))
    Near({7}, Nums(Script("VB.NET Script", "A = CDbl(x) + CDbl(y)"), 1))
  End Sub

  <Fact> Public Sub CSharpListInputWithValueTypeHint()
    ' x is a List(Of Double); the source adds default(double) for a null item, which compiles.
    Near({3}, Nums(Script("C#.NET Script", "A = x.Count;", {1.5, 2.5, 4.0}), 1))
  End Sub

  <Fact> Public Sub CompileErrorIsReported()
    Dim c = Script("C#.NET Script", "A = x +;")
    Assert.Empty(Out(c, 1))
    Assert.NotEmpty(DirectCast(c, IEH_ActiveObject).RuntimeErrors)
    Assert.Contains(Out(c, 0), Function(s) s.ToString().StartsWith("Error: "))
  End Sub

  <Fact> Public Sub InputMenuAddsAVariableOnlyForATypedName()
    ' Input parameters in the component's menu: a name box beside an add button.
    Dim c = Make("VB.NET Script")
    Dim menu As New Windows.Forms.ContextMenuStrip
    Assert.True(c.AppendToInstanceMenu(menu))
    Dim inputs = menu.Items.OfType(Of Windows.Forms.ToolStripMenuItem).Single(Function(m) m.Text = "Input parameters")
    Dim manager = inputs.DropDownItems.OfType(Of Windows.Forms.ToolStripControlHost).First().Control
    Dim box = manager.Controls.Find("txtNewName", True).Single(), add = manager.Controls.Find("lblAdd", True).Single()
    Dim raise = Sub(ctl As Windows.Forms.Control, name As String, e As EventArgs) GetType(Windows.Forms.Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ctl, {e})
    Dim count = c.InputParams.Count
    ' The grey placeholder in the box is no name.
    raise(add, "OnMouseClick", New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, 0, 0, 0))
    Assert.Equal(count, c.InputParams.Count)
    raise(box, "OnGotFocus", EventArgs.Empty)
    box.Text = "z"
    raise(add, "OnMouseClick", New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, 0, 0, 0))
    Assert.Equal("z", c.InputParams.Last().NickName)
  End Sub

End Class
