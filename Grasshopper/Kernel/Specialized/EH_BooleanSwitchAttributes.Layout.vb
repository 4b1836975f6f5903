Namespace Kernel.Specialized

  Partial Public Class EH_BooleanSwitchAttributes

    Protected m_Owner As EH_BooleanSwitch

    ''' <summary>
    ''' The name box at the pivot is as wide as the nickname; the switch cell of SwitchWidth
    ''' follows on its right. The whole object is 20 px high.
    ''' </summary>
    Public Overrides Function PerformLayout() As Boolean
      Dim nameWidth As Single = 20.0F
      If m_Owner IsNot Nothing Then nameWidth = Math.Max(20.0F, EH_FontServer.StringWidth(m_Owner.NickName, EH_FontServer.Standard) + 10.0F)

      m_Extents = New RectangleF(Pivot.X, Pivot.Y, nameWidth + SwitchWidth, 20.0F)
      m_ObjectBox = m_Extents

      OnDisplayExpired()
      Return MyBase.PerformLayout()
    End Function

  End Class

End Namespace
