' A user control that shows a vertical list of named items and lets the user scroll it by dragging
' with the left mouse button. Each background paint recomputes the item rectangles from ItemHeight
' and adds the current scroll offset to each item's Y when drawing its text. Mouse down records
' the start point, and mouse move turns into a drag once a threshold is passed. During the drag it
' shifts the offset relative to the value cached at drag start and calls Refresh. Selection
' changes are reported through SelectedIndexChanged, using an event-args class that carries the
' item name, index and an intermediate flag.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports Grasshopper.Kernel

Namespace GUI

  Public Class EH_ListScroller
    Inherits UserControl

#Region "Classes"

    Protected Enum EH_DragPhase
      None = 0
      DragStart = 1
      Dragging = 2
    End Enum

    Protected Class EH_ListItem
      Public m_name As String
      Public m_region As Rectangle
      Public Sub New()
        m_region = Rectangle.Empty
      End Sub
    End Class

#End Region

#Region "Members"

    Protected m_Items As List(Of EH_ListItem) = New List(Of EH_ListItem)
    ''' <summary>
    ''' Position into m_Items; it becomes -1 when SelectedIndex or DebugItems runs on an empty list.
    ''' </summary>
    Protected m_Index As Int32
    Protected m_AllowWrap As Boolean = False
    ''' <summary>
    ''' Zero or less means not measured yet; the ItemHeight getter replaces it with a measured
    ''' value.
    ''' </summary>
    Protected m_ItemHeight As Int32 = -1

#End Region

#Region "Events"

    Public Delegate Sub SelectedIndexChangedEventHandler(sender As EH_ListScroller, e As EH_ListScrollerChangedEventArgs)
    Public Event SelectedIndexChanged As SelectedIndexChangedEventHandler

    ''' <summary>
    ''' Reads m_Items(m_Index), so m_Index must point at an existing item when this is called;
    ''' bIntermediate goes into the event args unchanged.
    ''' </summary>
    Public Sub OnSelectedItemChanged(bIntermediate As Boolean)
      Dim ea As EH_ListScrollerChangedEventArgs
      ea = New EH_ListScrollerChangedEventArgs(m_Items(m_Index).m_name, m_Index, bIntermediate)

      RaiseEvent SelectedIndexChanged(Me, ea)
    End Sub

#End Region

#Region "Initialisation"

    Public Sub AddItem(sItem As String)
      Dim li As New EH_ListItem
      li.m_name = sItem
      m_Items.Add(li)
    End Sub

    Public Property DebugItems() As Boolean
      Get
        If (m_Items.Count = 0) Then Return False
        If (m_Items.Item(0).m_name = "Item I") Then Return True

        Return False
      End Get
      Set(value As Boolean)
        m_Items.Clear()
        If (value = True) Then
          AddItem("Item I")
          AddItem("Item II")
          AddItem("Item III")
          AddItem("Item IV")
          AddItem("Item V")
          AddItem("Item VI")
          AddItem("Item VII")
          AddItem("Item VIII")
          AddItem("Item IX")
          AddItem("Item X")
        End If
        ' Yields 0 when items were added and -1 when the list is empty, e.g. Min(0, 10 - 1) = 0
        ' and Min(0, 0 - 1) = -1.
        m_Index = Math.Min(0, m_Items.Count - 1)
      End Set
    End Property

#End Region

#Region "Properties"

    <RefreshProperties(RefreshProperties.All)>
    <Description("Index of currently selected item")>
    <Category("Appearance")>
    Public Property SelectedIndex() As Int32
      Get
        Return m_Index
      End Get
      Set(value As Int32)
        ' Clamps into 0..Count-1: with ten items, 12 becomes 9 and -3 becomes 0; with no items the
        ' second step leaves -1.
        value = Math.Max(value, 0)
        value = Math.Min(value, (m_Items.Count - 1))
        m_Index = value
        Refresh()
      End Set
    End Property

    <Description("Allow wrapping of the item list.")>
    <Category("Appearance")>
    Public Property WrapItems() As Boolean
      Get
        Return m_AllowWrap
      End Get
      Set(value As Boolean)
        m_AllowWrap = value
        Refresh()
      End Set
    End Property

    <Category("Appearance")>
    <Description("Height (in pixels) of each item")>
    Public Property ItemHeight() As Int32
      Get
        ' Measured lazily from a fixed sample string in the current Font, plus two pixels of
        ' padding, then cached in m_ItemHeight.
        If (m_ItemHeight <= 0) Then
          Dim sz As SizeF = EH_FontServer.MeasureString("ABCDEFGH", Font)
          m_ItemHeight = Convert.ToInt32(sz.Height) + 2
        End If
        Return m_ItemHeight
      End Get
      Set(value As Int32)
        If (value = m_ItemHeight) Then
          Return
        End If

        ' Requests below the measured text height plus two are raised to that minimum, so rows are
        ' never shorter than their text.
        Dim sz As SizeF = EH_FontServer.MeasureString("ABCDEFGH", Font)
        value = Math.Max(value, Convert.ToInt32(sz.Height) + 2)
        m_ItemHeight = value
        Refresh()
      End Set
    End Property

#End Region

#Region "Internal function and members"

    ''' <summary>
    ''' s_offset is the vertical shift added to every item's Y when drawing; s_offset_cache keeps
    ''' its value from the moment a drag begins, so the drag moves relative to it.
    ''' </summary>
    Protected s_offset_cache As Int32 = 0
    Protected s_offset As Int32 = 0

    Protected Function Offset() As Int32
      Return s_offset
    End Function
    Protected Function OffsetCache() As Int32
      Return s_offset_cache
    End Function
    Protected Sub Offset(nOffset As Int32)
      s_offset = nOffset
    End Sub
    Protected Sub SetOffsetCache()
      s_offset_cache = s_offset
    End Sub
    ''' <summary>
    ''' Stacks the items from the top, one ItemHeight each, across the full width.
    ''' </summary>
    Protected Sub RebuildItemRegions()
      Dim h As Int32 = ItemHeight
      For i As Int32 = 0 To m_Items.Count - 1
        ' Regions hold only the unscrolled layout; the scroll shift is applied when the text is
        ' drawn.
        m_Items(i).m_region = New Rectangle(0, i * h, ClientSize.Width, h)
      Next i
    End Sub

#End Region

#Region "Windows One Cursor I"

    ''' <summary>
    ''' Clears, lays out and draws every item name here, so each Refresh repaints the whole list.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
      e.Graphics.[Clear](BackColor)

      RebuildItemRegions()
      For i As Int32 = 0 To m_Items.Count - 1
        e.Graphics.DrawString(m_Items(i).m_name, Font, Brushes.Black, 10, m_Items(i).m_region.Y + Offset())
      Next i
    End Sub
    ''' <summary>
    ''' Left empty so the base implementation, and with it the Paint event, is skipped; all drawing
    ''' happens in OnPaintBackground.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
    End Sub

    Protected m_mousedown As Point = New Point()
    Protected m_mousemove As Point = New Point()
    Protected m_mousedrag As EH_DragPhase = EH_DragPhase.None

    Private Sub EH_ListScroller_MouseDown(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDown
      If (e.Button = MouseButtons.Left) Then
        m_mousedown = e.Location
        m_mousedrag = EH_DragPhase.DragStart
      ElseIf (e.Button = MouseButtons.Right) Then

      End If
    End Sub
    Private Sub EH_ListScroller_MouseMove(sender As Object, e As MouseEventArgs) Handles MyBase.MouseMove
      If (e.Button = MouseButtons.Left) Then
        If (m_mousedrag = EH_DragPhase.None) Then Return

        Dim ymove As Int32 = e.Y - m_mousedown.Y
        If (m_mousedrag = EH_DragPhase.DragStart) Then
          ' Dragging only begins after more than 10 pixels of vertical travel. For example, down
          ' at y=50 and a move to y=65 gives ymove 15, which switches to Dragging and caches the
          ' offset. With a cached offset of 0 the offset becomes 15, and at y=80 it becomes 30.
          If (Math.Abs(ymove) > 10) Then
            m_mousedrag = EH_DragPhase.Dragging
            SetOffsetCache()
          End If
        End If

        If (m_mousedrag = EH_DragPhase.Dragging) Then
          m_mousemove = e.Location
          Offset(OffsetCache() + ymove)
          Refresh()
        End If
      End If
    End Sub
    Private Sub EH_ListScroller_MouseUp(sender As Object, e As MouseEventArgs) Handles MyBase.MouseUp

    End Sub

#End Region

  End Class

  ''' <summary>
  ''' Carries the selected item's name, index and intermediate flag to SelectedIndexChanged
  ''' handlers; the values are fixed at construction.
  ''' </summary>
  Public Class EH_ListScrollerChangedEventArgs
    Inherits EventArgs

    Protected m_item As String
    Protected m_index As Int32
    Protected m_bIntermediate As Boolean

    Public Sub New(nItem As String, nIndex As Int32, bIntermediate As Boolean)
      m_item = nItem
      m_index = nIndex
      m_bIntermediate = bIntermediate
    End Sub

    Public ReadOnly Property Item() As String
      Get
        Return m_item
      End Get
    End Property
    Public ReadOnly Property Index() As Int32
      Get
        Return m_index
      End Get
    End Property
    Public ReadOnly Property Intermediate() As Boolean
      Get
        Return m_bIntermediate
      End Get
    End Property

  End Class
End Namespace
