Imports System.Drawing.Drawing2D

Namespace GUI.Canvas

  Partial Public NotInheritable Class EH_Viewport

    ''' <summary>
    ''' A copy of another viewport (see [Set]).
    ''' </summary>
    Public Sub New(ByVal other As EH_Viewport)
      Me.New(New Point(0, 0), 1.0F)
      [Set](other)
    End Sub
    ''' <summary>
    ''' A viewport at zoom 1 with its upper left corner at Target.
    ''' </summary>
    Public Sub New(ByVal Target As Point)
      Me.New(Target, 1.0F)
    End Sub
    Public Sub New(ByVal Target As Point, ByVal Zoom As Single)
      m_Target = Target
      Me.Zoom = Zoom
      m_Size = New Size(5, 5)
      ComputeProjection()
    End Sub

    ''' <summary>
    ''' Rebuilds the projection matrices and the visible region from Target, Zoom and Size. Call it
    ''' after changing any of them and before projecting or painting.
    ''' </summary>
    Public Sub ComputeProjection()
      m_Project = New Matrix(m_Zoom, 0.0F, 0.0F, m_Zoom, m_Target.X, m_Target.Y)
      m_Unproject = m_Project.Clone()
      If m_Unproject.IsInvertible Then m_Unproject.Invert()
      m_ClipCache = UnprojectRectangle(ScreenPort)
    End Sub

    ''' <summary>
    ''' Scrolls so that the canvas point Pt lies in the middle of the control; the zoom stays.
    ''' </summary>
    Public Sub Focus(ByVal Pt As Point)
      Me.CanvasMidPoint = New PointF(Pt.X, Pt.Y)
      ComputeProjection()
    End Sub

  End Class

End Namespace
