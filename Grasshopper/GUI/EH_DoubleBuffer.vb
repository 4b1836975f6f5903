' Allocates a double-buffered drawing surface for a control. Any incoming buffer reference is
' dropped first. Areas under 2 pixels in height or width are refused. Otherwise the buffer is
' allocated from the application's shared buffered-graphics context, over the control's own
' Graphics, at the size and position of Region.
Imports System.Drawing
Imports System.Windows.Forms

Namespace GUI
Public NotInheritable Class EH_DoubleBuffer

  Private Sub New()

  End Sub

  Public Shared Function Create(ByVal sender As Control, ByRef pGraphics As BufferedGraphics, ByRef pBuffer As BufferedGraphicsContext, ByVal Region As Rectangle) As EH_DoubleBufferResult

    If (pGraphics IsNot Nothing) Then
      pGraphics = Nothing
    End If

    If (Region.Height < 2) Then
      Return EH_DoubleBufferResult.InvalidClientArea
    End If

    If (Region.Width < 2) Then
      Return EH_DoubleBufferResult.InvalidClientArea
    End If

    pBuffer = BufferedGraphicsManager.Current
    pGraphics = pBuffer.Allocate(sender.CreateGraphics, Region)

    Return EH_DoubleBufferResult.Success


  End Function

End Class
End Namespace
