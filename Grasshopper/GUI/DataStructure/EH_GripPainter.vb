' Places the small expand and collapse grips around a data item's rectangle and draws them, either
' as a filled arrow or, for CollapseNear, as a 15 by 15 bitmap. GripRec chooses a placement
' routine by grip type and side. Each routine supplies only the top-left corner, which GripRec
' pairs with a GripSize square. DrawGrip reads a grip's box, type and direction, and anchors an
' arrow from HorizontalArrow or VerticalArrow inside that box.
Imports System.Drawing.Drawing2D
Imports System.Drawing
Namespace GUI.DataStructure

  Public NotInheritable Class EH_GripPainter

    Public Shared Padding As Integer = 5
    Public Shared Offset As Integer = -5
    ''' <summary>
    ''' GripSize is computed from GripUnit once, when the type initializes, so changing GripUnit
    ''' later leaves GripSize as it was.
    ''' </summary>
    Public Shared GripUnit As Integer = 3
    Public Shared GripSize As Integer = 4 * GripUnit

    Private Sub New()
    End Sub
    ''' <summary>
    ''' The placement routines write X and Y through ByRef. An unlisted type or side leaves both at
    ''' zero, which gives a square at the origin. Example: B (0,0,100,40), CollapseFar, R gives X =
    ''' 100 - 5 = 95 and Y = 0 + 20 - 6 = 14, so the 12 by 12 grip covers 95 to 107 and straddles
    ''' the right edge.
    ''' </summary>
    Public Shared Function GripRec(ByVal B As Rectangle, ByVal Side As EH_DataItemDirection, ByVal Type As EH_DataItemGripType) As Rectangle
      Dim tX As Integer, tY As Integer

      Select Case Type
        Case EH_DataItemGripType.Expand
          Select Case Side
            Case EH_DataItemDirection.T : GripRecExpandTop(B, tX, tY)
            Case EH_DataItemDirection.L : GripRecExpandLeft(B, tX, tY)
            Case EH_DataItemDirection.R : GripRecExpandRight(B, tX, tY)
            Case EH_DataItemDirection.B : GripRecExpandBottom(B, tX, tY)
          End Select

        Case EH_DataItemGripType.CollapseNear
          Select Case Side
            Case EH_DataItemDirection.T : GripRecCollapseNearTop(B, tX, tY)
            Case EH_DataItemDirection.L : GripRecCollapseNearLeft(B, tX, tY)
            Case EH_DataItemDirection.R : GripRecCollapseNearRight(B, tX, tY)
            Case EH_DataItemDirection.B : GripRecCollapseNearBottom(B, tX, tY)
          End Select

        Case EH_DataItemGripType.CollapseFar
          Select Case Side
            Case EH_DataItemDirection.T : GripRecCollapseTop(B, tX, tY)
            Case EH_DataItemDirection.L : GripRecCollapseLeft(B, tX, tY)
            Case EH_DataItemDirection.R : GripRecCollapseRight(B, tX, tY)
            Case EH_DataItemDirection.B : GripRecCollapseBottom(B, tX, tY)
          End Select
      End Select
      Return New Rectangle(tX, tY, GripSize, GripSize)
    End Function
    Public Shared Function GripRec(ByVal BF As RectangleF, ByVal Side As EH_DataItemDirection, ByVal Type As EH_DataItemGripType) As Rectangle
      ' CInt rounds each field on its own, with halves going to the even integer: 10.5 becomes 10
      ' and 11.5 becomes 12.
      Dim B As New Rectangle(CInt(BF.X), CInt(BF.Y), CInt(BF.Width), CInt(BF.Height))
      Return GripRec(B, Side, Type)
    End Function
#Region "specialized grips"
    Private Shared Sub GripRecCollapseTop(ByRef B As Rectangle, ByRef X As Integer, ByRef Y As Integer)
      ' 2 * GripUnit is half of GripSize, which centres the grip along the edge. With Padding 5
      ' and GripSize 12, the grip reaches 4 pixels below B.Y.
      X = B.X + CInt(0.5 * B.Width) - 2 * GripUnit
      Y = B.Y + Padding - GripSize - 1
    End Sub
    Private Shared Sub GripRecCollapseLeft(ByRef B As Rectangle, ByRef X As Integer, ByRef Y As Integer)
      X = (B.X + Padding - GripSize - 1)
      Y = B.Y + CInt(0.5 * B.Height) - 2 * GripUnit
    End Sub
    Private Shared Sub GripRecCollapseRight(ByRef B As Rectangle, ByRef X As Integer, ByRef Y As Integer)
      X = B.Right - Padding
      Y = B.Y + CInt(0.5 * B.Height) - 2 * GripUnit
    End Sub
    Private Shared Sub GripRecCollapseBottom(ByRef B As Rectangle, ByRef X As Integer, ByRef Y As Integer)
      X = B.X + CInt(0.5 * B.Width) - 2 * GripUnit
      Y = B.Bottom - Padding
    End Sub
    ''' <summary>
    ''' Near-collapse grips use a fixed 8 and 15, half and all of the 15 pixel bitmap DrawGrip
    ''' paints, while GripRec still returns a GripSize square.
    ''' </summary>
    Private Shared Sub GripRecCollapseNearTop(ByRef B As Rectangle, ByRef X As Integer, ByRef Y As Integer)
      X = B.X + CInt(0.5 * B.Width) - 8
      Y = B.Y + Padding - 15
    End Sub
    Private Shared Sub GripRecCollapseNearLeft(ByRef B As Rectangle, ByRef X As Integer, ByRef Y As Integer)
      X = B.X + Padding - 15
      Y = B.Y + CInt(0.5 * B.Height) - 8
    End Sub
    Private Shared Sub GripRecCollapseNearRight(ByRef B As Rectangle, ByRef X As Integer, ByRef Y As Integer)
      X = B.Right - Padding - 1
      Y = B.Y + CInt(0.5 * B.Height) - 8
    End Sub
    Private Shared Sub GripRecCollapseNearBottom(ByRef B As Rectangle, ByRef X As Integer, ByRef Y As Integer)
      X = B.X + CInt(0.5 * B.Width) - 8
      Y = B.Bottom - Padding - 1
    End Sub

    ''' <summary>
    ''' 4 * GripUnit equals GripSize. On every side, an expand grip keeps the collapse grip's
    ''' distance from the edge but sits one pixel lower along the edge.
    ''' </summary>
    Private Shared Sub GripRecExpandTop(ByRef B As Rectangle, ByRef X As Integer, ByRef Y As Integer)
      X = CInt(B.X + 0.5 * B.Width) - 2 * GripUnit - 1
      Y = B.Y + Padding - 4 * GripUnit - 1
    End Sub
    Private Shared Sub GripRecExpandLeft(ByRef B As Rectangle, ByRef X As Integer, ByRef Y As Integer)
      X = (B.X + Padding - 4 * GripUnit - 1)
      Y = B.Y + CInt(0.5 * B.Height) - 2 * GripUnit - 1
    End Sub
    Private Shared Sub GripRecExpandRight(ByRef B As Rectangle, ByRef X As Integer, ByRef Y As Integer)
      X = B.Right - Padding - 0 * GripUnit
      Y = B.Y + CInt(0.5 * B.Height) - 2 * GripUnit - 1
    End Sub
    Private Shared Sub GripRecExpandBottom(ByRef B As Rectangle, ByRef X As Integer, ByRef Y As Integer)
      X = B.X + CInt(0.5 * B.Width) - 2 * GripUnit - 1
      Y = B.Bottom - Padding - 0 * GripUnit
    End Sub

#End Region

#Region "paint functions"
    Public Shared Sub DrawGrip(ByVal G As Graphics, ByVal grip As EH_DataItemGrip)
      Dim T As Rectangle = grip.m_box

      ' The bitmap goes at the box's top-left corner and the method returns. Using disposes the
      ' image after drawing.
      If grip.m_type = EH_DataItemGripType.CollapseNear Then
        Using img As Bitmap = My.Resources.Structure_CollapseNear_15x15
          G.DrawImage(img, T.X, T.Y, 15, 15)
        End Using
        Return
      End If

      ' A collapse arrow's tip touches the box side facing the item, and its body fills the box.
      ' An expand arrow's tip sits 3 * GripUnit in from that side, so it points away from the item
      ' and its tail ends GripUnit past the box.
      Dim P As GraphicsPath = Nothing
      Dim x As Integer = CInt(0.5 * (T.Left + T.Right))
      Dim y As Integer = CInt(0.5 * (T.Top + T.Bottom))

      Select Case grip.m_direction

        Case EH_DataItemDirection.L
          Select Case grip.m_type
            Case EH_DataItemGripType.CollapseFar
              P = HorizontalArrow(New Point(T.Right, y), False)
            Case EH_DataItemGripType.Expand
              P = HorizontalArrow(New Point(T.Right - 3 * GripUnit, y), True)
          End Select
        Case EH_DataItemDirection.R
          Select Case grip.m_type
            Case EH_DataItemGripType.CollapseFar
              P = HorizontalArrow(New Point(T.Left, y), True)
            Case EH_DataItemGripType.Expand
              P = HorizontalArrow(New Point(T.Left + 3 * GripUnit, y), False)
          End Select
        Case EH_DataItemDirection.T
          Select Case grip.m_type
            Case EH_DataItemGripType.CollapseFar
              P = VerticalArrow(New Point(x, T.Bottom), False)
            Case EH_DataItemGripType.Expand
              P = VerticalArrow(New Point(x, T.Bottom - 3 * GripUnit), True)
          End Select
        Case EH_DataItemDirection.B
          Select Case grip.m_type
            Case EH_DataItemGripType.CollapseFar
              P = VerticalArrow(New Point(x, T.Top), True)
            Case EH_DataItemGripType.Expand
              P = VerticalArrow(New Point(x, T.Top + 3 * GripUnit), False)
          End Select
      End Select

      ' A direction and type pair not handled above leaves P as Nothing, and nothing is drawn.
      If P Is Nothing Then Return

      ' The outline is drawn over the fill. The path is then disposed here because it is never
      ' returned.
      G.FillPath(Brushes.Black, P)
      G.DrawPath(Pens.Black, P)
      P.Dispose()
     
    End Sub
    ''' <summary>
    ''' Builds a closed seven-point arrow with its tip at T. The head is 2 * GripUnit long and 4 *
    ''' GripUnit tall, and a 2 * GripUnit shaft reaches 4 * GripUnit from the tip. Left = True puts
    ''' the body at larger X, so the arrow points left. With GripUnit 3 the arrow is 12 by 12
    ''' pixels.
    ''' </summary>
    Private Shared Function HorizontalArrow(ByVal T As Point, ByVal Left As Boolean) As GraphicsPath
      Dim D As Integer = CInt(IIf(Left, 1, -1))
      Dim P As New GraphicsPath

      P.AddLines(New Point() {New Point(T.X, T.Y), _
                              New Point(T.X + D * 2 * GripUnit, T.Y - 2 * GripUnit), _
                              New Point(T.X + D * 2 * GripUnit, T.Y - 1 * GripUnit), _
                              New Point(T.X + D * 4 * GripUnit, T.Y - 1 * GripUnit), _
                              New Point(T.X + D * 4 * GripUnit, T.Y + 1 * GripUnit), _
                              New Point(T.X + D * 2 * GripUnit, T.Y + 1 * GripUnit), _
                              New Point(T.X + D * 2 * GripUnit, T.Y + 2 * GripUnit) _
                             })

      P.CloseFigure()
      Return P
    End Function
    ''' <summary>
    ''' The same shape stood upright. Top = True puts the body below T so the arrow points up; False
    ''' points it down.
    ''' </summary>
    Private Shared Function VerticalArrow(ByVal T As Point, ByVal Top As Boolean) As GraphicsPath
      Dim D As Integer = CInt(IIf(Top, 1, -1))
      Dim P As New GraphicsPath

      P.AddLines(New Point() {New Point(T.X, T.Y), _
                              New Point(T.X - 2 * GripUnit, T.Y + D * 2 * GripUnit), _
                              New Point(T.X - 1 * GripUnit, T.Y + D * 2 * GripUnit), _
                              New Point(T.X - 1 * GripUnit, T.Y + D * 4 * GripUnit), _
                              New Point(T.X + 1 * GripUnit, T.Y + D * 4 * GripUnit), _
                              New Point(T.X + 1 * GripUnit, T.Y + D * 2 * GripUnit), _
                              New Point(T.X + 2 * GripUnit, T.Y + D * 2 * GripUnit) _
                             })

      P.CloseFigure()
      Return P
    End Function
#End Region

  End Class
End Namespace
