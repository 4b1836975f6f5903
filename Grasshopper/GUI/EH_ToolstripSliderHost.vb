' Hosts a new EH_Slider as a ToolStrip item. Slider returns the hosted control typed as EH_Slider,
' or Nothing when the hosted control is absent or of another type.
Imports System.Windows.Forms

Namespace GUI
  Public Class EH_ToolstripSliderHost
    Inherits ToolStripControlHost

    Public Sub New()
      MyBase.New(New EH_Slider, "Slider")
    End Sub

    Public ReadOnly Property Slider() As EH_Slider
      Get
        Dim myControl As Control = Control
        If myControl Is Nothing Then Return Nothing
        If TypeOf myControl Is EH_Slider Then
          Return CType(myControl, EH_Slider)
        Else
          Return Nothing
        End If
      End Get
    End Property
  End Class
End Namespace
