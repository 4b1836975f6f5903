' Draws a bar graph component on the canvas. Layout pins the extents to the pivot with a 50-pixel
' minimum, insets the object box by 5 pixels and drops the cached box shape. Render draws incoming
' wires on the Wires channel. On the Objects channel it draws the cached box, a translucent fill,
' the bars as a single filled stepped path, dashed percentage lines and an outline.
' SolveScaleSeries sets the vertical axis: the largest bar's share of the volatile data picks a
' tick series from ScaleSeries, and the ratio of that share to the series top becomes the factor
' applied to the bar heights. Boxes under 100 pixels in either direction plot over the whole
' object box and skip the axis labels.
Option Strict On

Imports System
Imports System.Drawing

Imports Grasshopper.Kernel
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.GUI
Imports Grasshopper.Kernel.Attributes

Imports System.Collections.Generic

Namespace Kernel.Specialized
  Partial Public Class EH_BarGraphAttributes
    Inherits EH_Attributes

#Region " Private fields "

    '''<summary>
    '''Rendering cache
    '''</summary>
    Protected render_graphbox As EH_UI_Box

#End Region

#Region " Constructor and duplication "

    ''' <summary>
    ''' Starts with 150×150 extents at the origin; the object box equals the extents until
    ''' PerformLayout moves them to the pivot and insets them.
    ''' </summary>
    Public Sub New(ByVal nOwner As EH_BarGraph)
      ASSERT(nOwner IsNot Nothing, "Attributes cannot be constructed with a null-reference")
      m_Owner = nOwner
      m_Extents = New Rectangle(0, 0, 150, 150)
      m_ObjectBox = m_Extents
    End Sub
    Public Overrides Function Duplicate() As IEH_Attributes
      Dim rec As New EH_BarGraphAttributes(m_Owner)
      rec.CopyDefaultData(Me)
      Return rec
    End Function

#End Region

#Region " Properties "
    Public Overrides Property Owner() As IEH_DefinitionObject
      Get
        Return (m_Owner)
      End Get
      Set(ByVal value As IEH_DefinitionObject)
        ASSERT(value IsNot Nothing, "Owner property of EH_BarGraphAttributes cannot be null")
        ' The owner must be a bar graph because rendering reads Bars, MaxBarIndex,
        ' VolatileDataCount and GraphColour through m_Owner.
        ASSERT(TypeOf (value) Is EH_BarGraph, "Owner property of EH_BarGraphAttributes cannot be a non-EH_BarGraph object")
        m_Owner = CType(value, EH_BarGraph)
      End Set
    End Property

    Public Overrides ReadOnly Property PathName() As String
      Get
        Return ("BarGraph")
      End Get
    End Property
    Public Overrides Function Contains(ByVal pt As System.Drawing.PointF) As Boolean
      Return m_Extents.Contains(pt)
    End Function
    Public Overrides Function PerformLayout() As Boolean

      ' Size is only raised to the minimum, never reduced; for example, a 30×200 extent becomes
      ' 50×200.
      m_Extents.Location = Me.Pivot
      If (m_Extents.Width < 50.0F) Then m_Extents.Width = 50.0F
      If (m_Extents.Height < 50.0F) Then m_Extents.Height = 50.0F

      m_ObjectBox = m_Extents
      ' A 5-pixel inset on each side, so 150×150 extents give a 140×140 object box offset by (5,
      ' 5).
      m_ObjectBox.Inflate(-5.0F, -5.0F)
      ' Any layout change invalidates the cached box, so the next Render rebuilds it at the new
      ' position and size.
      Me.OnDisplayExpired()

      Return (MyBase.PerformLayout)
    End Function
    Public Overrides Sub OnDisplayExpired()
      render_graphbox = Nothing
    End Sub

    Public Overrides ReadOnly Property OutputGrip() As System.Drawing.PointF
      Get
        ' Runtime grip overrides take precedence; otherwise each grip sits at the vertical
        ' midpoint of the right or left edge.
        If runtime_outputgripoverride = True Then
          Return (runtime_outputgrip)
        Else
          Return (New PointF(m_Extents.Right, 0.5F * (m_Extents.Top + m_Extents.Bottom)))
        End If
      End Get
    End Property
    Public Overrides ReadOnly Property InputGrip() As System.Drawing.PointF
      Get
        If (runtime_inputgripoverride) Then Return (runtime_inputgrip)
        Return (New PointF(m_Extents.Left, 0.5F * (m_Extents.Top + m_Extents.Bottom)))
      End Get
    End Property

    ''' <summary>
    ''' Builds render_graphbox lazily and reuses it until OnDisplayExpired clears it. The palette
    ''' follows the owner's message level at build time, so a change of level shows only after the
    ''' cache expires.
    ''' </summary>
    Protected Sub GenerateUIData()
      If (render_graphbox IsNot Nothing) Then Return

      ' Create render_graphbox
      If (m_Owner.RuntimeMessageLevel = EH_RuntimeMessageLevel.Error) Then
        render_graphbox = New EH_UI_Box(m_Extents, EH_Box_Palette.Error, 30.0F, 5)
      Else
        render_graphbox = New EH_UI_Box(m_Extents, EH_Box_Palette.White, 30.0F, 5)
      End If

      ' The grips are placed at the same Y as InputGrip and OutputGrip so the drawn tabs line up
      ' with the wire endpoints.
      render_graphbox.AddInputGrip(InputGrip.Y)
      render_graphbox.AddOutputGrip(OutputGrip.Y)
    End Sub
#End Region

#Region " Rendering "
    Public Overrides Sub Render(ByVal iCanvas As Grasshopper.GUI.Canvas.EH_Canvas, ByVal iChannel As Grasshopper.GUI.Canvas.EH_CanvasChannel)
      ' The wire channel draws only incoming connections, and only when the owner has sources.
      If (iChannel = EH_CanvasChannel.Wires) Then
        If (m_Owner.SourceCount > 0) Then Me.RenderConnections(iCanvas.Painter, m_Owner.Sources)
        Return
      End If
      If (iChannel = EH_CanvasChannel.Objects) Then

        ' Construct Canvas Widget data if necessary
        Me.GenerateUIData()
        ' Render pill shape
        render_graphbox.RenderToDevice(iCanvas.Graphics, Selected, False)
        ' Render Graph
        Dim RecBase As Rectangle = EH_DataConverter.ToRectangle(m_ObjectBox)
        ' RecGrph is the plotting area inside RecBase; outside simple mode it leaves margins for
        ' the axis labels.
        Dim RecGrph As Rectangle = GraphRectangle(RecBase)

        Me.RenderAreaFill(iCanvas, RecBase)
        If (m_Owner.Bars IsNot Nothing AndAlso m_Owner.Bars.Count > 0) Then
          Dim Factor As Double = 1.0#
          ' Factor comes back ByRef. A Nothing series means there is no max bar index or no
          ' volatile data, and then only the fill and outline are drawn.
          Dim Series As Double() = SolveScaleSeries(RecGrph, Factor)
          If (Series IsNot Nothing) Then
            RenderGraphBars(iCanvas, RecGrph, Factor)
            RenderPercentLines(iCanvas, RecGrph, Series)
          End If
        Else
          ' The placeholder text appears only above zoom 0.4. It uses ClearTypeGridFit only at
          ' exactly zoom 1 and AntiAlias otherwise, and the previous hint is restored afterwards.
          If (iCanvas.Viewport.Zoom > 0.4F) Then
            Dim sfmt As New StringFormat
            sfmt.LineAlignment = StringAlignment.Center
            sfmt.Alignment = StringAlignment.Center
            sfmt.Trimming = StringTrimming.EllipsisCharacter
            Dim bnsh As New SolidBrush(Color.FromArgb(100, Color.Black))
            Dim hnt As System.Drawing.Text.TextRenderingHint = iCanvas.Graphics.TextRenderingHint
            If (iCanvas.Viewport.Zoom = 1.0F) Then
              iCanvas.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
            Else
              iCanvas.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            End If
            iCanvas.Graphics.DrawString("Bar graph contains no data…", EH_FontServer.Script, bnsh, CType(RecBase, RectangleF), sfmt)
            bnsh.Dispose()
            sfmt.Dispose()
            iCanvas.Graphics.TextRenderingHint = hnt
          End If
        End If
        Me.RenderAreaOutline(iCanvas, RecBase)
      End If
    End Sub
    Public Function DrawSimpleGraph() As Boolean
      ' Simple mode applies when the object box is under 100 pixels in either dimension; it
      ' affects both GraphRectangle and label drawing.
      If (m_ObjectBox.Width < 100.0F) Then Return True
      If (m_ObjectBox.Height < 100.0F) Then Return True
      Return False
    End Function
    Protected Function GraphRectangle(ByVal base As Rectangle) As Rectangle
      If (DrawSimpleGraph() = True) Then Return (base)
      ' Reserves 24 pixels on the left for percentage labels and 20 below for range labels; a
      ' 140×140 base at (5, 5) becomes 116×115 at (29, 10), ending 20 pixels above the base
      ' bottom.
      base.Width -= 24
      base.X += 24
      base.Height -= 25
      base.Y += 5
      Return (base)
    End Function
    Protected Function SolveScaleSeries(ByVal rec As Rectangle, ByRef factor As Double) As Double()
      Dim mx_ix As Integer = m_Owner.MaxBarIndex
      Dim vData As Integer = m_Owner.VolatileDataCount
      ' Factor is reset to 1 whenever no series can be built, so the caller never keeps a stale
      ' value.
      If (mx_ix < 0) Then factor = 1.0#
      If (vData <= 0) Then factor = 1.0#
      If (mx_ix < 0 OrElse vData <= 0) Then Return (Nothing)

      ' The largest bar's count as a fraction of all volatile data; for example, 23 of 100 gives
      ' 0.23.
      Dim x_max As Double = CDbl(m_Owner.Bars(mx_ix).m_count) / CDbl(vData)
      Dim series As Double() = ScaleSeries(x_max)
      ' For 0.23, ScaleSeries returns {0, 0.05, …, 0.25}, so the factor is 0.23 / 0.25 = 0.92.
      factor = x_max / series(series.Length - 1)
      Return (series)
    End Function

    ''' <summary>
    ''' Returns the series for the first threshold that x does not exceed. Each series starts at 0
    ''' and ends at that threshold, so its top is at least x. Any x above 0.9 gets the 0–1 series,
    ''' so an x above 1 yields a factor above 1.
    ''' </summary>
    Protected Function ScaleSeries(ByVal x As Double) As Double()
      If (x <= 0.01) Then Return (New Double() {0.0, 0.002, 0.004, 0.006, 0.008, 0.01})
      If (x <= 0.02) Then Return (New Double() {0.0, 0.005, 0.01, 0.015, 0.02})
      If (x <= 0.03) Then Return (New Double() {0.0, 0.01, 0.02, 0.03})
      If (x <= 0.04) Then Return (New Double() {0.0, 0.01, 0.02, 0.03, 0.04})
      If (x <= 0.05) Then Return (New Double() {0.0, 0.01, 0.02, 0.03, 0.04, 0.05})
      If (x <= 0.06) Then Return (New Double() {0.0, 0.02, 0.04, 0.06})
      If (x <= 0.07) Then Return (New Double() {0.0, 0.02, 0.04, 0.06, 0.07})
      If (x <= 0.08) Then Return (New Double() {0.0, 0.02, 0.04, 0.06, 0.08})
      If (x <= 0.09) Then Return (New Double() {0.0, 0.025, 0.05, 0.075, 0.09})
      If (x <= 0.1) Then Return (New Double() {0.0, 0.025, 0.05, 0.075, 0.1})
      If (x <= 0.15) Then Return (New Double() {0.0, 0.05, 0.1, 0.15})
      If (x <= 0.2) Then Return (New Double() {0.0, 0.05, 0.1, 0.15, 0.2})
      If (x <= 0.25) Then Return (New Double() {0.0, 0.05, 0.1, 0.15, 0.2, 0.25})
      If (x <= 0.3) Then Return (New Double() {0.0, 0.1, 0.2, 0.3})
      If (x <= 0.35) Then Return (New Double() {0.0, 0.1, 0.2, 0.3, 0.35})
      If (x <= 0.4) Then Return (New Double() {0.0, 0.1, 0.2, 0.3, 0.4})
      If (x <= 0.5) Then Return (New Double() {0.0, 0.1, 0.2, 0.3, 0.4, 0.5})
      If (x <= 0.6) Then Return (New Double() {0.0, 0.2, 0.4, 0.6})
      If (x <= 0.7) Then Return (New Double() {0.0, 0.2, 0.4, 0.6, 0.7})
      If (x <= 0.8) Then Return (New Double() {0.0, 0.2, 0.4, 0.6, 0.8})
      If (x <= 0.9) Then Return (New Double() {0.0, 0.2, 0.4, 0.6, 0.8, 0.9})
      Return (New Double() {0.0, 0.25, 0.5, 0.75, 1.0})
    End Function

    ''' <summary>
    ''' Translucent white (alpha 100) painted beneath the bars, lines and outline.
    ''' </summary>
    Protected Sub RenderAreaFill(ByVal iCanvas As EH_Canvas, ByVal rec As Rectangle)
      Dim bnsh As New SolidBrush(Color.FromArgb(100, Color.White))
      iCanvas.Graphics.FillRectangle(bnsh, rec)
      bnsh.Dispose()
    End Sub
    Protected Sub RenderAreaOutline(ByVal iCanvas As EH_Canvas, ByVal rec As Rectangle)
      iCanvas.Graphics.DrawRectangle(Pens.Black, rec)
    End Sub

    Protected Sub RenderGraphBars(ByVal iCanvas As EH_Canvas, ByVal rec As Rectangle, ByVal factor As Double)
      Dim bnsh As SolidBrush
      Dim tfmt As StringFormat
      Dim pth As New Drawing2D.GraphicsPath
      Dim rlst As List(Of RectangleF)
      Dim tlst As List(Of String)
      Dim vlst As List(Of Integer)
      Dim x0, y0, i0 As Integer
      Dim itt, xi, yi As Integer

      ' Tracing starts at the bottom-left corner; x0 and y0 always hold the previous corner of the
      ' staircase.
      y0 = rec.Bottom
      x0 = rec.Left
      ' i0 is the vertical midpoint, used to decide whether a count label goes above or inside a
      ' bar.
      i0 = CInt(0.5F * (rec.Top + rec.Bottom))
      vlst = New List(Of Integer)(100)
      tlst = New List(Of String)(100)
      rlst = New List(Of RectangleF)(100)

      For itt = 0 To m_Owner.Bars.Count - 1
        ' Bar itt's right edge is the (itt+1)-th equal division of the width; a width of 116 with
        ' 4 bars gives offsets 29, 58, 87 and 116.
        xi = rec.Left + Convert.ToInt32((itt + 1) * (CDbl(rec.Width) / CDbl(m_Owner.Bars.Count)))
        ' Height is m_percent × plot height × factor, rounded; larger values give smaller y
        ' because y grows downward.
        yi = rec.Bottom - Convert.ToInt32(m_Owner.Bars(itt).m_percent * rec.Height * factor)
        Dim sze As SizeF

        ' A vertical step is added only when the height changes, which avoids zero-length
        ' segments.
        If (yi <> y0) Then pth.AddLine(CSng(x0), CSng(y0), CSng(x0), CSng(yi))
        ' A bar whose width rounds to zero adds no segment, tick or label, and x0 stays put so the
        ' next bar starts from the same x.
        If (xi <> x0) Then
          pth.AddLine(CSng(x0), CSng(yi), CSng(xi), CSng(yi))
          ' A tick position is recorded for every bar with width, but its count label is kept only
          ' if the text fits inside the bar.
          vlst.Add(xi) : Dim ts As String = m_Owner.Bars(itt).m_count.ToString
          sze = iCanvas.Graphics.MeasureString(ts, EH_FontServer.Small)
          If (sze.Width < xi - x0) Then
            tlst.Add(ts)
            ' Short bars, whose top lies below the midpoint, get the label just above the bar;
            ' tall bars get it just inside the top.
            If (yi > i0) Then
              rlst.Add(New RectangleF(CSng(x0), CSng(yi - sze.Height), CSng(xi - x0), sze.Height))
            Else
              rlst.Add(New RectangleF(CSng(x0), CSng(yi), CSng(xi - x0), sze.Height))
            End If
          End If
          x0 = xi
        End If
        y0 = yi
      Next

      ' Drops from the last height to the baseline at the right edge; CloseFigure then returns
      ' along the bottom to the start point.
      If (y0 <> rec.Bottom) Then pth.AddLine(CSng(rec.Right), CSng(y0), CSng(rec.Right), CSng(rec.Bottom))
      pth.CloseFigure()
      bnsh = New SolidBrush(m_Owner.GraphColour)
      ' Fill first, then outline; the labels and ticks come afterwards so they sit on top of the
      ' bars.
      iCanvas.Graphics.FillPath(bnsh, pth) : iCanvas.Graphics.DrawPath(Pens.Black, pth)
      bnsh.Dispose()
      pth.Dispose()

      tfmt = New StringFormat
      tfmt.Alignment = StringAlignment.Center
      tfmt.LineAlignment = StringAlignment.Center
      ' tlst and rlst are always appended in pairs, so the same index pairs each text with its
      ' rectangle.
      For itt = 0 To tlst.Count - 1
        iCanvas.Graphics.DrawString(tlst(itt), EH_FontServer.Small, Brushes.Black, rlst(itt), tfmt)
      Next
      tfmt.Dispose()

      For Each xi In vlst
        ' Draws a 3-pixel tick on the baseline at each bar's right edge.
        iCanvas.Graphics.DrawLine(Pens.Black, xi, rec.Bottom - 3, xi, rec.Bottom)
      Next
    End Sub
    Protected Sub RenderPercentLines(ByVal iCanvas As EH_Canvas, ByVal rec As Rectangle, ByVal series As Double())
      Dim pen As New Pen(Color.FromArgb(100, Color.Black))
      pen.DashPattern = New Single() {2.0F, 2.0F}
      ' Labels are suppressed in simple mode and when zoomed out below 0.5.
      Dim drawText As Boolean = Not DrawSimpleGraph()
      If (iCanvas.Viewport.Zoom < 0.5F) Then drawText = False

      For itt As Integer = 0 To series.GetUpperBound(0)
        ' Each tick is placed relative to the series top; in the 0.25 series, 0.1 sits 40% of the
        ' way up.
        Dim perc As Double = series(itt) / series(series.Length - 1)
        Dim yi As Integer = Convert.ToInt32(rec.Bottom - perc * rec.Height)
        iCanvas.Graphics.DrawLine(pen, rec.Left, yi, rec.Right, yi)
        If (drawText = True) Then
          Dim tx As String = String.Format("{0}%", Math.Round(series(itt) * 100.0, 1))
          Dim sz As SizeF = EH_FontServer.MeasureString(tx, EH_FontServer.Small)
          ' Percentage labels are right-aligned against the plot's left edge, and their top is
          ' clamped so they never rise above the object box.
          iCanvas.Graphics.DrawString(tx, EH_FontServer.Small, Brushes.Black, CSng(rec.Left - sz.Width), CSng(Math.Max(yi - 0.5 * sz.Height, m_ObjectBox.Top)))
        End If
      Next

      If (drawText = True) Then
        ' Range labels show the first bar's minimum at bottom-left and the last bar's maximum at
        ' bottom-right, rounded to 4 decimals.
        Dim tx As String = String.Format("{0:0.0####}", Math.Round(m_Owner.Bars(0).m_min, 4))
        Dim sz As SizeF = EH_FontServer.MeasureString(tx, EH_FontServer.Small)
        iCanvas.Graphics.DrawString(tx, EH_FontServer.Small, Brushes.Black, CSng(rec.Left), CSng(rec.Bottom + 2))
        tx = String.Format("{0:0.0####}", Math.Round(m_Owner.Bars(m_Owner.Bars.Count - 1).m_max, 4))
        sz = EH_FontServer.MeasureString(tx, EH_FontServer.Small)
        iCanvas.Graphics.DrawString(tx, EH_FontServer.Small, Brushes.Black, CSng(rec.Right - sz.Width), CSng(rec.Bottom + 2))
      End If

      pen.Dispose()
    End Sub
#End Region

  End Class
End Namespace
