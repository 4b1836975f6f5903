' Cuts a rectangle into up to eight grips, four corners and four edges, each tagged with the
' border side it sits on and paired with a matching resize cursor. CreateBorderComponents builds
' the grips. A grip can then be wrapped in EH_ResizeBorderComponent, where Size_Start stores the
' rectangle and the minimum size, and each later Size_Solve call turns a cursor position into a
' new rectangle. Size_Start must run first, because Size_Solve reads only what it stored.
Imports System.Windows.Forms
Imports System.Drawing

Namespace GUI.Canvas
  Public Class EH_BorderComponent

#Region "members"
    Protected m_Area As RectangleF 'Internal shape of the grip
    Protected m_Index As EH_BorderIndex 'Determine where the grip is located on the border
#End Region

#Region "constructors"
    Public Sub New(ByVal nRectangle As RectangleF, ByVal nIndex As EH_BorderIndex)
      m_Area = nRectangle
      m_Index = nIndex
    End Sub
#End Region

#Region "properties"
    Public ReadOnly Property Region() As RectangleF
      Get
        Return m_Area
      End Get
    End Property
    Public ReadOnly Property Index() As EH_BorderIndex
      Get
        Return m_Index
      End Get
    End Property
    ''' <summary>
    ''' Each corner's cursor follows its diagonal, so TopLeft and BottomRight share one. All gets
    ''' the four-way cursor and any other index gets the default.
    ''' </summary>
    Public ReadOnly Property Size_Cursor() As Cursor
      Get
        Select Case m_Index
          Case EH_BorderIndex.Top, EH_BorderIndex.Bottom : Return Cursors.SizeNS
          Case EH_BorderIndex.Left, EH_BorderIndex.Right : Return Cursors.SizeWE
          Case EH_BorderIndex.TopLeft, EH_BorderIndex.BottomRight : Return Cursors.SizeNWSE
          Case EH_BorderIndex.TopRight, EH_BorderIndex.BottomLeft : Return Cursors.SizeNESW
          Case EH_BorderIndex.All : Return Cursors.SizeAll
          Case Else : Return Cursors.Default
        End Select
      End Get
    End Property
#End Region

#Region "creator"
    Public Shared Function CreateBorderComponents(ByVal Box As RectangleF, ByVal GripSize As Integer) As List(Of EH_BorderComponent)
      Return CreateBorderComponents(Box, GripSize, GripSize, GripSize, GripSize)
    End Function
    ''' <summary>
    ''' GripWidth sets the thickness of the left and right grips, and GripHeight sets that of the
    ''' top and bottom grips.
    ''' </summary>
    Public Shared Function CreateBorderComponents(ByVal Box As RectangleF, ByVal GripWidth As Integer, ByVal GripHeight As Integer) As List(Of EH_BorderComponent)
      Return CreateBorderComponents(Box, GripWidth, GripWidth, GripHeight, GripHeight)
    End Function
    ''' <summary>
    ''' A side whose thickness is zero or less gets no edge grip and also drops the two corners
    ''' touching it. Corners are added before edges, and edges span only the space between corners,
    ''' so the grips do not overlap. Example: Box (0,0,100,50) with every side 5 gives TopRight
    ''' (95,0,5,5), Top (5,0,90,5) and Left (0,5,5,40).
    ''' </summary>
    Public Shared Function CreateBorderComponents(ByVal Box As RectangleF, ByVal L As Integer, ByVal R As Integer, ByVal T As Integer, ByVal B As Integer) As List(Of EH_BorderComponent)
      Dim tN As New List(Of EH_BorderComponent)

      Dim RL As Integer = L + R 'Horizontal padding 
      Dim TB As Integer = T + B 'Vertical padding
      If R > 0 AndAlso T > 0 Then
        tN.Add(New EH_BorderComponent(New RectangleF(Box.Right - R, Box.Top, R, T), EH_BorderIndex.TopRight))
      End If
      If L > 0 AndAlso T > 0 Then
        tN.Add(New EH_BorderComponent(New RectangleF(Box.Left, Box.Top, L, T), EH_BorderIndex.TopLeft))
      End If
      If L > 0 AndAlso B > 0 Then
        tN.Add(New EH_BorderComponent(New RectangleF(Box.Left, Box.Bottom - B, L, B), EH_BorderIndex.BottomLeft))
      End If
      If R > 0 AndAlso B > 0 Then
        tN.Add(New EH_BorderComponent(New RectangleF(Box.Right - R, Box.Bottom - B, R, B), EH_BorderIndex.BottomRight))
      End If

      ' When L or R is zero, this edge runs into that box corner and covers the space the missing
      ' corner grip would have taken.
      If T > 0 Then
        tN.Add(New EH_BorderComponent(New RectangleF(Box.Left + L, Box.Top, Box.Width - RL, T), EH_BorderIndex.Top))
      End If
      If L > 0 Then
        tN.Add(New EH_BorderComponent(New RectangleF(Box.Left, Box.Top + T, L, Box.Height - TB), EH_BorderIndex.Left))
      End If
      If B > 0 Then
        tN.Add(New EH_BorderComponent(New RectangleF(Box.Left + L, Box.Bottom - B, Box.Width - RL, B), EH_BorderIndex.Bottom))
      End If
      If R > 0 Then
        tN.Add(New EH_BorderComponent(New RectangleF(Box.Right - R, Box.Top + T, R, Box.Height - TB), EH_BorderIndex.Right))
      End If

      Return tN
    End Function
#End Region

  End Class

  Partial Public Class EH_ResizeBorderComponent : Inherits EH_BorderComponent

#Region "members"
    Protected m_Size_Limit As SizeF 'Size limit of the object through the resize procedure  
    Protected m_Size_Region As RectangleF 'Region of the object though the resize procedure
    Protected m_Size_Anchor As PointF
    Protected m_Size_Start As PointF 'Starting position of the cursor before the resize procedure
#End Region

#Region "constructors"
    ''' <summary>
    ''' Copies the grip's area and side, so a grip made by CreateBorderComponents can gain resize
    ''' behaviour.
    ''' </summary>
    Public Sub New(ByVal nComponent As EH_BorderComponent)
      MyBase.New(nComponent.Region, nComponent.Index)
    End Sub
#End Region

#Region "resize operations"
    ''' <summary>
    ''' The arguments widen to their floating-point forms. A zero limit lets the moving side reach
    ''' the opposite side but not cross it.
    ''' </summary>
    Public Sub Size_Start(ByVal Region As Rectangle, ByVal nCursor As Point)
      Size_Start(Region, nCursor, Size.Empty)
    End Sub
    ''' <summary>
    ''' Begins a resize of Region from the cursor position; Limit is the smallest size allowed.
    ''' </summary>
    Public Sub Size_Start(ByVal Region As RectangleF, ByVal nCursor As PointF, ByVal Limit As SizeF)
      m_Size_Region = Region
      m_Size_Anchor = Region.Location
      m_Size_Start = nCursor
      m_Size_Limit = Limit
    End Sub
    ''' <summary>
    ''' Only the side or sides named by Index move to the cursor coordinate itself, not to an offset
    ''' from m_Size_Start. Each moved coordinate is clamped so the box stays at least m_Size_Limit
    ''' wide and high. Example: Left 10, Right 110, limit width 20, Left grip, cursor X 100 gives
    ''' min(100, 90) = 90, a box from 90 to 110.
    ''' </summary>
    Public Function Size_Solve(ByVal nCursor As PointF) As RectangleF
      Dim tX As PointF
      Dim Box As RectangleF = m_Size_Region
      tX = nCursor

      Select Case Index

        Case EH_BorderIndex.Left
          tX.X = Math.Min(tX.X, Box.Right - m_Size_Limit.Width)
          Box = RectangleF.FromLTRB(tX.X, Box.Top, Box.Right, Box.Bottom)
        Case EH_BorderIndex.Top
          tX.Y = Math.Min(tX.Y, Box.Bottom - m_Size_Limit.Height)
          Box = RectangleF.FromLTRB(Box.Left, tX.Y, Box.Right, Box.Bottom)
        Case EH_BorderIndex.Right
          tX.X = Math.Max(tX.X, Box.Left + m_Size_Limit.Width)
          Box = RectangleF.FromLTRB(Box.Left, Box.Top, tX.X, Box.Bottom)
        Case EH_BorderIndex.Bottom
          tX.Y = Math.Max(tX.Y, Box.Top + m_Size_Limit.Height)
          Box = RectangleF.FromLTRB(Box.Left, Box.Top, Box.Right, tX.Y)


        Case EH_BorderIndex.TopLeft
          tX.X = Math.Min(tX.X, Box.Right - m_Size_Limit.Width)
          tX.Y = Math.Min(tX.Y, Box.Bottom - m_Size_Limit.Height)
          Box = RectangleF.FromLTRB(tX.X, tX.Y, Box.Right, Box.Bottom)
        Case EH_BorderIndex.TopRight
          tX.X = Math.Max(tX.X, Box.Left + m_Size_Limit.Width)
          tX.Y = Math.Min(tX.Y, Box.Bottom - m_Size_Limit.Height)
          Box = RectangleF.FromLTRB(Box.Left, tX.Y, tX.X, Box.Bottom)
        Case EH_BorderIndex.BottomLeft
          tX.X = Math.Min(tX.X, Box.Right - m_Size_Limit.Width)
          tX.Y = Math.Max(tX.Y, Box.Top + m_Size_Limit.Height)
          Box = RectangleF.FromLTRB(tX.X, Box.Top, Box.Right, tX.Y)
        Case EH_BorderIndex.BottomRight
          tX.X = Math.Max(tX.X, Box.Left + m_Size_Limit.Width)
          tX.Y = Math.Max(tX.Y, Box.Top + m_Size_Limit.Height)
          Box = RectangleF.FromLTRB(Box.Left, Box.Top, tX.X, tX.Y)

        ' All, and any unlisted index, names no single side or corner to move.
        Case Else : Throw New Exception("Resizing operation only works on non-ambiguous edges")

      End Select
      Return Box
    End Function
#End Region

  End Class

End Namespace
