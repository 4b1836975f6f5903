' A control that shows a list of colour buckets as 24-pixel squares laid out in rows, and lets
' mouse clicks change each bucket between the Blank, Selected and Active states. LayoutBuckets
' gives every bucket its rectangle, and DesiredHeight then reads the bottom of the last bucket, so
' layout has to run before the height is recomputed. After each click the states change, the
' control repaints, and OnSelectionChanged raises SelectionChanged with the buckets grouped by
' state. Painting happens in OnPaintBackground, where Active buckets are drawn last, above a
' dimming veil.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System
Imports System.Runtime.InteropServices
Imports Grasshopper.GUI.RibbonControl

Namespace GUI.Colours
''' <summary>
''' Allows a user to select from any number of colours.
''' </summary>
Public Class EH_MultiColourPalette

  'Fields
  Protected m_layoutarea As Rectangle = Me.ClientRectangle
  ''' <summary>
  ''' Buckets are laid out in list order, so the index also decides each bucket's row and column.
  ''' </summary>
  Protected m_buckets As New List(Of EH_ColourBucket)

#Region "Selection Changed EventHandler"
  Public Event SelectionChanged(ByVal sender As EH_MultiColourPalette, ByVal e As EH_MultiColourPaletteEventArgs)
  ''' <summary>
  ''' The event args sort the buckets by their state at the moment of this call; its lists hold
  ''' references to the same bucket objects.
  ''' </summary>
  Public Sub OnSelectionChanged()
    RaiseEvent SelectionChanged(Me, New EH_MultiColourPaletteEventArgs(m_buckets))
  End Sub
#End Region

#Region "State management Functions"
  ''' <summary>
  ''' Stops at the first Active bucket and returns False for an empty list.
  ''' </summary>
  Public Function AnyActiveBuckets() As Boolean
    For Each cB As EH_ColourBucket In m_buckets
      If cB.m_State = EH_ColourBucketState.Active Then
        Return True
      End If
    Next
    Return False
  End Function
  Public Function ActiveBuckets() As List(Of EH_ColourBucket)
    Dim rC As New List(Of EH_ColourBucket)
    Dim cB As EH_ColourBucket
    For Each cB In m_buckets
      If cB.m_State = EH_ColourBucketState.Active Then
        rC.Add(cB)
      End If
    Next
    Return rC
  End Function
  Public Sub BlankAllBuckets()
    For Each cB As EH_ColourBucket In m_buckets
      cB.m_State = EH_ColourBucketState.Blank
    Next
  End Sub
  ''' <summary>
  ''' A plain double-click blanks every bucket and then makes the hit bucket Active. Shift keeps the
  ''' other states as they are, and Control blanks the hit bucket instead. The control still
  ''' repaints and raises the event when no bucket is hit.
  ''' </summary>
  Private Sub EH_MultiColourPalette_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDoubleClick
    Select Case e.Button
      Case MouseButtons.Left
        Dim bShift As Boolean = (ModifierKeys And Keys.Shift) = Keys.Shift
        Dim bControl As Boolean = (ModifierKeys And Keys.Control) = Keys.Control
        If Not bControl And Not bShift Then
          BlankAllBuckets()
        End If
        For Each cB As EH_ColourBucket In m_buckets
          If cB.m_Bucket.Contains(e.Location) Then
            If bControl Then
              cB.m_State = EH_ColourBucketState.Blank
            Else
              cB.m_State = EH_ColourBucketState.Active
            End If
            ' Only the first bucket whose rectangle contains the point is changed.
            Exit For
          End If
        Next
        Refresh()
        OnSelectionChanged()
    End Select
  End Sub
  Private Sub EH_MultiColourPalette_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
    Select Case e.Button
      Case MouseButtons.Left
        Dim bShift As Boolean = (ModifierKeys And Keys.Shift) = Keys.Shift
        Dim bControl As Boolean = (ModifierKeys And Keys.Control) = Keys.Control
        ' Once any bucket is Active, single clicks change nothing, so the Active state persists
        ' until a double-click clears it.
        If AnyActiveBuckets() Then
          Exit Sub
        End If
        If Not bShift And Not bControl Then
          BlankAllBuckets()
        End If
        For Each cB As EH_ColourBucket In m_buckets
          If cB.m_Bucket.Contains(e.Location) Then
            If bControl Then
              cB.m_State = EH_ColourBucketState.Blank
            Else
              cB.m_State = EH_ColourBucketState.Selected
            End If
            Exit For
          End If
        Next
        Refresh()
        OnSelectionChanged()
      ' The right button is accepted but does nothing.
      Case MouseButtons.Right
    End Select
  End Sub
#End Region


#Region "Public Interaction Functions"
  ''' <summary>
  ''' Returns the live list, so edits made through it skip layout and resizing until LayoutBuckets
  ''' is called.
  ''' </summary>
  Public ReadOnly Property Buckets() As List(Of EH_ColourBucket)
    Get
      Return m_buckets
    End Get
  End Property
  Public ReadOnly Property Colours() As List(Of Color)
    Get
      Dim rC As New List(Of Color)
      For Each cB As EH_ColourBucket In m_buckets
        rC.Add(cB.m_Colour)
      Next
      Return rC
    End Get
  End Property
  ''' <summary>
  ''' LayoutBuckets must run before DesiredHeight. Setting Height can raise SizeChanged, which lays
  ''' out and repaints again.
  ''' </summary>
  Public Sub ClearBuckets()
    m_buckets.Clear()
    LayoutBuckets()
    Me.Height = DesiredHeight()
  End Sub
  ''' <summary>
  ''' Does not lay out or resize. The new bucket keeps an empty rectangle, so Draw skips it until
  ''' LayoutBuckets runs.
  ''' </summary>
  Public Function AddColour(ByVal nColour As Color) As EH_ColourBucket
    Dim nB As New EH_ColourBucket
    nB.m_Colour = nColour
    nB.m_State = EH_ColourBucketState.Blank
    m_buckets.Add(nB)
    Return nB
  End Function
  Public Sub RemoveColour(ByVal at As Integer)
    ' An index outside the list makes RemoveAt throw ArgumentOutOfRangeException.
    m_buckets.RemoveAt(at)
    LayoutBuckets()
    Me.Height = DesiredHeight()
  End Sub
  ''' <summary>
  ''' Keeps only Blank buckets, so both Selected and Active buckets are removed.
  ''' </summary>
  Public Sub RemoveSelected()
    Dim rB As New List(Of EH_ColourBucket)
    Dim cB As EH_ColourBucket
    For Each cB In m_buckets
      If cB.m_State = EH_ColourBucketState.Blank Then
        rB.Add(cB)
      End If
    Next
    m_buckets.Clear()
    m_buckets.AddRange(rB)
    LayoutBuckets()
    Me.Height = DesiredHeight()
  End Sub
  Public ReadOnly Property BucketCount() As Integer
    Get
      Return m_buckets.Count()
    End Get
  End Property
  ''' <summary>
  ''' Assume all the buckets have sensible sizes, re-layout the buckets to take into consideration
  ''' new available size.
  ''' </summary>
  Public Sub LayoutBuckets()
    m_layoutarea = Me.ClientRectangle
    ' The layout area is the client area with a 2-pixel margin on every side.
    m_layoutarea.Inflate(-2, -2)
    If m_buckets.Count() = 0 Then Exit Sub
    'Lay the buckets out a line at a time.
    Dim pT As Rectangle = FirstBucket()
    m_buckets(0).m_Bucket = pT
    If m_buckets.Count = 1 Then Exit Sub
    For i As Integer = 1 To m_buckets.Count - 1
      pT = NextBucket(pT)
      m_buckets(i).m_Bucket = pT
    Next
  End Sub
  Protected Function FirstBucket() As Rectangle
    Return New Rectangle(m_layoutarea.X, m_layoutarea.Y, 24, 24)
  End Function
  ''' <summary>
  ''' The wrap test checks the shifted right edge. A bucket wider than the area is still placed at
  ''' the start of a row, so each such bucket gets a row of its own.
  ''' </summary>
  Protected Function NextBucket(ByVal b_rectangle As Rectangle) As Rectangle
    Dim rR As Rectangle = b_rectangle
    rR.X = rR.X + rR.Width
    If rR.Right > m_layoutarea.Right Then
      rR.X = m_layoutarea.X
      rR.Y = rR.Bottom
    End If
    Return rR
  End Function
  ''' <summary>
  ''' Adds the border height (control height minus client height) to the bottom of the last bucket,
  ''' plus 8. For example, a border of 4 and a bottom of 50 give 62. With no buckets the result is
  ''' 8, whatever the border.
  ''' </summary>
  Public Function DesiredHeight() As Integer
    Dim rH As Integer = Me.Height - ClientRectangle.Height()
    If m_buckets.Count() = 0 Then
      Return 8
    Else
      rH = rH + m_buckets(m_buckets.Count() - 1).m_Bucket.Bottom
    End If
    Return Math.Max(rH + 8, 8)
  End Function
#End Region

#Region "Draw Functions"
  ''' <summary>
  ''' Left empty without calling the base, so the Paint event is not raised; all drawing happens in
  ''' OnPaintBackground.
  ''' </summary>
  Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
    'nothing goes on here.
  End Sub
  Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
    Dim b As Brush = New SolidBrush(Me.BackColor)
    e.Graphics.FillRectangle(b, ClientRectangle)
    b.Dispose()
    ' Bounds the bucket area, 4 pixels below the last bucket, for the checkerboard and the veil.
    Dim rA As Rectangle = Me.ClientRectangle
    If m_buckets.Count = 0 Then
      Dim tL As Rectangle = FirstBucket()
      rA.Height = tL.Bottom + 4
    Else
      rA.Height = m_buckets(m_buckets.Count - 1).m_Bucket.Bottom + 4
      b = New HatchBrush(System.Drawing.Drawing2D.HatchStyle.LargeCheckerBoard, SystemColors.Control, EH_RibbonPainter.ScaleColour(SystemColors.Control, 1.1))
      e.Graphics.FillRectangle(b, rA)
      b.Dispose()
      Dim bPen As New Pen(Color.Black, 1.0)
      ' The pen draws a dashed separator with 2 pixels on and 1 off under the bucket area.
      bPen.DashPattern = New Single() {2.0F, 1.0F}
      e.Graphics.DrawLine(bPen, 0, rA.Bottom, Width, rA.Bottom)
      bPen.Dispose()
    End If
    ' Counts the Active buckets, which are skipped here so they can be drawn above the veil.
    Dim i As Integer = 0
    For Each buc As EH_ColourBucket In m_buckets
      If buc.m_State = EH_ColourBucketState.Active Then
        i = i + 1
      Else
        buc.Draw(e.Graphics)
      End If
    Next
    If i > 0 Then
      ' A 50% hatch of the control colour over a transparent background dims everything drawn so
      ' far, which makes the Active buckets stand out.
      Dim hB As New HatchBrush(HatchStyle.Percent50, SystemColors.Control, Color.Transparent)
      e.Graphics.FillRectangle(hB, rA)
      hB.Dispose()
      For Each buc As EH_ColourBucket In m_buckets
        If buc.m_State = EH_ColourBucketState.Active Then
          buc.Draw(e.Graphics)
        End If
      Next
    End If
  End Sub
#End Region

  Private Sub EH_MultiColourPalette_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
    LayoutBuckets()
    Refresh()
  End Sub


End Class
''' <summary>
''' A single swatch: its colour, its rectangle in the palette and its state. The palette reads and
''' writes the public fields directly, and the properties expose the same fields.
''' </summary>
Public Class EH_ColourBucket
  Public m_Colour As Color = Color.Black
  Public m_Bucket As Rectangle = Rectangle.Empty
  Public m_State As EH_ColourBucketState = EH_ColourBucketState.Blank

  Public Sub Draw(ByVal g As Graphics)
    ' An empty rectangle means the bucket has not been laid out yet.
    If m_Bucket.IsEmpty Then Exit Sub
    Dim rR As Rectangle = m_Bucket
    ' The swatch is inset 3 pixels. Blank buckets get a 3-pixel outline and all other states a
    ' thicker 5-pixel one.
    rR.Inflate(-3, -3)
    If m_State = EH_ColourBucketState.Blank Then
      Dim p As New Pen(Color.Black, 3.0!)
      g.DrawRectangle(p, rR)
      p.Dispose()
    Else
      Dim p As New Pen(Color.Black, 5.0!)
      g.DrawRectangle(p, rR)
      p.Dispose()
    End If
    ' The checkerboard sits under the colour so that a colour with an alpha below 255 shows the
    ' pattern through it.
    Dim b = New HatchBrush(HatchStyle.LargeCheckerBoard, Color.White, Color.LightGray)
    g.FillRectangle(b, rR)
    b.Dispose()
    Dim bb As New SolidBrush(Me.m_Colour)
    g.FillRectangle(bb, rR)
    bb.Dispose()
    g.DrawRectangle(Pens.White, rR)
    ' Two small triangles mark the lower-right corner of the swatch.
    g.FillPolygon(Brushes.White, New Point() {New Point(rR.Right, rR.Bottom - 2), New Point(rR.Right, rR.Bottom), New Point(rR.Right - 2, rR.Bottom)})
    g.FillPolygon(Brushes.Black, New Point() {New Point(rR.Right + 1, rR.Bottom - 2), New Point(rR.Right + 1, rR.Bottom + 1), New Point(rR.Right - 2, rR.Bottom + 1)})
  End Sub
  Public Property Colour() As Color
    Get
      Return Me.m_Colour
    End Get
    Set(ByVal value As Color)
      Me.m_Colour = value

    End Set
  End Property
  Public Property Bucket() As Rectangle
    Get
      Return Me.m_Bucket
    End Get
    Set(ByVal value As Rectangle)
      Me.m_Bucket = value
    End Set
  End Property
  Public Property State() As EH_ColourBucketState
    Get
      Return Me.m_State
    End Get
    Set(ByVal value As EH_ColourBucketState)
      Me.m_State = value
    End Set
  End Property
End Class
''' <summary>
''' Groups a bucket list into blank, selected and active lists, built once in the constructor.
''' </summary>
Public Class EH_MultiColourPaletteEventArgs
  Inherits EventArgs

  'Fields
  Protected m_blank As New List(Of EH_ColourBucket)
  Protected m_selected As New List(Of EH_ColourBucket)
  Protected m_active As New List(Of EH_ColourBucket)

  'New
  Public Sub New(ByVal nBuckets As List(Of EH_ColourBucket))
    ' A state outside the three handled cases leaves the bucket out of every list.
    For Each cB As EH_ColourBucket In nBuckets
      Select Case cB.m_State
        Case EH_ColourBucketState.Blank
          m_blank.Add(cB)
        Case EH_ColourBucketState.Selected
          m_selected.Add(cB)
        Case EH_ColourBucketState.Active
          m_active.Add(cB)
      End Select
    Next
  End Sub

  Public ReadOnly Property BlankBuckets() As List(Of EH_ColourBucket)
    Get
      Return m_blank
    End Get
  End Property
  Public ReadOnly Property SelectedBuckets() As List(Of EH_ColourBucket)
    Get
      Return m_selected
    End Get
  End Property
  Public ReadOnly Property ActiveBuckets() As List(Of EH_ColourBucket)
    Get
      Return m_active
    End Get
  End Property
End Class
End Namespace
