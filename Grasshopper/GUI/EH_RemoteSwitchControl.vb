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
      m_target = target
      If target Is Nothing Then Return
      AddHandler target.ObjectChanged, AddressOf Target_ObjectChanged
      Target_ObjectChanged(target, target, EH_ObjectEventType.unknown)
    End Sub
    Public Function IsTarget(ByVal target As EH_BooleanSwitch) As Boolean
      Return m_target IsNot Nothing AndAlso m_target Is target
    End Function
    Public Sub UnregisterTarget()
      If m_target IsNot Nothing Then RemoveHandler m_target.ObjectChanged, AddressOf Target_ObjectChanged
      m_target = Nothing
    End Sub

    ''' <summary>
    ''' Shows the switch as the canvas object holds it; the check change it causes finds the
    ''' values equal and sets nothing.
    ''' </summary>
    Private Sub Target_ObjectChanged(ByVal sender As IEH_DefinitionObject, ByVal source As IEH_DefinitionObject, ByVal type As EH_ObjectEventType)
      chkValue.Text = m_target.NickName
      chkValue.Checked = m_target.SwitchValue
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
