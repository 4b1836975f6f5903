' Draws a number slider on the canvas as a dark name box with a white slider box to its right.
' PerformLayout sizes both boxes from the owner's nickname and the current extents. GenerateUIData
' builds the render boxes lazily and keeps them until OnDisplayExpired clears them. Render paints,
' in order, the boxes, the rail, the grip and the value text. The grip position comes from where
' the owner's value sits between its minimum and maximum.
Imports System.Drawing.Drawing2D

Imports Grasshopper.GUI
Imports Grasshopper.GUI.Canvas

Namespace Kernel.Specialized
  Public Class EH_NumberSliderAttributes : Inherits EH_Attributes

#Region " Constructors "
    Private Const SliderMinWidth As Integer = 100
    Protected m_Owner As EH_NumberSlider
    Protected ui_sliderbox As System.Drawing.RectangleF
    Protected render_namebox As EH_UI_Box
    Protected render_sliderbox As EH_UI_Box

    Public Sub New(ByVal nOwner As EH_NumberSlider)
      MyBase.New()
      ASSERT(Not nOwner Is Nothing, "Attributes cannot be constructed with null BooleanSwitch object")

      m_Owner = nOwner
      Me.PerformLayout()
    End Sub

    ''' <summary>
    ''' The copy shares the same owner slider rather than a copy of it, and CopyDefaultData carries
    ''' over this object's base attribute data.
    ''' </summary>
    Public Overrides Function Duplicate() As IEH_Attributes
      Dim attr As New EH_NumberSliderAttributes(m_Owner)
      attr.CopyDefaultData(Me)
      Return attr
    End Function
#End Region

#Region " Overrides "
    Public Overrides ReadOnly Property InputGrip() As System.Drawing.PointF
      Get
        ' NaN coordinates mark that the slider has no input grip.
        Return New PointF(Single.NaN, Single.NaN)
      End Get
    End Property
    Public Overrides ReadOnly Property OutputGrip() As System.Drawing.PointF
      Get
        If MyBase.runtime_outputgripoverride Then Return MyBase.runtime_outputgrip
        ' Unless a runtime override is set, the output grip sits on the right edge at half height,
        ' the far end of the slider box.
        Return New PointF(MyBase.m_Extents.Right, 0.5F * (MyBase.m_Extents.Top + MyBase.m_Extents.Bottom))
      End Get
    End Property

    ''' <summary>
    ''' Dropping the cached boxes makes the next GenerateUIData rebuild them from the current
    ''' geometry and nickname.
    ''' </summary>
    Public Overrides Sub OnDisplayExpired()
      render_namebox = Nothing
      render_sliderbox = Nothing
    End Sub

    ''' <summary>
    ''' The name box sits at the pivot and is as wide as the nickname; the slider box follows on
    ''' its right, at least SliderMinWidth wide. Both are 20 px high.
    ''' </summary>
    Public Overrides Function PerformLayout() As Boolean
      Dim nameWidth As Single = 20.0F
      If m_Owner IsNot Nothing Then nameWidth = Math.Max(20.0F, EH_FontServer.StringWidth(m_Owner.NickName, EH_FontServer.Standard) + 10.0F)
      ' The slider keeps the width left over from the previous extents, with a floor of 100. For a
      ' 40 px nickname, nameWidth is 50. With empty extents the slider gets 100. With earlier 250
      ' px extents it keeps 200.
      Dim sliderWidth As Single = Math.Max(CSng(SliderMinWidth), m_Extents.Width - nameWidth)

      m_ObjectBox = New RectangleF(Pivot.X, Pivot.Y, nameWidth, 20.0F)
      ui_sliderbox = New RectangleF(m_ObjectBox.Right, Pivot.Y, sliderWidth, 20.0F)
      m_Extents = RectangleF.Union(m_ObjectBox, ui_sliderbox)

      ' The cached render boxes still hold the old rectangles, so they must be expired before the
      ' next paint.
      OnDisplayExpired()
      Return MyBase.PerformLayout()
    End Function

    Public Overrides Function Contains(ByVal pt As System.Drawing.PointF) As Boolean
      ' Hits are tested against the union of both boxes, so clicks on the slider area also count.
      Return MyBase.m_Extents.Contains(pt)
    End Function

    Public Overrides Property Owner() As IEH_DefinitionObject
      Get
        Return m_Owner
      End Get
      Set(ByVal value As IEH_DefinitionObject)
        ASSERT(Not value Is Nothing, "Attribute owner object cannot be set to null")
        ASSERT(TypeOf (value) Is EH_NumberSlider, "Attribute owner object must be an EH_NumberSlider instance")

        ' Only the reference changes. The layout is not recomputed here.
        m_Owner = DirectCast(value, EH_NumberSlider)
      End Set
    End Property

    Public Overrides ReadOnly Property RequiresTooltip() As Boolean
      Get
        Return True
      End Get
    End Property
#End Region

#Region " Custom Code "
    Public ReadOnly Property RailBox() As System.Drawing.RectangleF
      Get
        Dim box As RectangleF = SliderBox
        ' The rail is inset 10 px on each side and 1 px at top and bottom, so a 100x20 slider box
        ' gives an 80x18 rail.
        box.Inflate(-10.0F, -1.0F)
        Return box
      End Get
    End Property
    Public ReadOnly Property SliderBox() As System.Drawing.RectangleF
      Get
        Return ui_sliderbox
      End Get
    End Property
    Public ReadOnly Property RailGrip() As System.Drawing.PointF
      Get
        ' The value is mapped to 0..1 across the min/max range. For min 0, max 10 and value 2.5
        ' the ratio is 0.25, which places the grip 20 px into an 80 px rail. Values outside the
        ' range are clamped to the rail ends.
        Dim Ratio As Single = CType((Me.m_Owner.SliderValue - Me.m_Owner.MinValue) / (Me.m_Owner.MaxValue - Me.m_Owner.MinValue), Single)
        If Ratio < 0 Then Ratio = 0
        If Ratio > 1 Then Ratio = 1
        Dim rail As RectangleF = Me.RailBox
        Return New PointF(rail.Left + Ratio * rail.Width, rail.Top + 0.5F * rail.Height)
      End Get
    End Property
#End Region

#Region " Rendering Code "
    Protected Sub GenerateUIData()
      ' The boxes are rebuilt only when either cache is empty, so repeated paints reuse them.
      If Not Me.render_namebox Is Nothing AndAlso Not Me.render_sliderbox Is Nothing Then Return
      Me.render_namebox = New EH_UI_Box(m_ObjectBox, EH_Box_Palette.Black, Me.m_Owner.NickName, EH_FontServer.Standard, EH_Box_TextOrientation.Horizontal, 5, 3)

      Me.render_sliderbox = New EH_UI_Box(SliderBox, EH_Box_Palette.White, 5, 3)
      Me.render_sliderbox.AddOutputGrip(OutputGrip.Y)
    End Sub

    Public Overrides Sub Render(ByVal iCanvas As EH_Canvas, ByVal iChannel As Canvas.EH_CanvasChannel)
      Select Case iChannel
        Case EH_CanvasChannel.Objects
          ' Create UI control
          Me.GenerateUIData()

          ' Render background boxes
          Me.render_namebox.RenderToDevice(iCanvas.Graphics, Me.Selected, True)
          ' The boxes are drawn first so that the rail, grip and text painted afterwards appear on
          ' top.
          Me.render_sliderbox.RenderToDevice(iCanvas.Graphics, Me.Selected, False)

          ' Draw rail
          If iCanvas.Viewport.Zoom > 0.5 Then RenderSliderRail(iCanvas, iCanvas.Graphics)

          Dim slidergrip As PointF = Me.RailGrip
          Dim gripPath As New GraphicsPath
          Dim gripPen As New Pen(Color.Black, 2)

          ' Draw grip
          Select Case Me.m_Owner.SliderType
            Case EH_NumberSlider.EH_NumberSliderType.FloatingPoint
              ' Floating-point sliders get a 6 px circular grip, and all other slider types get a
              ' diamond of the same size.
              gripPath.AddEllipse(slidergrip.X - 3, slidergrip.Y - 3, 6, 6)

            Case Else
              gripPath.AddPolygon(New PointF() {New PointF(slidergrip.X, slidergrip.Y - 3), _
                                                New PointF(slidergrip.X + 3, slidergrip.Y), _
                                                New PointF(slidergrip.X, slidergrip.Y + 3), _
                                                New PointF(slidergrip.X - 3, slidergrip.Y)})
              gripPath.CloseAllFigures()
          End Select
          iCanvas.Graphics.FillPath(Brushes.White, gripPath)
          iCanvas.Graphics.DrawPath(gripPen, gripPath)
          gripPath.Dispose()
          gripPen.Dispose()

          ' Below half zoom the value text is skipped, the same threshold used for the rail.
          If iCanvas.Viewport.Zoom > 0.5F Then
            Dim text As String
            Select Case m_Owner.SliderType
              Case EH_NumberSlider.EH_NumberSliderType.FloatingPoint
                Dim digits As String = New String("0"c, m_Owner.Digits)
                ' Digits sets the fixed number of decimals. With Digits 3 the format becomes
                ' {0:0.000} and 2.5 shows as 2.500.
                text = String.Format("{0:0." & digits & "}", m_Owner.SliderValue)

              Case Else
                text = String.Format("{0}", m_Owner.SliderValue)
            End Select
            Dim tbox As SizeF = EH_FontServer.MeasureString(text, EH_FontServer.Standard)

            If iCanvas.Viewport.Zoom = 1.0F Then
              iCanvas.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
            Else
              iCanvas.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            End If
            ' Once the grip passes the middle of the slider box, the text goes to the grip's left
            ' so it stays inside the box.
            If slidergrip.X - ui_sliderbox.X > 0.5F * ui_sliderbox.Width Then
              iCanvas.Graphics.DrawString(text, EH_FontServer.Standard, Brushes.Black, slidergrip.X - (tbox.Width + 5), slidergrip.Y - 0.5F * tbox.Height)
            Else
              iCanvas.Graphics.DrawString(text, EH_FontServer.Standard, Brushes.Black, slidergrip.X + 5, slidergrip.Y - 0.5F * tbox.Height)
            End If
            ' The hint is reset afterwards so that later drawing on this Graphics is not affected
            ' by the zoom-dependent setting.
            iCanvas.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
          End If
      End Select
    End Sub
    Protected Sub RenderSliderRail(ByVal iCanvas As EH_Canvas, ByVal Graphics As System.Drawing.Graphics)
      Dim rail As RectangleF = RailBox
      Dim pen_b As Pen = New Pen(Color.FromArgb(30, Color.Black), 1)
      Dim pen_c As Pen = New Pen(Color.FromArgb(50, Color.Black), 1)
      ' This works out to 20 for any nonzero rail width, so ticks fall every 20 px.
      Dim spc As Single = rail.Width / (rail.Width / 20)
      ' Antialiasing is switched off for crisp 1 px lines and restored to HighQuality at the end.
      Graphics.SmoothingMode = SmoothingMode.None

      'Draw vertical black lines
      For X As Single = rail.Left + spc To rail.Right - 0.5F * spc Step spc
        Graphics.DrawLine(pen_b, X, rail.Top, X, rail.Bottom)
      Next X
      pen_b.Dispose()

      'Draw white hatch
      Dim hatch As HatchBrush = New HatchBrush(HatchStyle.DarkUpwardDiagonal, Color.FromArgb(50, Color.White), Color.Transparent)
      Graphics.FillRectangle(hatch, rail)
      hatch.Dispose()

      'Draw help lines
      Dim hly As Single = rail.Top + 0.5F * rail.Height
      Graphics.DrawLine(pen_c, rail.Left, hly, rail.Right, hly)
      Graphics.DrawLine(pen_c, rail.Left, rail.Top, rail.Left, rail.Bottom)
      Graphics.DrawLine(pen_c, rail.Right, rail.Top, rail.Right, rail.Bottom)
      pen_c.Dispose()

      Graphics.SmoothingMode = SmoothingMode.HighQuality
    End Sub
#End Region

  End Class

End Namespace
