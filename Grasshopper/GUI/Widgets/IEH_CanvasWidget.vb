Imports System.Drawing
Imports Grasshopper.GUI.Canvas

Namespace GUI.Widgets

  ''' <summary>
  ''' A widget drawn over the canvas at a spot given as a fraction of the viewport.
  ''' </summary>
  Public Interface IEH_CanvasWidget
    ReadOnly Property Name() As String
    Property Visible() As Boolean
    Property Ratio() As SizeF
    Property Size() As Size
    Sub Render(ByVal Canvas As EH_Canvas)
  End Interface

End Namespace
