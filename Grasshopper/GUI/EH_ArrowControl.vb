' Draws a cross of two double-headed arrows, one horizontal and one vertical through the control's
' centre, in the fore colour on the back colour. All drawing happens in OnPaintBackground, while
' OnPaint is overridden to do nothing. Any resize forces a full repaint, because the arrow
' geometry depends on the current width and height.
Namespace GUI
Public Class EH_ArrowControl
    Protected Shared m_LineCapScale As Single = 0.5
    ''' <summary>
    ''' Evaluates to CInt(12 * 0.5) = 6. This is the distance in pixels that each line is pulled
    ''' back from the control edge so the arrow heads are not clipped.
    ''' </summary>
    Protected Shared m_LineCapSize As Int32 = CInt(12 * m_LineCapScale)
    Protected Function ArrowLineCap() As Drawing2D.CustomLineCap
        Dim gp As New Drawing2D.GraphicsPath
        With gp
            ' Traces a closed diamond-like head from the points (0,0), (-1,0), (0,1.5) and (1,0)
            ' at the 0.5 scale. It is used as a fill path, so the cap is solid.
            .AddLines(New PointF() _
              {New PointF(0, 0), _
               New PointF(-2 * m_LineCapScale, 0), _
               New PointF(0, 3 * m_LineCapScale), _
               New PointF(2 * m_LineCapScale, 0), _
               New PointF(0, 0)})
            .CloseAllFigures()
        End With
        Dim cp As New Drawing2D.CustomLineCap(Nothing, gp, Drawing2D.LineCap.ArrowAnchor)
        cp.SetStrokeCaps(Drawing2D.LineCap.Flat, Drawing2D.LineCap.Flat)
        gp.Dispose()
        Return cp
    End Function
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)

        e.Graphics.Clear(Me.BackColor)
        Dim pn As New Pen(Me.ForeColor, 3)
        pn.StartCap = Drawing2D.LineCap.Custom
        pn.EndCap = Drawing2D.LineCap.Custom
        Dim cap As Drawing2D.CustomLineCap = ArrowLineCap()
        pn.CustomEndCap = cap
        pn.CustomStartCap = cap
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

        Dim x0 As Int32 = 0
        Dim y0 As Int32 = 0
        Dim x1 As Int32 = Me.Width
        Dim y1 As Int32 = Me.Height
        Dim mx As Int32 = CInt(0.5 * Me.Width)
        Dim my As Int32 = CInt(0.5 * Me.Height)
        ' Example: a 100x60 control gives a horizontal line from (6,30) to (94,30) and a vertical
        ' line from (50,6) to (50,54).
        e.Graphics.DrawLine(pn, x0 + m_LineCapSize, my, x1 - m_LineCapSize, my)
        e.Graphics.DrawLine(pn, mx, y0 + m_LineCapSize, mx, y1 - m_LineCapSize)

        pn.Dispose()
        cap.Dispose()

    End Sub
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
    End Sub
    Private Sub EH_ArrowControl_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged

        Me.Refresh()

    End Sub
End Class
End Namespace
