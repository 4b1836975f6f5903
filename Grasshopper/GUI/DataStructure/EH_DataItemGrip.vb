' Holds a small grip rectangle that EH_GripPainter.GripRec places from an owner box, grip type and
' direction, and hit-tests points against it.
Imports System.Drawing

Namespace GUI.DataStructure

  Public Class EH_DataItemGrip

    Public m_box As Rectangle = Rectangle.Empty
    Public m_type As EH_DataItemGripType = EH_DataItemGripType.Expand
    Public m_direction As EH_DataItemDirection = EH_DataItemDirection.Unset
#Region "Constructors / destructor"
    Public Sub New(ByVal OwnerBox As Rectangle, ByVal Type As EH_DataItemGripType, ByVal Dir As EH_DataItemDirection)
      m_box = EH_GripPainter.GripRec(OwnerBox, Dir, Type)
      m_type = Type
      m_direction = Dir
    End Sub

#End Region

    ''' <summary>
    ''' The hit test is inclusive and pads the grip by 2 pixels on each side: for X=10 and Width=8,
    ''' any X from 8 to 20 passes.
    ''' </summary>
    Public Function Contains(ByVal pt As Point) As Boolean

      If (pt.X < m_box.X - 2) Then Return False
      If (pt.X > m_box.Right + 2) Then Return False

      If (pt.Y < m_box.Y - 2) Then Return False
      If (pt.Y > m_box.Bottom + 2) Then Return False

      Return True

    End Function
    ''' <summary>
    ''' Same padded test for floating-point points, so X=20.5 fails in that example.
    ''' </summary>
    Public Function Contains(ByVal pt As PointF) As Boolean

      If (pt.X < m_box.X - 2) Then Return False
      If (pt.X > m_box.Right + 2) Then Return False

      If (pt.Y < m_box.Y - 2) Then Return False
      If (pt.Y > m_box.Bottom + 2) Then Return False

      Return True

    End Function

  End Class

End Namespace
