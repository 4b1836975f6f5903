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

End Class
