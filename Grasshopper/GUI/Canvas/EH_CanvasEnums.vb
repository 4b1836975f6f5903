Namespace GUI.Canvas

  ''' <summary>
  ''' What a canvas object answers to a mouse or key event. Capture makes it the active object
  ''' that receives the following events, Release hands them back to the canvas.
  ''' </summary>
  Public Enum EH_ObjectResponse
    Ignore = 0
    HandledButNoCaptureRequired = 1
    Handled = 2
    Capture = 3
    Release = 4
  End Enum

  ''' <summary>
  ''' Colour scheme of an EH_UI_Box.
  ''' </summary>
  Public Enum EH_Box_Palette
    Black = 0
    White = 1
    [Error] = 2
    Warning = 3
    Message = 4
    Info = 5
    TextPanel = 6
  End Enum

  Public Enum EH_Box_TextOrientation
    Horizontal = 0
    Vertical = 1
  End Enum

  ''' <summary>
  ''' Render passes of the canvas, painted in this order: wires below, objects on top.
  ''' </summary>
  Public Enum EH_CanvasChannel
    Wires = 0
    Objects = 1
  End Enum

  ''' <summary>
  ''' Edge or corner of a box border.
  ''' </summary>
  Public Enum EH_BorderIndex
    None = 0
    Left = 1
    Top = 2
    Right = 3
    Bottom = 4
    TopLeft = 5
    TopRight = 6
    BottomLeft = 7
    BottomRight = 8
    All = 9
  End Enum

  ''' <summary>
  ''' Side of a grip a wire leaves from.
  ''' </summary>
  Public Enum EH_WireDirection
    Left = 0
    Right = 1
  End Enum

  ''' <summary>
  ''' Static wires connect two parameters; dynamic wires follow the mouse while wiring.
  ''' </summary>
  Public Enum EH_ConnectionType
    [Static] = 0
    Dynamic = 1
  End Enum

End Namespace
