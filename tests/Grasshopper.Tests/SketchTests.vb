Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Specialized
Imports RMA.OpenNURBS

''' <summary>A sketch drawn on the canvas as View ▸ Sketch makes it, and the box Zoom Extents / Focus frame.</summary>
Public Class SketchTests

  <Fact> Public Sub ZoomExtentsBoxTakesInTheSketch()
    Dim def = EH_Definition.EmitNewDefinition()
    Dim p = Num(def, 1)
    p.Attributes.Pivot = New Drawing.PointF(400, 300)
    Dim stroke As New OnPolyline
    stroke.Append(500, 320, 0) : stroke.Append(600, 380, 0)
    Dim sketch As New EH_Markup
    sketch.AddMark(stroke)
    sketch.CreateStandAloneAttributes()
    sketch.UpdateAttributeData()
    Assert.True(def.AddObject(sketch, False, False))

    Dim box = def.BoundingBox(False)
    Assert.Equal({p.Attributes.ObjectBox.Left, 600.0F, 380.0F}, {box.Left, box.Right, box.Bottom})
    Assert.True(box.Left > 300)
  End Sub

  <Fact> Public Sub SketchReadOverAnotherTakesItsBoxAndIsNoActiveObject()
    Dim def = EH_Definition.EmitNewDefinition()
    Dim a As New EH_Markup, b As New EH_Markup
    For Each s In {a, b}
      Dim stroke As New OnPolyline
      stroke.Append(If(s Is a, 0, 100), 0, 0) : stroke.Append(If(s Is a, 10, 110), 5, 0)
      s.AddMark(stroke)
      s.CreateStandAloneAttributes()
      Assert.True(def.AddObject(s, False, False))
    Next
    Assert.Equal(10.0, a.Boundingbox.m_max.x)
    ' Reading b's archive into a, as an undo does, gives a b's strokes and box.
    Dim arch As New GH_IO.Serialization.GH_Archive
    Assert.True(arch.AppendObject(b, "Sketch"))
    Assert.True(arch.ExtractObject(a, "Sketch"))
    Assert.Equal(110.0, a.Boundingbox.m_max.x)
    Assert.Equal(New IEH_DefinitionObject() {a, b}, def.InactiveObjects())
  End Sub

End Class
