Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace GUI.RibbonControl

  ''' <summary>
  ''' Colour, brush and shape helpers shared by the ribbon and other controls.
  ''' </summary>
  Public NotInheritable Class EH_RibbonPainter

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Centred text, both ways, on one line.
    ''' </summary>
    Public Shared ReadOnly Property Format_Center() As StringFormat
      Get
        Dim f As New StringFormat(StringFormatFlags.NoWrap)
        f.Alignment = StringAlignment.Center
        f.LineAlignment = StringAlignment.Center
        f.Trimming = StringTrimming.EllipsisCharacter
        Return f
      End Get
    End Property

    ''' <summary>
    ''' Multiplies the red, green and blue channels by factor (clamped to 0..255); alpha stays.
    ''' </summary>
    Public Shared Function ScaleColour(ByVal c As Color, ByVal factor As Double) As Color
      Return Color.FromArgb(c.A, Clamp(c.R * factor), Clamp(c.G * factor), Clamp(c.B * factor))
    End Function

    ''' <summary>
    ''' Adds offset to the red, green and blue channels (clamped to 0..255); alpha stays.
    ''' </summary>
    Public Shared Function OffsetColour(ByVal c As Color, ByVal offset As Integer) As Color
      Return Color.FromArgb(c.A, Clamp(CInt(c.R) + offset), Clamp(CInt(c.G) + offset), Clamp(CInt(c.B) + offset))
    End Function

    Private Shared Function Clamp(ByVal v As Double) As Integer
      Return Convert.ToInt32(Math.Max(0.0, Math.Min(255.0, v)))
    End Function

    ''' <summary>
    ''' Vertical gradient for the pane of the active tab, lighter at the top.
    ''' </summary>
    Public Shared Function TabPaneBrush(ByVal area As Rectangle, ByVal base As Color) As Brush
      If area.Width < 1 OrElse area.Height < 1 Then Return New SolidBrush(base)
      Return New LinearGradientBrush(area, OffsetColour(base, 25), OffsetColour(base, -10), LinearGradientMode.Vertical)
    End Function

    ''' <summary>
    ''' Outline of the active tab: its grip on top of its pane, as one closed path.
    ''' </summary>
    Public Shared Function TabOuterBorder(ByVal grip As Rectangle, ByVal pane As Rectangle) As GraphicsPath
      Dim path As New GraphicsPath()
      path.AddLine(pane.Left, pane.Top, grip.Left, pane.Top)
      path.AddLine(grip.Left, pane.Top, grip.Left, grip.Top)
      path.AddLine(grip.Left, grip.Top, grip.Right, grip.Top)
      path.AddLine(grip.Right, grip.Top, grip.Right, pane.Top)
      path.AddLine(grip.Right, pane.Top, pane.Right, pane.Top)
      path.AddLine(pane.Right, pane.Top, pane.Right, pane.Bottom)
      path.AddLine(pane.Right, pane.Bottom, pane.Left, pane.Bottom)
      path.CloseFigure()
      Return path
    End Function

  End Class

End Namespace
