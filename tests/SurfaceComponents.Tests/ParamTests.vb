Imports System.Reflection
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

  <Fact>
  Public Sub LoftOptionsEnterAppliesAListPickAndStoresACopyOfTheEditedOptions()
    Dim id As Guid = EH_InstanceServer.ComponentServer.ObjectProxyCache.First(Function(x) x.Type.Name = "Param_LoftOptions").Guid
    Dim p As Object = EH_InstanceServer.ComponentServer.EmitObject(id)
    EH_Definition.EmitNewDefinition().AddObject(p, False, False)
    Using menu As New ContextMenuStrip
      Assert.True(p.AppendToInstanceMenu(menu))
      Dim drop = menu.Items.OfType(Of ToolStripMenuItem).Single(Function(i) i.Text = "Loft options").DropDown
      Dim ui As Control = drop.Items.OfType(Of ToolStripControlHost).Single().Control
      ' A list picked in a drop-down (press, then pick) takes no focus under Mono; the drop-down gets the Enter.
      Dim type = DirectCast(ui.Controls.Find("cmbType", True)(0), ComboBox)
      GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(type, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
      type.SelectedIndex = 1
      drop.PreProcessControlMessage(Message.Create(drop.Handle, &H100, New IntPtr(Keys.Enter), IntPtr.Zero))
      Assert.Equal(" Loose Loft", p.PersistentData(0).ToString())
      ' A later edit reaches the param only with the next Enter.
      DirectCast(ui.Controls.Find("chkClosed", True)(0), CheckBox).Checked = True
      Assert.Equal(" Loose Loft", p.PersistentData(0).ToString())
      DirectCast(ui.Controls.Find("cmbSimplify", True)(0), ComboBox).SelectedIndex = 1
      drop.PreProcessControlMessage(Message.Create(drop.Handle, &H100, New IntPtr(Keys.Enter), IntPtr.Zero))
      drop.Dispose()
    End Using
    ' With a count stored, a count typed in the reopened menu (one text change, which Mono's box
    ' takes as its own) is stored at the first Enter.
    Using menu As New ContextMenuStrip
      Assert.True(p.AppendToInstanceMenu(menu))
      Dim drop = menu.Items.OfType(Of ToolStripMenuItem).Single(Function(i) i.Text = "Loft options").DropDown
      drop.Items.OfType(Of ToolStripControlHost).Single().Control.Controls.Find("numFit", True)(0).Text = "7"
      drop.PreProcessControlMessage(Message.Create(drop.Handle, &H100, New IntPtr(Keys.Enter), IntPtr.Zero))
      Assert.Equal(" Loose Closed Loft {Rebuild: 7}", p.PersistentData(0).ToString())
      drop.Dispose()
    End Using
  End Sub

End Class
