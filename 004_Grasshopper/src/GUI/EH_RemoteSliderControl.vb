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
      lblName.Text = target.NickName
      sldValue.Min = target.MinValue(False)
      sldValue.Max = target.MaxValue(False)
      sldValue.Value = target.SliderValue
    End Sub
    Public Function IsTarget(ByVal target As EH_NumberSlider) As Boolean
      Return m_target IsNot Nothing AndAlso m_target Is target
    End Function
    Public Sub UnregisterTarget()
      m_target = Nothing
    End Sub

    Private Sub sldValue_ValueChanged(ByVal sender As EH_Slider, ByVal nValue As Double, ByVal bIntermediate As Boolean) Handles sldValue.ValueChanged
      If m_target Is Nothing Then Return
      m_target.SliderValue = nValue
      m_target.Attributes.OnDisplayExpired()
      m_target.OnSolutionExpired(True)
      EH_InstanceServer.RegenCanvas()
    End Sub

  End Class

End Namespace
