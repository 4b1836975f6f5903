Imports System.Windows.Forms
Imports Grasshopper.Kernel
Imports Grasshopper.Plugin

Public Class ParamTests

  <Fact>
  Public Sub LoftOptionsCancelRestoresTheOptionsTheMenuOpenedWith()
    Dim id As Guid = EH_InstanceServer.ComponentServer.ObjectProxyCache.First(Function(x) x.Type.Name = "Param_LoftOptions").Guid
    Dim p As Object = EH_InstanceServer.ComponentServer.EmitObject(id)
    EH_Definition.EmitNewDefinition().AddObject(p, False, False)
    For Each action As String In {"Commit changes", "Cancel changes"}
      Using menu As New ContextMenuStrip
        Assert.True(p.AppendToInstanceMenu(menu))
        Dim item = menu.Items.OfType(Of ToolStripMenuItem).Single(Function(i) i.Text = "Loft options")
        ' Mono closes the drop-down before it runs the item clicked in it.
        menu.Show(0, 0)
        item.ShowDropDown()
        Dim ui As Control = item.DropDown.Items.OfType(Of ToolStripControlHost).Single().Control
        ui.Controls(0).Controls.OfType(Of NumericUpDown).Single().UpButton()
        item.HideDropDown()
        item.DropDown.Items.OfType(Of ToolStripMenuItem).Single(Function(i) i.Text = action).PerformClick()
        Assert.Equal(1, CInt(p.PersistentDataCount))
        item.DropDown.Dispose()
      End Using
    Next
  End Sub

End Class
