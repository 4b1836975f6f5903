Imports System.Drawing
Imports Grasshopper.GUI.Canvas

Namespace Kernel.Specialized

  Partial Public Class EH_PanelAttributes

    Protected m_Owner As EH_Panel

    ''' <summary>
    ''' Grip of the scrollbar in canvas coordinates; empty when all rows fit in the panel. The panel
    ''' reads it to start a scroll drag.
    ''' </summary>
    Friend m_scroll_grip As Rectangle = Rectangle.Empty

    ''' <summary>
    ''' Draws the scrollbar in the right-hand column of the object box when the rows are higher
    ''' than the box. The grip is as high as the visible part of the rows (at least 10 px) and its
    ''' position follows the panel's ScrollRatio.
    ''' </summary>
    Protected Sub RenderScrollBar(ByVal iCanvas As EH_Canvas)
      m_scroll_grip = Rectangle.Empty
      If (render_items Is Nothing) Then Return

      Dim window_height As Integer = CInt(m_ObjectBox.Height)
      Dim canvas_height As Integer = render_items.m_region.Height
      If (canvas_height <= window_height) OrElse (window_height <= 0) Then Return

      Dim grip_height As Integer = Math.Max(10, CInt(window_height * (window_height / CDbl(canvas_height))))
      Dim grip_top As Integer = CInt(m_ObjectBox.Top + m_Owner.ScrollRatio * (window_height - grip_height))
      m_scroll_grip = New Rectangle(CInt(m_ObjectBox.Right) - m_scrollbar_width, grip_top, m_scrollbar_width, grip_height)

      Dim rail As New Rectangle(CInt(m_ObjectBox.Right) - m_scrollbar_width, CInt(m_ObjectBox.Top), m_scrollbar_width, window_height)
      Dim rail_brush As New SolidBrush(Color.FromArgb(30, Color.Black))
      iCanvas.Graphics.FillRectangle(rail_brush, rail)
      rail_brush.Dispose()

      Dim grip As Rectangle = m_scroll_grip
      grip.Inflate(-2, -1)
      Dim grip_brush As New SolidBrush(Color.FromArgb(120, Color.Black))
      iCanvas.Graphics.FillRectangle(grip_brush, grip)
      grip_brush.Dispose()
    End Sub

  End Class

End Namespace
