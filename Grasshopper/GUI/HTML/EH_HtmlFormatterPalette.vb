Namespace GUI.HTML

  ''' <summary>
  ''' The colours of the help pages (see EH_HtmlFormatter.HtmlPaletteTag).
  ''' </summary>
  Public Enum EH_HtmlFormatterPalette
    Black = 0
    White = 1
    Gray = 2
    Red = 3
    Green = 4
    Blue = 5
    Cyan = 6
    Magenta = 7
    Yellow = 8
  End Enum

End Namespace
