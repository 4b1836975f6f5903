Imports System.Drawing
Imports System.Windows.Forms
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.Plugin

Namespace GUI.RibbonControl

  ''' <summary>
  ''' A named group of component icons on a ribbon tab (one per subcategory). Icons fill the
  ''' panel column by column; a panel that has to shrink shows fewer columns.
  ''' Clicking an icon arms the active canvas to place that component; dragging it onto the canvas
  ''' drops it there.
  ''' </summary>
  Public Class EH_RibbonPanel
    Inherits EH_RibbonControlLayout
    Implements IEH_RibbonInteractiveObject
    Implements IComparable(Of EH_RibbonPanel)

    ''' <summary>
    ''' Icons are 24 px, drawn inside 26 px cells with 1 px on each side; the cell matches RowHeight
    ''' of EH_RibbonControl.
    ''' </summary>
    Protected Const ItemSize As Integer = 24
    Protected Const Cell As Integer = 26
    ''' <summary>
    ''' The name is drawn in a strip of this height along the bottom of the panel.
    ''' </summary>
    Protected Const LabelHeight As Integer = 16

    Protected m_owner As EH_RibbonTab
    Protected m_name As String = String.Empty
    Protected m_items As New List(Of EH_RibbonItem)
    ''' <summary>
    ''' Columns shown; MaximumWidth sets it from the item count, Shrink lowers it, and PerformLayout
    ''' hides items in columns beyond it.
    ''' </summary>
    Protected m_columns As Integer = 1
    ''' <summary>
    ''' Icon under the mouse, drawn with a frame by RenderPanel.
    ''' </summary>
    Protected m_hover As EH_RibbonItem
    ''' <summary>
    ''' Icon pressed with the left button, and where, so MouseMove can tell a drag from a click.
    ''' </summary>
    Protected m_down As EH_RibbonItem
    Protected m_downpoint As Point

    Public Sub New()
      Padding = New Padding(3, 3, 3, 0)
      Margin = New Padding(1, 0, 1, 0)
    End Sub

#Region "Properties"
    Public Property Name() As String
      Get
        Return m_name
      End Get
      Set(ByVal value As String)
        ' Nothing is stored as an empty string, so comparing and measuring always have text.
        If value Is Nothing Then value = String.Empty
        m_name = value
      End Set
    End Property
    Public Property Owner() As EH_RibbonTab
      Get
        Return m_owner
      End Get
      Set(ByVal value As EH_RibbonTab)
        m_owner = value
      End Set
    End Property
    Public ReadOnly Property Items() As List(Of EH_RibbonItem)
      Get
        Return m_items
      End Get
    End Property
#End Region

#Region "Items"
    Public Function AddItem(ByVal item As EH_RibbonItem) As Boolean
      If item Is Nothing Then Return False
      ' Duplicates are refused and reported with False.
      If m_items.Contains(item) Then Return False
      m_items.Add(item)
      Return True
    End Function
    Public Sub Sort()
      ' Items order by their object proxies, through EH_RibbonItem.CompareTo.
      m_items.Sort()
    End Sub
    ''' <summary>
    ''' The panel named after its tab (the default panel) comes first, the others by name.
    ''' </summary>
    Public Function CompareTo(ByVal other As EH_RibbonPanel) As Integer Implements IComparable(Of EH_RibbonPanel).CompareTo
      ' Both names are checked against this panel's tab name. Example: on tab Params, panel Params
      ' sorts before Geometry. Without an owner the names just compare case-insensitively.
      If m_owner IsNot Nothing Then
        Dim a As Boolean = (m_name = m_owner.Name)
        Dim b As Boolean = (other.m_name = m_owner.Name)
        If a AndAlso Not b Then Return -1
        If b AndAlso Not a Then Return 1
      End If
      Return String.Compare(m_name, other.m_name, StringComparison.OrdinalIgnoreCase)
    End Function
#End Region

#Region "Layout"
    Protected Function RowCount(ByVal height As Integer) As Integer
      ' Example: with this panel's zero vertical margin, top padding 3 and label 16, height 95
      ' leaves 76 px, so 76 \ 26 = 2 rows; at least 1 row is always returned.
      Dim h As Integer = height - Margin.Vertical - Padding.Vertical - LabelHeight
      Return Math.Max(1, h \ Cell)
    End Function
    Protected Function WidthForColumns(ByVal columns As Integer) As Integer
      Dim w As Integer = columns * Cell
      Dim label As Integer = TextRenderer.MeasureText(m_name, Control.DefaultFont).Width
      ' Example: 3 columns need 78 px; if the name measures 90 px the panel is 90 + 6 + 2 = 98
      ' wide.
      Return Math.Max(w, label) + Padding.Horizontal + Margin.Horizontal
    End Function

    ''' <summary>
    ''' Width needed to show every icon at the given panel height.
    ''' </summary>
    Public Function MaximumWidth(ByVal height As Integer) As Integer
      Dim rows As Integer = RowCount(height)
      ' Dividing two Integers with / yields a Double, so Ceiling rounds up: 7 items over 2 rows
      ' need 4 columns. An empty panel still keeps 1 column.
      m_columns = Math.Max(1, CInt(Math.Ceiling(m_items.Count / rows)))
      Return WidthForColumns(m_columns)
    End Function
    ''' <summary>
    ''' Drops one column of icons. False when only one column is left.
    ''' </summary>
    Public Function Shrink() As Boolean
      ' Only the width of Region changes here; item placement waits for the next PerformLayout.
      If m_columns <= 1 Then Return False
      m_columns -= 1
      Region.Width = WidthForColumns(m_columns)
      Return True
    End Function

    Public Overrides Sub PerformLayout()
      Dim content As Rectangle = ClientRegion
      Dim rows As Integer = RowCount(Region.Height)
      For i As Integer = 0 To m_items.Count - 1
        ' Items fill column by column: with 2 rows, item 5 lands in column 2, row 1. Items past
        ' m_columns still get a region but are hidden, so ItemAt and Render skip them.
        Dim col As Integer = i \ rows
        Dim row As Integer = i Mod rows
        m_items(i).Visible = (col < m_columns)
        ' The 1 px offset centres the 24 px icon in its 26 px cell.
        m_items(i).Region = New Rectangle(content.X + col * Cell + 1, content.Y + row * Cell + 1, ItemSize, ItemSize)
      Next
    End Sub

    Protected Function ItemAt(ByVal pt As Point) As EH_RibbonItem
      If Not Visible Then Return Nothing
      If Not Contains(pt) Then Return Nothing
      For Each item As EH_RibbonItem In m_items
        If item.Visible AndAlso item.Region.Contains(pt) Then Return item
      Next
      Return Nothing
    End Function
#End Region

#Region "Interactions"
    Public Function DisplayTooltip(ByVal sender As EH_RibbonControl, ByVal e As EH_RibbonMouseEventArgs) As Boolean
      Dim item As EH_RibbonItem = ItemAt(e.Location)
      If item Is Nothing Then Return False
      ' Same owner and same proxy as the shown tooltip: it is only moved with the cursor, not
      ' rebuilt.
      If EH_Tooltip.IsOwner(sender) AndAlso EH_Tooltip.IsTag(item.Proxy) Then
        EH_Tooltip.Adjust()
        Return True
      End If
      EH_Tooltip.Clear()
      ' Clear resets the tag, so Tag is set after the new data; the next call over this icon then
      ' takes the branch above.
      EH_Tooltip.SetToolTipData(sender, item.Proxy.Name, item.Proxy.Description, Nothing, item.Proxy.Icon, Nothing)
      EH_Tooltip.Tag = item.Proxy
      Return True
    End Function

    Public Function MouseClick(ByVal sender As EH_RibbonControl, ByVal e As EH_RibbonMouseEventArgs) As EH_RibbonMouseEvent
      If e.Button <> MouseButtons.Left Then Return EH_RibbonMouseEvent.Ignored
      Dim item As EH_RibbonItem = ItemAt(e.Location)
      If item Is Nothing Then Return EH_RibbonMouseEvent.Ignored

      ' A click arms the active canvas: the next click on the canvas places the component.
      Dim canvas As EH_Canvas = EH_InstanceServer.ActiveCanvas
      ' With no canvas the click is still consumed, but nothing is armed.
      If canvas Is Nothing Then Return EH_RibbonMouseEvent.Handled
      ' Select moves focus to the canvas so the following click goes there.
      canvas.ActiveInteraction = New EH_Canvas.EH_DumpInteraction(canvas, item.Proxy.Guid)
      canvas.Select()
      Return EH_RibbonMouseEvent.Handled
    End Function
    Public Function MouseDoubleClick(ByVal sender As EH_RibbonControl, ByVal e As EH_RibbonMouseEventArgs) As EH_RibbonMouseEvent
      ' Double-clicks over an icon are consumed without any further action.
      If ItemAt(e.Location) Is Nothing Then Return EH_RibbonMouseEvent.Ignored
      Return EH_RibbonMouseEvent.Handled
    End Function
    Public Function MouseDown(ByVal sender As EH_RibbonControl, ByVal e As EH_RibbonMouseEventArgs) As EH_RibbonMouseEvent
      ' Cleared on every press, so a non-left press or a press off the icons drops an earlier
      ' pending drag.
      m_down = Nothing
      If e.Button <> MouseButtons.Left Then Return EH_RibbonMouseEvent.Ignored
      Dim item As EH_RibbonItem = ItemAt(e.Location)
      If item Is Nothing Then Return EH_RibbonMouseEvent.Ignored
      m_down = item
      m_downpoint = e.Location
      ' Claims the mouse as the ribbon's active object until MouseUp releases it.
      e.NewActiveObject(Me)
      Return EH_RibbonMouseEvent.Handled
    End Function
    Public Function MouseMove(ByVal sender As EH_RibbonControl, ByVal e As EH_RibbonMouseEventArgs) As EH_RibbonMouseEvent
      If m_down IsNot Nothing AndAlso e.Button = MouseButtons.Left Then
        Dim dx As Integer = e.X - m_downpoint.X
        Dim dy As Integer = e.Y - m_downpoint.Y
        ' A drag starts once the cursor is more than 5 px from the press: dx 3, dy 4 gives 25 and
        ' does not start; dx 4, dy 4 gives 32 and does.
        If dx * dx + dy * dy > 25 Then
          ' Dragging an icon: the canvas takes the drop (the proxy's Guid as text) and places the
          ' component where it lands.
          Dim item As EH_RibbonItem = m_down
          ' Cleared before DoDragDrop, which blocks until the drop ends, so later moves do not
          ' start a second drag.
          m_down = Nothing
          Dim canvas As EH_Canvas = EH_InstanceServer.ActiveCanvas
          ' Drops a placement armed by an earlier click, so the drop is the only placement.
          If canvas IsNot Nothing AndAlso TypeOf canvas.ActiveInteraction Is EH_Canvas.EH_DumpInteraction Then
            canvas.ActiveInteraction = Nothing
          End If
          sender.DoDragDrop(String.Format("{0}", item.Proxy.Guid), DragDropEffects.Copy)
          Return EH_RibbonMouseEvent.Handled_Redraw
        End If
        ' Small moves while pressed are consumed without changing the hover.
        Return EH_RibbonMouseEvent.Handled
      End If

      Dim hover As EH_RibbonItem = ItemAt(e.Location)
      ' An unchanged hover needs no redraw; Ignored is returned only when no icon is under the
      ' mouse.
      If hover Is m_hover Then
        If hover Is Nothing Then Return EH_RibbonMouseEvent.Ignored
        Return EH_RibbonMouseEvent.Handled
      End If
      m_hover = hover
      ' Entering, leaving or changing icons all redraw, so the frame follows the mouse.
      Return EH_RibbonMouseEvent.Handled_Redraw
    End Function
    Public Function MouseUp(ByVal sender As EH_RibbonControl, ByVal e As EH_RibbonMouseEventArgs) As EH_RibbonMouseEvent
      ' Only a press that began on one of this panel's icons is ended here; it releases the active
      ' object claimed in MouseDown.
      If m_down Is Nothing Then Return EH_RibbonMouseEvent.Ignored
      m_down = Nothing
      e.ReleaseActiveObject(Me)
      Return EH_RibbonMouseEvent.Handled
    End Function
    ''' <summary>
    ''' Forgets the hovered icon (the mouse left the ribbon).
    ''' </summary>
    Public Sub ClearHover()
      m_hover = Nothing
    End Sub
#End Region

#Region "Painting"
    Public Sub RenderPanel(ByVal g As Graphics)
      If Not Visible Then Return
      Dim content As Rectangle = ContentRegion
      If content.Width <= 0 OrElse content.Height <= 0 Then Return

      Using pen As New Pen(Color.FromArgb(60, SystemColors.WindowText))
        ' A faint separator along the right edge of the content, inset 4 px at the top and bottom.
        g.DrawLine(pen, content.Right, content.Top + 4, content.Right, content.Bottom - 4)
      End Using
      Dim label As New Rectangle(content.X, content.Bottom - LabelHeight, content.Width, LabelHeight)
      g.DrawString(m_name, Control.DefaultFont, SystemBrushes.ControlDarkDark, label, EH_RibbonPainter.Format_Center)

      For Each item As EH_RibbonItem In m_items
        ' Only the hovered icon gets the frame; hidden icons draw nothing.
        item.Render(g, item Is m_hover)
      Next
    End Sub
#End Region

  End Class

End Namespace
