Imports System.Windows.Forms

Namespace GUI.Canvas

  ''' <summary>
  ''' An object that takes mouse and key events from the canvas.
  ''' </summary>
  Public Interface IEH_ResponsiveCanvasObject
    ''' <summary>
    ''' Key handlers receive the control's plain KeyEventArgs, with no canvas location attached.
    ''' </summary>
    Function RespondToKeyDown(ByVal sender As EH_Canvas, ByVal e As KeyEventArgs) As EH_ObjectResponse
    Function RespondToKeyUp(ByVal sender As EH_Canvas, ByVal e As KeyEventArgs) As EH_ObjectResponse
    ''' <summary>
    ''' Mouse handlers get EH_CanvasMouseEvent, whose CanvasLocation can be tested against canvas
    ''' geometry directly, because the viewport was applied when the event was built.
    ''' </summary>
    Function RespondToMouseDoubleClick(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
    Function RespondToMouseDown(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
    Function RespondToMouseMove(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
    Function RespondToMouseUp(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
  End Interface

End Namespace
