Namespace GUI.Colours

  ''' <summary>
  ''' The colour model the colour picker edits in.
  ''' </summary>
  Public Enum EH_ColourPickerMode
    RGB = 0
    HSV = 1
  End Enum

  ''' <summary>
  ''' Kind of colour change: while dragging (dynamic) or when the edit is let go (semipermanent).
  ''' </summary>
  Public Enum EH_ColourPickerEventType
    unset = 0
    dynamic = 1
    semipermanent = 2
  End Enum

  ''' <summary>
  ''' State of one colour bucket of EH_MultiColourPalette.
  ''' </summary>
  Public Enum EH_ColourBucketState
    Blank = 0
    Active = 1
    Selected = 2
  End Enum

End Namespace
