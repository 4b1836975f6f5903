' A horizontal slider control that holds a value between Min and Max, paints an optional ticked
' rail and a grip box labelled with the formatted value, and lets the left mouse button set or
' drag that value. All painting happens in OnPaintBackground: the rail comes from ComputeRail and
' ComputeTicks, then the grip rectangle from ComputeGrip is drawn and cached in m_rGrip. The mouse
' handlers read that cached rectangle to tell a press on the grip from a press elsewhere, and use
' the rail width to turn pixel travel into value change. ValueChanged is raised during a drag with
' IsIntermediate True, and once more on release with it False.
Imports System.Drawing.Drawing2D

Imports Grasshopper.Kernel
Imports Grasshopper.GUI.RibbonControl

Namespace GUI
  Partial Public Class EH_Slider

    'Range parameters.
    Protected m_min As Double = 0.0R
    Protected m_max As Double = 1.0R
    ''' <summary>
    ''' Values set through Value or ValueF are stored as given; clamping to Min..Max happens only in
    ''' the mouse paths.
    ''' </summary>
    Protected m_val As Double = 0.5R

    ''' <summary>
    ''' Number of tick intervals; ComputeTicks produces one more tick position than this.
    ''' </summary>
    Protected m_tf As Integer = 10

    Protected m_numericformat As String = "##0.00"
    ''' <summary>
    ''' Composite format that wraps the number already formatted by m_numericformat; used for the
    ''' grip label and for sizing the grip.
    ''' </summary>
    Protected m_displayformat As String = "{0}"

    Protected m_DrawRail As Boolean = True

    Protected m_GripBackColor As Color = SystemColors.Window
    Protected m_GripForeColor As Color = SystemColors.WindowText


    Public Sub New()
      InitializeComponent()

      'Set Standard UserControl type base style flags.
      SetStyle(ControlStyles.Selectable, True)
    End Sub
    Public Property Min As Double
      Get
        Return m_min
      End Get
      Set(value As Double)
        m_min = value
      End Set
    End Property
    Public Property Max As Double
      Get
        Return m_max
      End Get
      Set(value As Double)
        m_max = value
      End Set
    End Property
    Public Property Value As Double
      Get
        Return m_val
      End Get
      Set(value As Double)
        m_val = value
        ' Only this setter repaints; changing Min, Max, ValueF, formats or colours needs a
        ' separate Refresh to show.
        Refresh()
      End Set
    End Property
    Public Property ValueF As Single
      Get
        Return Convert.ToSingle(m_val)
      End Get
      Set(value As Single)
        m_val = value
      End Set
    End Property

    Public Property NumericFormat As String
      Get
        Return m_numericformat
      End Get
      Set(value As String)
        m_numericformat = value
      End Set
    End Property
    Public Property DisplayFormat As String
      Get
        Return m_displayformat
      End Get
      Set(value As String)
        m_displayformat = value
      End Set
    End Property
    Public Property GripBackColor As Color
      Get
        Return m_GripBackColor
      End Get
      Set(value As Color)
        m_GripBackColor = value
      End Set
    End Property
    Public Property GripForeColor As Color
      Get
        Return m_GripForeColor
      End Get
      Set(value As Color)
        m_GripForeColor = value
      End Set
    End Property
    Public Property DrawRail As Boolean
      Get
        Return m_DrawRail
      End Get
      Set(value As Boolean)
        m_DrawRail = value
      End Set
    End Property
    Public Property TickFrequency As Integer
      Get
        Return m_tf
      End Get
      Set(value As Integer)
        ' Values below 2 are raised to 2, so at least three ticks are drawn; for example, setting
        ' 0 stores 2.
        m_tf = Math.Max(value, 2)
      End Set
    End Property

#Region "Computational functions"
    ''' <summary>
    ''' Sizes the grip from labels for values just beyond each end of the range, so longer labels
    ''' still fit; with Min 0, Max 1 and "##0.00" it measures "-3.14" and "4.14". It adds 6 px of
    ''' width and 1 px of height as padding.
    ''' </summary>
    Protected Function ComputeTagSize() As Size
      Dim txtmin As SizeF = EH_FontServer.MeasureString(([String].Format(DisplayFormat, (Min - Math.PI).ToString(NumericFormat))), Font)
      Dim txtmax As SizeF = EH_FontServer.MeasureString(([String].Format(DisplayFormat, (Max + Math.PI).ToString(NumericFormat))), Font)

      Dim nWidth As Single = Math.Max(txtmin.Width, txtmax.Width)
      Dim nHeight As Single = Math.Max(txtmin.Height, txtmax.Height)

      Return New Size(Convert.ToInt32(Math.Floor(nWidth) + 6), Convert.ToInt32(Math.Floor(nHeight) + 1))
    End Function
    Protected Function ComputeParam() As Double
      ' Equal bounds would divide by zero, so the grip is placed at the left end instead.
      If Max = Min Then Return 0.0R

      ' Normalised position, e.g. Min 0, Max 10, Value 2.5 gives 0.25; values outside the range
      ' give results outside 0..1.
      Return (Value - Min) / (Max - Min)
    End Function
    ''' <summary>
    ''' The grip is as wide as the tag and at most 4 px taller, centred vertically. It slides across
    ''' the domain minus the grip width minus 5, starting 2 px in. For example, a 200 px client
    ''' gives a 198 px domain at X 1; a 50 px grip leaves 143 px, and param 0.5 gives px 72 (71.5
    ''' rounds to even), so the grip sits at X 73.
    ''' </summary>
    Protected Function ComputeGrip() As Rectangle
      Dim rDomain As Rectangle = ClientRectangle
      rDomain.Inflate(-1, -1)
      rDomain.Height -= 1


      Dim sTag As Size = ComputeTagSize()
      Dim rGrip As Rectangle = rDomain
      rGrip.Width = sTag.Width
      If rGrip.Height > sTag.Height + 4 Then
        rGrip.Height = sTag.Height + 4
        rGrip.Y = rDomain.Height \ 2 - rGrip.Height \ 2
      End If

      Dim nDomainWidth As Integer = rDomain.Width - 5 - rGrip.Width
      Dim px As Integer = Convert.ToInt32(nDomainWidth * ComputeParam()) + 2

      rGrip.Offset(px, 0)

      Return rGrip
    End Function
    ''' <summary>
    ''' A zero-height line through the vertical centre, inset by half the tag width plus 2 on each
    ''' side, so its ends lie close to where the grip's centre sits at Min and Max.
    ''' </summary>
    Protected Function ComputeRail() As Rectangle
      Dim sTag As Size = ComputeTagSize()
      Dim nMargin As Integer = Convert.ToInt32(2 + sTag.Width / 2)
      Dim cy As Integer = ClientRectangle.Y + ClientSize.Height \ 2

      Return Rectangle.FromLTRB(ClientRectangle.X + nMargin, cy, ClientRectangle.Right - nMargin, cy)
    End Function
    ''' <summary>
    ''' Returns m_tf + 1 evenly spaced x positions from domain.X to domain.X + Width + 1; with X 20,
    ''' Width 99 and 10 intervals the ticks fall at 20, 30, …, 120.
    ''' </summary>
    Protected Function ComputeTicks(domain As Rectangle) As Integer()
      Dim nTicks(m_tf) As Integer
      For i As Integer = 0 To m_tf
        Dim t As Double = i / m_tf
        Dim x As Integer = Convert.ToInt32(domain.X + t * (domain.Width + 1))

        nTicks(i) = x
      Next

      Return nTicks
    End Function
    ''' <summary>
    ''' Maps x along the rail linearly onto Min..Max and clamps; with a rail at X 20 and 100 px
    ''' wide, Min 0, Max 10, a press at x 70 gives 5.
    ''' </summary>
    Protected Function ComputeValueAt(loc As Point) As Double
      Dim rRail As Rectangle = ComputeRail()

      Dim t As Double = (loc.X - rRail.X) / rRail.Width
      t = Min + t * (Max - Min)
      t = Math.Max(t, Min)
      t = Math.Min(t, Max)

      Return t
    End Function

#End Region


#Region "Drawing methods"
    ''' <summary>
    ''' OnPaint is empty, so the whole control is drawn here; the rail is drawn first so the grip
    ''' covers it.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
      e.Graphics.Clear(BackColor)

      OnDrawRail(e)
      OnDrawGrip(e)
    End Sub
    Protected Overrides Sub OnPaint(e As PaintEventArgs)

    End Sub
    Protected Sub OnDrawRail(e As PaintEventArgs)
      If DrawRail = False Then Return

      Dim rDomain As Rectangle = ComputeRail()
      ' Darker and lighter shades of BackColor give the rail and ticks an engraved look.
      Dim penShadow As Pen = New Pen(EH_RibbonPainter.ScaleColour(BackColor, 0.6R))
      Dim penHighlight As Pen = New Pen(EH_RibbonPainter.ScaleColour(BackColor, 1.4R))

      Dim xTicks() As Integer = ComputeTicks(rDomain)
      For i As Integer = 0 To xTicks.Length - 1
        e.Graphics.DrawLine(penHighlight, xTicks(i), rDomain.Y - 3, xTicks(i), rDomain.Y + 2)
      Next

      e.Graphics.DrawLine(penShadow, rDomain.X, rDomain.Y - 1, rDomain.Right, rDomain.Y - 1)
      e.Graphics.DrawLine(penHighlight, rDomain.X, rDomain.Y, rDomain.Right, rDomain.Y)

      ' Shadow ticks, one pixel left of the highlight ticks, are drawn last so they sit on top of
      ' the rail lines.
      For i As Integer = 0 To xTicks.Length - 1
        e.Graphics.DrawLine(penShadow, xTicks(i) - 1, rDomain.Y - 3, xTicks(i) - 1, rDomain.Y + 2)
      Next

      penShadow.Dispose()
      penHighlight.Dispose()
    End Sub
    Protected Sub OnDrawGrip(e As PaintEventArgs)
      Dim solidForeground As New SolidBrush(GripForeColor)
      Dim solidBackground As Brush = Nothing

      Dim solidShadow As New SolidBrush(Color.FromArgb(50, Color.Black))

      Dim rGrip As Rectangle = Nothing
      Dim penBorder As Pen = Nothing
      Dim penShadow As New Pen(solidShadow)

      ' When disabled the grip takes the control's background fill and a darker border instead of
      ' the grip colours.
      If Enabled Then
        penBorder = New Pen(GripForeColor)
        solidBackground = New SolidBrush(GripBackColor)
      Else
        penBorder = New Pen(EH_RibbonPainter.ScaleColour(BackColor, 0.5R))
        solidBackground = New SolidBrush(BackColor)
      End If

      ' This cached rectangle is what MouseDown hit-tests, so it only reflects the last paint.
      m_rGrip = ComputeGrip()
      rGrip = m_rGrip

      Dim rShadow As Rectangle = m_rGrip
      ' A semi-transparent black copy offset by 2 px gives the grip a drop shadow.
      rShadow.Offset(2, 2)
      e.Graphics.FillRectangle(solidShadow, rShadow)

      e.Graphics.FillRectangle(solidBackground, rGrip)
      e.Graphics.DrawRectangle(penShadow, rGrip.X, rGrip.Y, rGrip.Width - 1, rGrip.Height - 1)
      e.Graphics.DrawRectangle(penBorder, rGrip)
      Dim sfFormat As StringFormat
      Dim sTag As String = String.Format(DisplayFormat, Value.ToString(Me.NumericFormat))
      sfFormat = New StringFormat(StringFormatFlags.NoWrap)
      sfFormat.Alignment = StringAlignment.Center
      sfFormat.LineAlignment = StringAlignment.Center
      If Enabled Then
        ' Enabled text is nudged down one pixel within the grip.
        rGrip.Y = rGrip.Y + 1
        e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit
        e.Graphics.DrawString(sTag, Font, solidForeground, rGrip, sfFormat)
      Else
        ControlPaint.DrawStringDisabled(e.Graphics, sTag, Font, BackColor, rGrip, sfFormat)
      End If

      'Dispose of GDI+ resources.
      solidShadow.Dispose()
      solidForeground.Dispose()
      solidBackground.Dispose()
      penBorder.Dispose()
      penShadow.Dispose()
    End Sub

#End Region

#Region "Events and Handlers"

    Public Event ValueChanged(sender As EH_Slider, nValue As Double, bIntermediate As Boolean)
    ''' <summary>
    ''' Reports the current IsIntermediate state, so callers can tell drag updates from the final
    ''' release.
    ''' </summary>
    Public Sub OnValueChanged()
      RaiseEvent ValueChanged(Me, Value, IsIntermediate)
    End Sub

#End Region

#Region "Mouse Interaction"
    Protected m_rGrip As Rectangle = Rectangle.Empty

    Protected m_bDrag As Boolean = False
    Protected m_bDragStart As Point = Point.Empty
    Protected m_bDragValue As Double = Double.NaN
    ''' <summary>
    ''' True only while a left-button drag is under way.
    ''' </summary>
    Public ReadOnly Property IsIntermediate As Boolean
      Get
        If m_bDrag Then Return True
        Return False
      End Get
    End Property

    ''' <summary>
    ''' A left press outside the grip (grown by 2 px) jumps the value to the pointer; pressing on
    ''' the grip does not move it. Either way the press point and value are stored as the base for
    ''' relative dragging. Any other button clears the drag state.
    ''' </summary>
    Private Sub EH_Slider_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
      If Not [Focused] Then
        Dim ev As New EventArgs()
        InvokeGotFocus(Me, ev)
      End If

      Select Case e.Button
        Case System.Windows.Forms.MouseButtons.Left
          m_bDrag = True
          Dim rTest As Rectangle = m_rGrip
          rTest.Inflate(2, 2)
          If Not rTest.Contains(e.Location) Then
            Value = ComputeValueAt(e.Location)
            OnValueChanged()
            Refresh()
          End If

          m_bDragStart = e.Location
          m_bDragValue = Value

        Case Else
          m_bDrag = False
          m_bDragStart = Point.Empty
          m_bDragValue = Double.NaN
      End Select
    End Sub
    Private Sub EH_Slider_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
      Select Case e.Button
        Case System.Windows.Forms.MouseButtons.Left
          If m_bDrag Then
            ' The value moves from the value at the press by the pointer's travel since the press.
            ' Each move reports IsIntermediate as True.
            Dim rRail As Rectangle = ComputeRail()
            ' Example: Min 0, Max 10, a 100 px rail, start value 4 and 25 px of travel give 4 +
            ' 0.25 × 10 = 6.5.
            Dim t As Double = m_bDragValue + (e.X - m_bDragStart.X) / rRail.Width * (Max - Min)
            t = Math.Max(t, Min)
            t = Math.Min(t, Max)
            Value = t
            Refresh()
            OnValueChanged()
          End If

        Case Else
      End Select
    End Sub
    Private Sub EH_Slider_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp
      Select Case e.Button
        Case System.Windows.Forms.MouseButtons.Left
          ' The drag state is cleared before raising the event, so the final notification reports
          ' IsIntermediate False; it is raised even when the value did not change.
          m_bDrag = False
          m_bDragStart = Point.Empty
          m_bDragValue = Double.NaN
          OnValueChanged()


        Case Else
      End Select
    End Sub
    Private Sub EH_Slider_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
      ' Rail, ticks and grip are all derived from the client size, so the control is repainted on
      ' any resize.
      Invalidate()
    End Sub
#End Region

  End Class
End Namespace
