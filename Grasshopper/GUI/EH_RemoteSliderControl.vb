Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Specialized
Imports Grasshopper.Plugin

Namespace GUI

  ''' <summary>
  ''' One row of the remote control dock bar: the nickname and a slider bound to a number slider
  ''' on the canvas. Moving it sets the slider's value and expires the solution.
  ''' </summary>
  Public Class EH_RemoteSliderControl
    Inherits UserControl

    Protected m_target As EH_NumberSlider
    Protected WithEvents lblName As Label
    Protected WithEvents sldValue As EH_Slider

    Public Sub New()
      lblName = New Label() With {.Dock = DockStyle.Left, .Width = 80, .TextAlign = ContentAlignment.MiddleLeft, .AutoEllipsis = True}
      sldValue = New EH_Slider() With {.Dock = DockStyle.Fill}
      Controls.Add(sldValue)
      Controls.Add(lblName)
      Height = 22
    End Sub

    Public Sub RegisterTarget(ByVal target As EH_NumberSlider)
      m_target = target
      If target Is Nothing Then Return
      AddHandler target.ObjectChanged, AddressOf Target_ObjectChanged
      Target_ObjectChanged(target, target, EH_ObjectEventType.unknown)
    End Sub
    Public Function IsTarget(ByVal target As EH_NumberSlider) As Boolean
      Return m_target IsNot Nothing AndAlso m_target Is target
    End Function
    Public Sub UnregisterTarget()
      If m_target IsNot Nothing Then RemoveHandler m_target.ObjectChanged, AddressOf Target_ObjectChanged
      m_target = Nothing
    End Sub

    ''' <summary>
    ''' Shows the slider as the canvas object holds it: name, limits, type and digits, value.
    ''' </summary>
    Private Sub Target_ObjectChanged(ByVal sender As IEH_DefinitionObject, ByVal source As IEH_DefinitionObject, ByVal type As EH_ObjectEventType)
      lblName.Text = m_target.NickName
      sldValue.Min = m_target.MinValue(False)
      sldValue.Max = m_target.MaxValue(False)
      If m_target.SliderType = EH_NumberSlider.EH_NumberSliderType.FloatingPoint AndAlso m_target.Digits > 0 Then
        sldValue.NumericFormat = "#0." & New String("0"c, m_target.Digits)
      Else
        sldValue.NumericFormat = "#0"
      End If
      sldValue.Value = m_target.SliderValue
    End Sub

    Private Sub sldValue_ValueChanged(ByVal sender As EH_Slider, ByVal nValue As Double, ByVal bIntermediate As Boolean) Handles sldValue.ValueChanged
      If m_target Is Nothing Then Return
      m_target.SliderValue = nValue
      sldValue.Value = m_target.SliderValue
      m_target.Attributes.OnDisplayExpired()
      m_target.OnSolutionExpired(True)
      EH_InstanceServer.RegenCanvas()
    End Sub

  End Class

End Namespace
