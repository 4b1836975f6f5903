' Draws a panel object on the canvas as a box whose text area shows the panel's own text, a
' placeholder message, or one entry per collected data item. Layout places the extents at the
' pivot with a minimum size, derives an inset object box, and clears the cached box and item list
' so the next render rebuilds them. Rendering on the object channel builds the box lazily and
' measures every text item into a stack of rectangles once. It then draws a scroll bar and the
' visible slice of items, clipped to the object box and offset by the owner's scroll ratio. Wires
' are drawn on a separate channel.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.Kernel.Types

Namespace Kernel.Specialized

  Partial Public Class EH_PanelAttributes : Inherits EH_Attributes

#Region "Construction"
    ''' <summary>
    ''' Horizontal space in pixels kept on the right of the text area for the scroll bar; item
    ''' widths and the drawing right edge are both reduced by it.
    ''' </summary>
    Protected Shared m_scrollbar_width As Integer = 10
    ''' <summary>
    ''' One instance is shared by all panels; FitBlackBox lets glyphs overhang the layout rectangle,
    ''' and each constructor sets ellipsis trimming on this same object.
    ''' </summary>
    Protected Shared string_format As StringFormat = New StringFormat(StringFormatFlags.FitBlackBox)

    Public Sub New(ByVal nOwner As EH_Panel)
      Call MyBase.New()
      ASSERT(Not nOwner Is Nothing, "Panel Attributes cannot be constructed with a null-reference")

      Me.m_Owner = nOwner
      ' Default size of 150 by 100 until the first layout moves it to the pivot.
      Me.m_Extents = New Rectangle(0, 0, 150, 100)
      Me.m_ObjectBox = Me.m_Extents

      string_format.Trimming = StringTrimming.EllipsisCharacter
    End Sub
    ''' <summary>
    ''' Builds a new attribute set for the same owner, then copies this one's default data into it.
    ''' </summary>
    Public Overrides Function Duplicate() As Kernel.IEH_Attributes
      Dim rec As New EH_PanelAttributes(Me.m_Owner)
      Call rec.CopyDefaultData(Me)
      Return rec
    End Function
    Public Overrides Property Owner() As Kernel.IEH_DefinitionObject
      Get
        Return Me.m_Owner
      End Get
      Set(ByVal value As Kernel.IEH_DefinitionObject)
        ASSERT(Not value Is Nothing, "Owner property of EH_PanelAttributes cannot be null")
        ' The field is typed as EH_Panel, so members such as EntryNumbers, ScrollRatio and Font
        ' depend on this cast succeeding.
        ASSERT(TypeOf value Is EH_Panel, "Owner property of EH_PanelAttributes cannot be a non-EH_Panel object")
        Me.m_Owner = DirectCast(value, EH_Panel)
      End Set
    End Property
    Public Overrides ReadOnly Property PathName() As String
      Get
        Return "Panel"
      End Get
    End Property
#End Region

#Region "Overrides"
    Public Overrides Function Contains(ByVal pt As System.Drawing.PointF) As Boolean
      Return Me.m_Extents.Contains(pt)
    End Function
    ''' <summary>
    ''' Without a runtime override, the grip sits on the left edge at mid-height; extents with top
    ''' 10 and height 100 give a grip Y of 60.
    ''' </summary>
    Public Overrides ReadOnly Property InputGrip() As System.Drawing.PointF
      Get
        If (Me.runtime_inputgripoverride) Then
          Return Me.runtime_inputgrip
        Else
          Return New PointF(m_Extents.Left, 0.5F * (m_Extents.Top + m_Extents.Bottom))
        End If
      End Get
    End Property
    Public Overrides ReadOnly Property OutputGrip() As System.Drawing.PointF
      Get
        If (Me.runtime_outputgripoverride) Then
          Return Me.runtime_outputgrip
        Else
          Return New PointF(m_Extents.Right, 0.5F * (m_Extents.Top + m_Extents.Bottom))
        End If
      End Get
    End Property
    ''' <summary>
    ''' Clamps the box to at least 40 by 20, then shrinks the object box by 2 pixels per side and 1
    ''' at top and bottom, so 150 by 100 leaves 146 by 98 for text.
    ''' </summary>
    Public Overrides Function PerformLayout() As Boolean
      Me.m_Extents.Location = Me.Pivot
      If (Me.m_Extents.Width < 40) Then Me.m_Extents.Width = 40
      If (Me.m_Extents.Height < 20) Then Me.m_Extents.Height = 20

      Me.m_ObjectBox = Me.m_Extents
      Me.m_ObjectBox.Inflate(-2, -1)

      ' Dropping the cached box and items makes the next Render rebuild both with the new extents.
      Call Me.OnDisplayExpired()
      Return True
    End Function
    Public Overrides Sub OnDisplayExpired()
      Me.render_notesbox = Nothing
      Me.render_items = Nothing
    End Sub

#End Region

#Region "Rendering"
    Protected Class NoteItem
      Public m_content As String
      Public m_region As Rectangle
      Public Sub New()
      End Sub
      Public Sub New(ByVal content As String, ByVal region As Rectangle)
        Me.m_content = content
        Me.m_region = region
      End Sub
    End Class
    ''' <summary>
    ''' Tracks a bounding rectangle of the added items; RenderItems reads its height as the total
    ''' scrollable content height.
    ''' </summary>
    Protected Class NoteItemList : Inherits List(Of NoteItem)
      Public m_region As Rectangle
      Public Overloads Sub Add(ByVal item As NoteItem)
        Call MyBase.Add(item)
        If (Me.Count = 0) Then
          Me.m_region = item.m_region
        Else
          Me.m_region = Rectangle.Union(Me.m_region, item.m_region)
        End If
      End Sub
    End Class

    Dim render_items As NoteItemList
    Dim render_notesbox As EH_UI_Box

    Protected Sub GenerateUIData()
      ' The box is built once and reused until OnDisplayExpired clears it.
      If (Not (Me.render_notesbox) Is Nothing) Then Exit Sub

      Me.render_notesbox = New EH_UI_Box(Me.m_Extents, EH_Box_Palette.TextPanel, 20, 3)
      Me.render_notesbox.AddInputGrip(Me.InputGrip.Y)
      Me.render_notesbox.AddOutputGrip(Me.OutputGrip.Y)
    End Sub

    ''' <summary>
    ''' Builds a capsule outline from a top and a bottom half-circle, closed into one figure; the
    ''' diameter is the width rounded down to even, so a width of 7 gives 6.
    ''' </summary>
    Protected Function ScrollBarShape(ByVal rec As Rectangle) As GraphicsPath
      Dim gp As New GraphicsPath()
      Dim half_width As Integer = rec.Width \ 2
      Dim width As Integer = 2 * half_width
      gp.AddArc(rec.Left, rec.Top, width, width, 180, 180)
      gp.AddArc(rec.Left, rec.Bottom - width, width, width, 0, 180)
      gp.CloseAllFigures()
      Return gp
    End Function

    Protected Sub CreateItemStack(ByVal iCanvas As EH_Canvas, ByVal items As List(Of EH_String))
      Me.render_items = New NoteItemList()
      Dim y_offset As Integer = 0
      ' Items are laid out in local coordinates from y 0; RenderItems shifts them to the object
      ' box and scroll position.
      Dim width As Integer = CInt(m_ObjectBox.Width) - m_scrollbar_width
      Dim numbered_lines As Boolean = Me.m_Owner.EntryNumbers
      ' A single entry is not numbered, so a lone user text shows without a "0. " prefix.
      If (items.Count <= 1) Then numbered_lines = False

      For i As Integer = 0 To items.Count - 1
        Dim txt As String = String.Empty
        If (numbered_lines) Then
          txt = i.ToString() + ". "
        End If
        txt += items.Item(i).Value
        ' Empty entries get a placeholder so they still have a measurable height.
        If (txt.Length = 0) Then txt = "···"
        Dim bounds As SizeF = iCanvas.Graphics.MeasureString(txt, Me.m_Owner.Font(), width, string_format)
        ' The extra pixel spaces stacked entries; each item's top is the sum of the heights above
        ' it.
        Dim height As Integer = CInt(bounds.Height) + 1
        Dim itm As NoteItem = New NoteItem(txt, New Rectangle(0, y_offset, width, height))
        Me.render_items.Add(itm)
        y_offset = y_offset + height
      Next
    End Sub
    Protected Sub RenderItems(ByVal iCanvas As EH_Canvas)
      Dim top0 As Integer = CInt(Me.m_ObjectBox.Top)
      Dim bot0 As Integer = CInt(Me.m_ObjectBox.Bottom)
      Dim lft0 As Integer = CInt(Me.m_ObjectBox.Left)
      Dim rgt0 As Integer = CInt(Me.m_ObjectBox.Right) - m_scrollbar_width
      Dim window_height As Integer = bot0 - top0
      Dim canvas_height As Integer = Me.render_items.m_region.Height
      ' Scrolling only applies when content is taller than the window; content 300 and window 98
      ' give an overflow of 202, and a scroll ratio of 0.5 shifts the content up by 101.
      Dim overflow As Integer = Math.Max(canvas_height - window_height, 0)
      Dim yscroll As Integer = CInt(Me.m_Owner.ScrollRatio * overflow)
      Dim top As Integer = top0 - yscroll

      Dim text_brush As SolidBrush = New SolidBrush(Color.FromArgb(100, 0, 0))
      If (Me.Selected = True) Then text_brush.Color = Color.FromArgb(0, 100, 0)
      iCanvas.Graphics.SetClip(Me.m_ObjectBox)
      For i As Integer = 0 To (Me.render_items.Count - 1)
        Dim itm As NoteItem = Me.render_items.Item(i)
        ' Stops once an item would start below the window; items wholly above the top still
        ' advance the position but are skipped by the Continue.
        If (top > bot0) Then Exit For
        Dim itm_rec As Rectangle = New Rectangle(lft0, top, itm.m_region.Width, itm.m_region.Height)
        top = itm_rec.Bottom
        If (top < top0) Then Continue For
        ' Odd-indexed entries get a faint band, which spans the full object box width, scroll bar
        ' strip included, when the scroll grip is empty.
        If (i Mod 2 = 1) Then
          Dim brush As SolidBrush = New SolidBrush(Color.FromArgb(30, Color.Black))
          If (Me.m_scroll_grip.IsEmpty()) Then
            iCanvas.Graphics.FillRectangle(brush, itm_rec.X, itm_rec.Y, Me.m_ObjectBox.Width, itm_rec.Height)
          Else
            iCanvas.Graphics.FillRectangle(brush, itm_rec)
          End If
          brush.Dispose()
        End If
        iCanvas.Graphics.DrawString(itm.m_content, Me.m_Owner.Font(), text_brush, itm_rec, string_format)
      Next
      text_brush.Dispose()
      text_brush = Nothing
      iCanvas.Graphics.ResetClip()
    End Sub

    Public Overrides Sub Render(ByVal iCanvas As EH_Canvas, ByVal iChannel As EH_CanvasChannel)

      If (iChannel = EH_CanvasChannel.Wires) Then
        Call RenderConnections(iCanvas.Painter, Me.m_Owner.Sources)
      ElseIf (iChannel = EH_CanvasChannel.Objects) Then
        Me.GenerateUIData()
        Me.render_notesbox.RenderToDevice(iCanvas.Graphics, Me.Selected, False)

        ' ClearType grid fitting is used only at 100% zoom; any other zoom uses antialiasing.
        If (iCanvas.Viewport.Zoom = 1.0F) Then
          iCanvas.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
        Else
          iCanvas.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        End If

        ' Items are measured only after the list has been cleared: with no sources the user's text
        ' is shown, with sources but no data a message, otherwise the owner's volatile data.
        If (Me.render_items Is Nothing) Then
          Dim src As List(Of EH_String)
          If (Me.m_Owner.SourceCount = 0) Then
            src = New List(Of EH_String)
            src.Add(New EH_String(Me.m_Owner.UserText))
          ElseIf (Me.m_Owner.VolatileDataCount = 0) Then
            src = New List(Of EH_String)
            src.Add(New EH_String("No data was collected…"))
          Else
            src = Me.m_Owner.VolatileData
          End If
          Call Me.CreateItemStack(iCanvas, src)
        End If
        ' The scroll bar is drawn before the items, which are clipped to the object box.
        Call Me.RenderScrollBar(iCanvas)
        Call Me.RenderItems(iCanvas)
      End If
    End Sub


#End Region

  End Class

End Namespace
