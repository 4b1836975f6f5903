Imports System.Drawing
Imports System.Windows.Forms
Imports Grasshopper.GUI.Canvas

Namespace GUI

  ''' <summary>
  ''' A mouse event on the canvas, with the location both in control pixels and in canvas
  ''' coordinates (unprojected through the viewport at the time of the event).
  ''' </summary>
  Public Class EH_CanvasMouseEvent
    Inherits EventArgs

    Protected m_Button As MouseButtons
    Protected m_ControlLocation As Point
    Protected m_CanvasLocation As PointF

    Public Sub New(ByVal Viewport As EH_Viewport, ByVal e As MouseEventArgs)
      m_Button = e.Button
      m_ControlLocation = e.Location
      m_CanvasLocation = Viewport.UnprojectPoint(New PointF(e.X, e.Y))
    End Sub

    Public ReadOnly Property Button() As MouseButtons
      Get
        Return m_Button
      End Get
    End Property
    Public ReadOnly Property ControlLocation() As Point
      Get
        Return m_ControlLocation
      End Get
    End Property
    Public ReadOnly Property CanvasLocation() As PointF
      Get
        Return m_CanvasLocation
      End Get
    End Property
    Public ReadOnly Property CanvasX() As Single
      Get
        Return m_CanvasLocation.X
      End Get
    End Property
    Public ReadOnly Property CanvasY() As Single
      Get
        Return m_CanvasLocation.Y
      End Get
    End Property

  End Class

End Namespace
