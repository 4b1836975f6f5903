Namespace GUI

  ''' <summary>
  ''' A panel that paints through a back buffer, so its owner-drawn content does not flicker.
  ''' </summary>
  Public Class EH_DoubleBufferedPanel
    Inherits Panel

    Public Sub New()
      SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
    End Sub

  End Class

End Namespace
