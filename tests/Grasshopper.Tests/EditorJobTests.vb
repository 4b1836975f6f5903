Imports System.IO
Imports Grasshopper.Kernel

''' <summary>What the editor's File ▸ Open takes back from a file besides the objects, and how its canvas paints them.</summary>
Public Class EditorJobTests

  <Theory, InlineData(".ghx"), InlineData(".gh")>
  Public Sub OpenRestoresViewNamedViewsAndProperties(ByVal ext As String)
    Dim def = EH_Definition.EmitNewDefinition()
    With def.Properties
      .Target = New Drawing.Point(-120, 45)
      .ZoomFactor = 0.5F
      .Description = "about"
      .CopyRight = "me"
      .Revisions.Add(New EH_DefinitionRevision With {.Description = "first"})
      .ViewList.Add(New Grasshopper.GUI.Canvas.EH_NamedView("corner", New Drawing.PointF(300, 200), 2.0F, False))
    End With

    Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "gh_ed_test_" & Guid.NewGuid().ToString("N") & ext)
    Try
      Dim save As New EH_DefinitionIOWrapper(False)
      save.Definition = def
      def.FilePath = path
      Assert.True(save.SaveToFile())
      Dim open As New EH_DefinitionIOWrapper(False)
      Assert.True(open.ReadFromFile(path))
      Dim p = open.Definition.Properties
      Assert.Equal(New Drawing.Point(-120, 45), p.Target)
      Assert.Equal(0.5F, p.ZoomFactor)
      Assert.Equal({"about", "me", "first"}, {p.Description, p.CopyRight, p.Revisions.Single().Description})
      Dim v = p.ViewList.Single()
      Assert.Equal({"corner", "2", "300", "False"}, {v.Name, v.Zoom.ToString(), v.Anchor.X.ToString(), v.IsTargetAnchor.ToString()})
    Finally
      File.Delete(path)
    End Try
  End Sub

  <Fact>
  Public Sub RestoringANamedViewAnchoredOnTheTargetPutsTheTargetThere()
    ' A named view whose anchor is the viewport target, the constructor's default, as the editor's view menu restores it.
    Dim view As New Grasshopper.GUI.Canvas.EH_NamedView("target", New Drawing.PointF(-120, 45), 0.5F)
    Using canvas As New Grasshopper.GUI.Canvas.EH_Canvas With {.Size = New Drawing.Size(200, 400)}
      view.SetToViewportSmooth(canvas)
      Assert.Equal(New Drawing.Point(-120, 45), canvas.Viewport.Target)
      Assert.Equal(0.5F, canvas.Viewport.Zoom)
      Assert.Equal(New Drawing.PointF(-120, 45), view.Anchor)
    End Using
  End Sub

  <Theory, InlineData(0.16F), InlineData(1.0F)>
  Public Sub CanvasPaintsEveryObjectInItsStateColourFarFromTheOrigin(ByVal zoom As Single)
    ' Rows of a number (normal: dark) and an Addition without inputs (warning: orange) from (3000, 3050)
    ' down the whole 200 x 400 canvas; each box is read in the lower part of its fill.
    Dim def = EH_Definition.EmitNewDefinition()
    Dim rows As New List(Of IEH_DefinitionObject())
    For y As Single = 3050.0F To 3050.0F + 340.0F / zoom Step 60.0F
      Dim row As IEH_DefinitionObject() = {Num(def, 1.0), Make("Addition", def)}
      row(0).Attributes.Pivot = New Drawing.PointF(3000.0F, y)
      row(1).Attributes.Pivot = New Drawing.PointF(3100.0F, y)
      row(0).Attributes.PerformLayout() : row(1).Attributes.PerformLayout()
      rows.Add(row)
    Next
    Solve(def)
    Grasshopper.Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition = def
    Try
      Using canvas As New Grasshopper.GUI.Canvas.EH_Canvas With {.Size = New Drawing.Size(200, 400)}
        canvas.Viewport.Zoom = zoom
        canvas.Viewport.Target = New Drawing.Point(CInt(10 - 3000 * zoom), CInt(10 - 3050 * zoom))
        Using bmp = canvas.CreatePreview()
          Dim at = Function(o As IEH_DefinitionObject, dx As Single, dy As Single)
                     Dim b = o.Attributes.Extents
                     Dim p = canvas.Viewport.ProjectPoint(New Drawing.PointF(If(dx > 0, b.Left, b.Right) + dx, b.Bottom + dy))
                     Return bmp.GetPixel(CInt(p.X), CInt(p.Y))
                   End Function
          For Each row In rows
            Dim c = at(row(0), 8, -6), w = at(row(1), -8, -10)
            Assert.True(c.R < 90 AndAlso c.G < 90 AndAlso c.B < 90, $"number at y {row(0).Attributes.Pivot.Y}: {c}")
            Assert.True(w.R > 120 AndAlso w.R > 2 * w.G AndAlso w.G > 2 * w.B, $"Addition at y {row(1).Attributes.Pivot.Y}: {w}")
          Next
        End Using
        ' The canvas's top edge with its shadow, far to the right at 5 % in a large window, paints as well.
        canvas.Size = New Drawing.Size(1400, 900)
        canvas.Viewport.Zoom = 0.05F
        canvas.Viewport.Target = New Drawing.Point(-3300, 240)
        canvas.CreatePreview().Dispose()
      End Using
    Finally
      Grasshopper.Plugin.EH_InstanceServer.DefinitionServer.ActiveDefinition = Nothing
    End Try
  End Sub

  <Fact> Public Sub HelpPageShowsItsBodyOutsideAnyComment()
    ' A comment opened before the body and never closed would hide the whole help page.
    Dim html As String = New Grasshopper.GUI.HTML.EH_HtmlFormatter(New Parameters.Param_Number, "Number", "about").HtmlFormat()
    Dim opened As Integer = html.IndexOf("<!--")
    Assert.True(opened < 0 OrElse html.IndexOf("-->", opened) > 0, html.Substring(0, 40))
  End Sub

  <Fact> Public Sub SortSelectionKeepsAnObjectWiredGripOnGripNearby()
    ' Edit > Sort Selection runs 1000 network steps. B's input grip lies on its source's output grip.
    Dim def = EH_Definition.EmitNewDefinition()
    Dim a = Num(def, 1.0), b = Num(def, 2.0)
    b.AddSource(a)
    a.Attributes.Pivot = New Drawing.PointF(100.0F, 100.0F) : a.Attributes.PerformLayout()
    b.Attributes.Pivot = a.Attributes.Pivot : b.Attributes.PerformLayout()
    b.Attributes.Pivot += New Drawing.SizeF(a.Attributes.OutputGrip.X - b.Attributes.InputGrip.X, a.Attributes.OutputGrip.Y - b.Attributes.InputGrip.Y)
    b.Attributes.PerformLayout()
    Assert.Equal(a.Attributes.OutputGrip, b.Attributes.InputGrip)
    Dim network As New Grasshopper.Kernel.Sorting.EH_Network()
    network.CreateNodeList(New List(Of IEH_DefinitionObject) From {b})
    network.CreateContext(New List(Of IEH_DefinitionObject) From {a, b})
    For i As Integer = 1 To 1000
      network.Sort(1.0F, 100.0F)
    Next
    Dim p = b.Attributes.Pivot
    Assert.True(Math.Abs(p.X - 100.0F) < 1000.0F AndAlso Math.Abs(p.Y - 100.0F) < 1000.0F, p.ToString())
  End Sub

  <Fact> Public Sub UndoRecordUndoesItsLastActionFirstAndKeepsWiresWhenASourceIsGone()
    Dim def = EH_Definition.EmitNewDefinition()
    Dim a = Num(def, 1.0), b = Num(def, 2.0), t = Num(def)
    Dim start = t.Attributes.Pivot
    Dim record As New Undo.EH_ComplexUndoRecord("Move")
    For Each x In {10.0F, 20.0F}
      record.AddAction(New Undo.EH_MoveAction(t.Attributes))
      t.Attributes.Pivot = New Drawing.PointF(x, 0)
    Next
    Assert.True(record.PerformUndo(def))
    Assert.Equal(start, t.Attributes.Pivot)
    Assert.True(record.PerformRedo(def))
    Assert.Equal(New Drawing.PointF(20, 0), t.Attributes.Pivot)

    ' The wire to a is recorded, then t is rewired to b and a is deleted.
    t.AddSource(a)
    Dim wire As New Undo.EH_ConnectionAction(t, "Wire")
    t.RemoveAllSources()
    t.AddSource(b)
    Assert.True(def.RemoveObject(a, False, False))
    Assert.Throws(Of Undo.EH_UndoException)(Function() wire.PerformUndo(def))
    Assert.Same(b, t.Sources.Single())
  End Sub

  <Fact> Public Sub ShadedPreviewOfBrepsWithoutGeometryDrawsNoFaces()
    ' A Brep parameter whose referenced objects are gone hands its preview an empty list.
    Dim bucket As New Grasshopper.Display.EH_BRepBucket(New Parameters.Param_BRep, New List(Of RMA.OpenNURBS.OnBrep))
    bucket.BeginMeshing(Nothing)
    Dim conduit As New Grasshopper.Display.EH_Conduit(EH_Definition.EmitNewDefinition()) With {.Mode = Grasshopper.Display.EH_ConduitMode.shaded}
    bucket.Draw(conduit, Grasshopper.Display.EH_ConduitChannel.faces)
  End Sub

  <Fact> Public Sub LineAnglesInTheCollectionEditorTurnTheLineAsTheyRead()
    Dim line As New Types.EH_Line(New RMA.OpenNURBS.OnLine(New RMA.OpenNURBS.On3dPoint(0, 0, 0), New RMA.OpenNURBS.On3dPoint(3, 0, 4)))
    Dim proxy = DirectCast(line.EmitProxy(), Types.EH_Line.EH_LineProxy)
    ' Writing back what was read (rounded to 4 decimals) leaves the line as it was.
    proxy.XYAngle = proxy.XYAngle
    proxy.ZAngle = proxy.ZAngle
    Assert.Equal({3.0, 0.0, 4.0}, {Math.Round(line.to.x, 3), Math.Round(line.to.y, 3), Math.Round(line.to.z, 3)})
    proxy.ZAngle = 90
    Assert.Equal(90.0, proxy.ZAngle)
  End Sub

End Class
