Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Specialized
Imports Grasshopper.Plugin

Namespace GUI

  ''' <summary>
  ''' One row of the remote control dock bar: a check box bound to a boolean switch on the canvas.
  ''' Toggling it sets the switch and expires the solution.
  ''' </summary>
  Public Class EH_RemoteSwitchControl
    Inherits UserControl

    Protected m_target As EH_BooleanSwitch
    Protected WithEvents chkValue As CheckBox

    Public Sub New()
      chkValue = New CheckBox() With {.Dock = DockStyle.Fill, .AutoEllipsis = True}
      Controls.Add(chkValue)
      Height = 22
    End Sub

    Public Sub RegisterTarget(ByVal target As EH_BooleanSwitch)
      m_target = Nothing
      If target Is Nothing Then Return
      chkValue.Text = target.NickName
      chkValue.Checked = target.SwitchValue
      m_target = target
    End Sub
    Public Function IsTarget(ByVal target As EH_BooleanSwitch) As Boolean
      Return m_target IsNot Nothing AndAlso m_target Is target
    End Function
    Public Sub UnregisterTarget()
      m_target = Nothing
    End Sub

    Private Sub chkValue_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkValue.CheckedChanged
      If m_target Is Nothing Then Return
      If m_target.SwitchValue = chkValue.Checked Then Return
      m_target.SwitchValue = chkValue.Checked
      m_target.Attributes.OnDisplayExpired()
      m_target.OnSolutionExpired(True)
      EH_InstanceServer.RegenCanvas()
    End Sub

  End Class

End Namespace
