Imports System.IO
Imports System.Windows.Forms
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Specialized
Imports Grasshopper.Plugin

''' <summary>The special objects (slider, panel, toggle, swatch, graph mapper) and the legacy file reader.</summary>
Public Class SpecialObjectTests

  Private Shared Function Add(Of T As {IEH_DefinitionObject, New})(ByVal def As EH_Definition) As T
    Dim o As New T
    o.CreateStandAloneAttributes()
    Assert.True(def.AddObject(o, False, False))
    Return o
  End Function

  Private Shared Function HasPicker(ByVal items As ToolStripItemCollection) As Boolean
    For Each it As ToolStripItem In items
      If TypeOf it Is ToolStripControlHost AndAlso TypeOf DirectCast(it, ToolStripControlHost).Control Is Grasshopper.GUI.Colours.EH_ColourPicker Then Return True
      If TypeOf it Is ToolStripMenuItem AndAlso HasPicker(DirectCast(it, ToolStripMenuItem).DropDownItems) Then Return True
    Next
    Return False
  End Function

  <Fact> Public Sub ColourMenusOpenWithTheirPicker()
    ' The swatch, the colour parameter and the bar graph put a colour picker in their menus.
    Dim def = EH_Definition.EmitNewDefinition()
    Dim sw = Add(Of EH_ColourSwatch)(def)
    sw.SwatchColour = Drawing.Color.FromArgb(10, 20, 30)
    For Each o As IEH_DefinitionObject In {sw, Add(Of Param_Colour)(def), Add(Of EH_BarGraph)(def)}
      Dim menu As New ContextMenuStrip
      Assert.True(o.AppendToInstanceMenu(menu))
      Assert.True(HasPicker(menu.Items), o.Name)
    Next
    Dim picker As New Grasshopper.GUI.Colours.EH_ColourPicker
    picker.SetColour(sw.SwatchColour, True)
    Assert.Equal(sw.SwatchColour.ToArgb(), picker.Colour.ToArgb())
    ' A press on the original swatch brings that colour back, also when the mouse moves a little before it is released.
    Dim mp As New MousePicker With {.FieldOffsetX = 10, .FieldOffsetY = 10, .FieldSize = 100}
    mp.SetColour(sw.SwatchColour, True)
    mp.SetColour(Drawing.Color.FromArgb(200, 100, 250), False)
    mp.PressOnTheOriginalSwatchAndMove()
    Assert.Equal(sw.SwatchColour.ToArgb(), mp.Colour.ToArgb())
  End Sub

  Private Class MousePicker
    Inherits Grasshopper.GUI.Colours.EH_ColourPicker
    Public Sub PressOnTheOriginalSwatchAndMove()
      Dim at As Drawing.Point = OriginalColourField.Location + New Drawing.Size(5, 5)
      OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, at.X, at.Y, 0))
      OnMouseMove(New MouseEventArgs(MouseButtons.Left, 0, at.X + 2, at.Y + 1, 0))
      OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, at.X + 2, at.Y + 1, 0))
    End Sub
  End Class

  <Fact> Public Sub ShaderCollectionOfAnRdkShaderOpensItsManager()
    ' Without the RDK (no kernel32 under Mono) the linked shader keeps its values, and the manager opens.
    Dim p = Add(Of Param_OGLShader)(EH_Definition.EmitNewDefinition())
    Dim s As New Grasshopper.Kernel.Types.EH_OGLShader(Drawing.Color.Red) With {.RDK_ID = Guid.NewGuid()}
    Assert.True(p.AddPersistentData(s))
    Dim menu As New ContextMenuStrip
    Assert.True(p.AppendToInstanceMenu(menu))
    menu.Items.OfType(Of ToolStripMenuItem).Single(Function(i) i.Text = "Manage Shader collection").PerformClick()
    Assert.True(Harness.Dialogs.Remove("Shader value manager"))
  End Sub

  <Fact> Public Sub BarGraphCountBoxTakesKeysAndCancelRestoresTheCount()
    ' A menu item with a shortcut elsewhere is what a key in a hosted control trips over under Mono.
    Using strip As New MenuStrip, menu As New ContextMenuStrip
      strip.Items.Add(New ToolStripMenuItem("Save") With {.ShortcutKeys = Keys.Control Or Keys.S})
      Dim bg = Add(Of EH_BarGraph)(EH_Definition.EmitNewDefinition())
      Assert.True(bg.AppendToInstanceMenu(menu))
      Dim bars = menu.Items.OfType(Of ToolStripMenuItem).Single(Function(i) i.Text = "Bars").DropDown
      Dim count = DirectCast(bars.Items.OfType(Of ToolStripControlHost).Single().Control, NumericUpDown)
      Dim cancel = bars.Items.OfType(Of ToolStripMenuItem).Single(Function(i) i.Text = "Cancel changes")
      bars.CreateControl()
      bars.PerformLayout()

      Dim box As Control = count.Controls.OfType(Of TextBox).Single()
      Dim key = Message.Create(box.Handle, &H100, New IntPtr(Keys.End), IntPtr.Zero)
      Assert.Equal(PreProcessControlState.MessageNeeded, box.PreProcessControlMessage(key))

      ' The spin buttons change the count without focus; the edit enables Cancel, which puts it back.
      Dim before As Integer = bg.BarCount
      Assert.False(cancel.Enabled)
      count.Value = before + 2
      Assert.Equal(before + 2, bg.BarCount)
      Assert.True(cancel.Enabled)
      cancel.PerformClick()
      Assert.Equal(before, bg.BarCount)
      ' Escape, which Mono hands to the drop-down and not to the control, cancels as well.
      count.Value = before + 1
      bars.PreProcessControlMessage(Message.Create(bars.Handle, &H100, New IntPtr(Keys.Escape), IntPtr.Zero))
      Assert.Equal(before, bg.BarCount)
      bars.Dispose()
    End Using
  End Sub

  <Fact> Public Sub BarGraphCountBoxTypedCountIsTakenAtCommitAndNotLeftAfterCancel()
    ' Mono's number box parses typed text only after KeyDown or once it loses the focus, which
    ' stays in the hidden menu: Commit and Cancel have it read first.
    Using menu As New ContextMenuStrip
      Dim bg = Add(Of EH_BarGraph)(EH_Definition.EmitNewDefinition())
      Assert.True(bg.AppendToInstanceMenu(menu))
      Dim bars = menu.Items.OfType(Of ToolStripMenuItem).Single(Function(i) i.Text = "Bars").DropDown
      Dim count = DirectCast(bars.Items.OfType(Of ToolStripControlHost).Single().Control, NumericUpDown)
      Dim box As Control = count.Controls.OfType(Of TextBox).Single()
      Dim before As Integer = bg.BarCount
      box.Text = CStr(before + 2)
      bars.Items.OfType(Of ToolStripMenuItem).Single(Function(i) i.Text = "Commit changes").PerformClick()
      Assert.Equal(before + 2, bg.BarCount)
      ' Typed (emptied, then 3), then cancelled: the count the menu opened with comes back, and
      ' stays once the box reads its text as it does on losing the focus.
      box.Text = ""
      box.Text = "3"
      bars.Items.OfType(Of ToolStripMenuItem).Single(Function(i) i.Text = "Cancel changes").PerformClick()
      Dim read As Decimal = count.Value
      Assert.Equal(before, bg.BarCount)
      bars.Dispose()
    End Using
  End Sub

  <Fact> Public Sub BarGraphOfOnlyNaNValuesHasNoBars()
    Dim def = EH_Definition.EmitNewDefinition()
    Dim bg = Add(Of EH_BarGraph)(def)
    bg.AddSource(Harness.Num(def, Double.NaN, Double.NaN))
    Harness.Solve(def)
    Assert.Equal(2, bg.VolatileDataCount)
    Assert.Null(bg.Bars)
    Assert.Equal(-1, bg.MaxBarIndex)
  End Sub

  <Fact> Public Sub GraphMapperMapsThroughItsGraphAndTheEditorOpens()
    Dim def = EH_Definition.EmitNewDefinition()
    Dim n = Harness.Num(def, 0.25, 0.5, 1.0)
    Dim gm = Add(Of EH_GraphMapper)(def)
    gm.AddSource(n)
    Dim proxy = EH_InstanceServer.ComponentServer.GraphProxyCache.Single(Function(p) p.Name = "Parabola")
    gm.Graph = EH_InstanceServer.ComponentServer.EmitGraph(proxy.GUID)
    gm.Graph.PrepareForUse()
    Harness.Solve(def)
    Assert.Equal({0.25, 0.0, 1.0}, Harness.Values(gm))

    ' The editor works on a copy of the container (its numeric boxes need their embedded images).
    Using ed As New Grasshopper.GUI.EH_GraphEditor
      ed.SetGraph(gm.Container)
      Assert.Equal(0.25, ed.Graph.ValueAt(0.25), 6)
    End Using
  End Sub

  <Fact> Public Sub DockBarRowsFollowTheSliderAndToggleBothWays()
    ' The dock bar's rows show what the canvas objects hold after each change on either side,
    ' with the slider's type: an integer slider shows and takes whole numbers.
    Dim def = EH_Definition.EmitNewDefinition()
    Dim sl = Add(Of EH_NumberSlider)(def)
    sl.MaxValue = 20 : sl.SliderType = EH_NumberSlider.EH_NumberSliderType.Integers : sl.SliderValue = 14
    Dim tg = Add(Of EH_BooleanSwitch)(def)
    Dim rowSlider As New Grasshopper.GUI.EH_RemoteSliderControl
    rowSlider.RegisterTarget(sl)
    Dim rowSwitch As New Grasshopper.GUI.EH_RemoteSwitchControl
    rowSwitch.RegisterTarget(tg)
    Dim remote = rowSlider.Controls.OfType(Of Grasshopper.GUI.EH_Slider)().Single()
    Dim check = rowSwitch.Controls.OfType(Of CheckBox)().Single()
    Assert.Equal("14", remote.Value.ToString(remote.NumericFormat))

    ' On the canvas: a press at the end of the slider's rail, a double-click on the toggle.
    sl.Attributes.PerformLayout()
    Dim rail = DirectCast(sl.Attributes, EH_NumberSliderAttributes).RailBox
    Dim vp As New Grasshopper.GUI.Canvas.EH_Viewport(Drawing.Point.Empty)
    Dim press As New Grasshopper.GUI.EH_CanvasMouseEvent(vp, New MouseEventArgs(MouseButtons.Left, 1, CInt(rail.Right), CInt(rail.Top + rail.Height / 2), 0))
    sl.RespondToMouseDown(Nothing, press) : sl.RespondToMouseUp(Nothing, press)
    tg.RespondToMouseDoubleClick(Nothing, New Grasshopper.GUI.EH_CanvasMouseEvent(vp, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)))
    Assert.Equal(20.0, remote.Value)
    Assert.True(check.Checked)

    ' In the dock bar: a drag that ends between two integers, and one click on the check box.
    remote.Value = 7.6 : remote.OnValueChanged()
    check.Checked = False
    Assert.Equal({8.0, 8.0}, {sl.SliderValue, remote.Value})
    Assert.False(tg.SwitchValue)
  End Sub

  <Fact> Public Sub LegacyWrmFileReadsBackObjectsWiresAndValues()
    Dim def = EH_Definition.EmitNewDefinition()
    Dim sl = Add(Of EH_NumberSlider)(def)
    sl.MaxValue = 10 : sl.Digits = 1 : sl.SliderValue = 3.14
    Dim pan = Add(Of EH_Panel)(def)
    pan.AddSource(sl)
    Dim note = Add(Of EH_Panel)(def)
    note.UserText = "note"
    Dim tg = Add(Of EH_BooleanSwitch)(def)
    tg.SwitchValue = True

    Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "gh_obj_test_" & Guid.NewGuid().ToString("N") & ".wrm")
    Try
#Disable Warning BC40000 ' EH_Archive is the obsolete legacy format, written here only to be read back.
      Dim arch As New Grasshopper.Archive.EH_Archive
      arch.CreateNewRoot(True)
      Assert.True(def.Write_WRM(arch.Root))
      Assert.Empty(arch.Messages)
      Assert.Equal(Grasshopper.Archive.EH_ArchiveFileIOResult.Success, arch.WriteToFile(path))
#Enable Warning BC40000

      Dim open As New EH_DefinitionIOWrapper(False)
      Assert.True(open.ReadFromFile(path))
      Dim back = open.Definition
      Assert.Equal(4, back.ObjectCount)
      back.NewSolution(True, EH_SolutionCause.ForceUpdate)
      Dim pan2 As EH_Panel = back.FindObject(pan.InstanceGuid, True)
      Assert.Equal("3.1", pan2.VolatileData.Cast(Of Object).Single().ToString())
      Assert.Equal("note", DirectCast(back.FindObject(note.InstanceGuid, True), EH_Panel).UserText)
      Assert.True(DirectCast(back.FindObject(tg.InstanceGuid, True), EH_BooleanSwitch).SwitchValue)
    Finally
      File.Delete(path)
    End Try
  End Sub

  <Fact> Public Sub PanelWithoutStreamItemsReadsWithoutMessages()
    ' Panels stored before streaming came in have no StreamContents and StreamDestination items.
    Dim note = Add(Of EH_Panel)(EH_Definition.EmitNewDefinition())
    note.UserText = "note"
    Dim arch As New GH_IO.Serialization.GH_Archive
    Assert.True(arch.AppendObject(note, "Panel"))
    Dim xml As New Xml.XmlDocument
    xml.LoadXml(arch.Serialize_Xml())
    For Each item As Xml.XmlNode In xml.SelectNodes("//item[@name='StreamContents' or @name='StreamDestination']").Cast(Of Xml.XmlNode).ToList()
      item.ParentNode.RemoveChild(item)
    Next
    Dim old As New GH_IO.Serialization.GH_Archive
    Assert.True(old.Deserialize_Xml(xml.OuterXml))
    Dim back As New EH_Panel
    back.CreateStandAloneAttributes()
    Assert.True(old.ExtractObject(back, "Panel"))
    ' Opening a file offers warnings and errors to the user, not information.
    Assert.Equal(0, old.MessageCount(False, True, True))
    Assert.Equal("note", back.UserText)
  End Sub

End Class
