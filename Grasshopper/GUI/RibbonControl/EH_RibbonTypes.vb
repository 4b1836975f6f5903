Namespace GUI.RibbonControl

  ''' <summary>
  ''' An object of the ribbon that can take the mouse (tabs, panels). It is held as the active
  ''' object of EH_RibbonMouseEventArgs and EH_RibbonControl.
  ''' </summary>
  Public Interface IEH_RibbonInteractiveObject
  End Interface

  ''' <summary>
  ''' What a ribbon object did with a mouse event.
  ''' </summary>
  Public Enum EH_RibbonMouseEvent
    Ignored = 0
    Handled = 1
    Handled_Redraw = 2
  End Enum

End Namespace
