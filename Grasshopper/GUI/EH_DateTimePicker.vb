' Declares EH_DateTimePicker, whose handler for its base Load event performs no work.
Namespace GUI
Public Class EH_DateTimePicker

   Private Sub EH_DateTimePicker_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


   End Sub

End Class
End Namespace
