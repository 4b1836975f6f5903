' Draws one time-span band of the recent-files timeline: a shaded background, a vertical caption
' in a left strip of width Padding.Left, and child labels stacked inside. The span bounds decide
' which dates the band accepts through ContainsDate. ContentResize sizes the band after its labels
' have been added. All drawing happens in OnPaintBackground, and OnPaint is empty so the base
' class draws nothing on top.
Imports Grasshopper.GUI.RibbonControl

Namespace GUI.MRU
Public Class EH_MRU_SpanPanel
  Inherits System.Windows.Forms.UserControl

  Protected m_span_0 As DateTime
  Protected m_span_1 As DateTime
  Protected m_span_tag As String

  Property SpanStart() As DateTime
    Get
      Return m_span_0
    End Get
    Set(ByVal value As DateTime)
      m_span_0 = value
    End Set
  End Property
  Property SpanEnd() As DateTime
    Get
      Return m_span_1
    End Get
    Set(ByVal value As DateTime)
      m_span_1 = value
    End Set
  End Property
  Property SpanTag() As String
    Get
      Return m_span_tag
    End Get
    Set(ByVal value As String)
      m_span_tag = value
    End Set
  End Property

  ''' <summary>
  ''' Both bounds are inclusive, so a date equal to a shared boundary matches two adjacent spans,
  ''' and whichever span is tested first wins.
  ''' </summary>
  Public Function ContainsDate(ByVal iDate As DateTime) As Boolean
    If iDate < m_span_0 Then Return False
    If iDate > m_span_1 Then Return False
    Return True
  End Function

  Protected Sub RenderBackGround(ByVal g As System.Drawing.Graphics)
    ' The rectangle reaches one pixel past every edge so no border row or column stays unpainted.
    Dim rec As New System.Drawing.Rectangle(-1, -1, Me.Width + 2, Me.Height + 2)
    ' With no labels, a hatch is laid down and then covered by a gradient from opaque back colour
    ' on the left to fully transparent on the right, so the hatch shows through more toward the
    ' right edge.
    If Me.Controls.Count = 0 Then
      Dim hb As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DarkUpwardDiagonal, EH_RibbonPainter.OffsetColour(Me.BackColor, -15), Me.BackColor)
      g.FillRectangle(hb, rec)
      hb.Dispose()

      Dim gb As New Drawing2D.LinearGradientBrush(rec, Me.BackColor, System.Drawing.Color.FromArgb(0, Me.BackColor), Drawing2D.LinearGradientMode.Horizontal)
      g.FillRectangle(gb, rec)
      gb.Dispose()
    Else
      Dim sb As New SolidBrush(Me.BackColor)
      g.FillRectangle(sb, rec)
      sb.Dispose()
    End If
  End Sub
  Protected Sub RenderSpanTag(ByVal G As Graphics)

    ' The left strip is the caption area; it is first filled with the parent's back colour, so the
    ' control must have a parent when painted.
    Dim uGrip As Rectangle = New Rectangle(-1, -1, Padding.Left, Me.Height + 1)

    Dim tempSB As SolidBrush = New SolidBrush(Me.Parent.BackColor)
    G.FillRectangle(tempSB, uGrip) : tempSB.Dispose()

    If Not String.IsNullOrEmpty(Me.m_span_tag) Then
      Dim TextRect As Rectangle = New Rectangle(0, 0, Me.Height, Padding.Left)
      Dim P3 As Point = New Point(0, Me.Height)
      Dim P2 As Point = New Point(Padding.Left, Me.Height)
      Dim P1 As Point = New Point(0, 0)
      ' The matrix maps TextRect's top-left to P3, top-right to P1 and bottom-left to P2, turning
      ' a box Height wide and Padding.Left tall into the strip, so the caption reads bottom to
      ' top.
      Dim M As System.Drawing.Drawing2D.Matrix = New System.Drawing.Drawing2D.Matrix(CType(TextRect, RectangleF), New PointF() {P3, P1, P2})

      G.Transform = M
      Dim TextFormat As StringFormat = New StringFormat()
      TextFormat.Alignment = StringAlignment.Center
      TextFormat.LineAlignment = StringAlignment.Center
      TextFormat.Trimming = StringTrimming.EllipsisCharacter

      tempSB = New SolidBrush(Color.FromArgb(100, Me.ForeColor))
      G.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
      G.DrawString(m_span_tag, Me.Font, tempSB, TextRect, TextFormat)
      ' Resetting keeps the rotation from affecting the shadow drawn next.
      G.ResetTransform()
      tempSB.Dispose()
    End If

    Dim Gradi As Drawing2D.LinearGradientBrush = New Drawing2D.LinearGradientBrush(uGrip, Color.FromArgb(0, 0, 0, 0), Color.FromArgb(80, 0, 0, 0), Drawing2D.LinearGradientMode.Horizontal)
    Dim BB As Drawing2D.Blend = New Drawing2D.Blend()
    ' The shadow stays transparent over the left half, reaches 20% of its 80 alpha at three
    ' quarters and full strength at the right edge, so only the strip's inner side darkens.
    BB.Factors = New Single() {0.0F, 0.0F, 0.0F, 0.2F, 1.0F}
    BB.Positions = New Single() {0.0F, 1 / 4, 2 / 4, 3 / 4, 4 / 4}
    Gradi.Blend = BB
    G.FillRectangle(Gradi, uGrip) : Gradi.Dispose()

  End Sub

  Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
    Me.RenderBackGround(e.Graphics)
    Me.RenderSpanTag(e.Graphics)
  End Sub
  ''' <summary>
  ''' The empty override means nothing is drawn beyond the background pass.
  ''' </summary>
  Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
  End Sub


  'Resizes this control to be as large as it needs to be.
  Sub ContentResize()
    Dim target_with As Integer = 10
    Dim textSize As System.Drawing.SizeF
    Using measureGraphics As System.Drawing.Graphics = Me.CreateGraphics()
      textSize = measureGraphics.MeasureString(m_span_tag, Me.Font)
    End Using
    Dim total_height As Integer = 0

    ' The minimum is 10, or the caption length plus 10; for example, a 54-pixel caption gives 64.
    target_with = Math.Max(target_with, textSize.Width + 10)

    ' Every child must be an EH_MRU_Label, because the loop casts each control; each label lays
    ' itself out before its height is added.
    For Each FC As EH_MRU_Label In Me.Controls
      FC.SolveLayout()
      total_height += FC.Height
    Next

    ' Height takes the larger of the caption length and the labels' total, so the rotated caption
    ' fits even in a span with no labels.
    Me.Height = Math.Max(target_with, total_height) + Padding.Vertical
  End Sub
End Class
End Namespace
