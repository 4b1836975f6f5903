Option Strict On
Option Explicit On
Option Infer Off

Imports System.Drawing.Drawing2D
Imports Grasshopper.Plugin


Namespace GUI
  '''<summary>
  '''Splash screen form
  '''</summary>
  Public Class EH_Banner

    ''' <summary>
    ''' Read only in the Load handler, so changing AutoHide after the form has loaded neither starts
    ''' nor stops the timer.
    ''' </summary>
    Protected m_AutoHide As Boolean = True
    ''' <summary>
    ''' Counts timer ticks since the timer started; it is reset to zero when the timer triggers
    ''' hiding.
    ''' </summary>
    Protected m_Ticks As Integer = 0

    Private Sub ExplicitBanner_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)

      Dim img_fg As Bitmap = My.Resources.GrasshopperBannerImage_Palette
      ' The form takes the image's size first: the text methods lay out against ClientRectangle,
      ' which Mono's font autoscaling leaves larger than the designer's.
      Me.Width = img_fg.Width
      Me.Height = img_fg.Height
      ' The text is composed into a separate bitmap so it is drawn once here rather than on every
      ' paint; this bitmap becomes the BackgroundImage and is not disposed in this method.
      Dim img_bg As New Bitmap(img_fg.Width, img_fg.Height, Imaging.PixelFormat.Format24bppRgb)
      Dim G As Graphics = Graphics.FromImage(img_bg)

      G.SmoothingMode = SmoothingMode.HighQuality
      G.InterpolationMode = InterpolationMode.HighQualityBicubic
      G.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit

      ' The order matters: the background goes down first, because each later call paints over
      ' what is already there.
      DrawBackground(G, img_fg)
      DrawTitleText(G)
      DrawVersionText(G)
      DrawCopyrightText(G)
      ' Disposing G releases only the drawing surface; img_bg stays alive as the form's
      ' background.
      G.Dispose()

      Me.BackgroundImage = img_bg

      If (m_AutoHide = True) Then
        ' Start the timer
        Me.tmrHide.Enabled = True
      End If

    End Sub

    ''' <summary>
    ''' Stretches the palette resource to the given bitmap's size; at load that is the resource's
    ''' own size, so no scaling takes place.
    ''' </summary>
    Private Sub DrawBackground(ByVal G As Graphics, ByVal img_bg As Bitmap)
      G.DrawImage(My.Resources.GrasshopperBannerImage_Palette, 0, 0, img_bg.Width, img_bg.Height)
    End Sub
    Private Sub DrawTitleText(ByVal g As Graphics)
      ' NoClip lets the 40-pixel title overflow the inset rectangle instead of being cut; Far
      ' alignment with Near line alignment puts it in the top-right corner.
      Dim Fmt As New StringFormat(StringFormatFlags.NoClip Or StringFormatFlags.NoWrap)
      Fmt.LineAlignment = StringAlignment.Near
      Fmt.Alignment = StringAlignment.Far
      Fmt.Trimming = StringTrimming.None
      Dim Brush As New SolidBrush(Color.FromArgb(150, Color.White))
      Dim Font As New Font(Me.Font.FontFamily, 40, FontStyle.Bold, GraphicsUnit.Pixel)
      Dim Rec As Rectangle = Me.ClientRectangle
      ' Inflate(-5, -5) pulls each side in by 5, so a 400×300 client area becomes a 390×290
      ' rectangle at (5, 5).
      Rec.Inflate(-5, -5)
      g.DrawString("Grasshopper™", Font, Brush, Rec, Fmt)
      Brush.Dispose()
      Font.Dispose()
      Fmt.Dispose()
    End Sub
    Private Sub DrawVersionText(ByVal g As Graphics)
      Dim Fmt As New StringFormat(StringFormatFlags.NoClip Or StringFormatFlags.NoWrap)
      Fmt.LineAlignment = StringAlignment.Center
      Fmt.Alignment = StringAlignment.Far
      Fmt.Trimming = StringTrimming.None
      Dim VersionText As String = String.Empty
      ' The explicit line break gives two lines; NoWrap does not suppress breaks written into the
      ' string.
      VersionText &= String.Format("Plugin version {0}", EH_GrasshopperPlugin.CurrentVersion.ToString) & vbNewLine
      ' For development::
      VersionText &= String.Format("Work in Progress")
      Dim Brush As New SolidBrush(Color.FromArgb(150, Color.Black))
      Dim Font As New Font(Me.Font.FontFamily, 12, FontStyle.Regular, GraphicsUnit.Pixel)
      Dim Rec As Rectangle = Me.ClientRectangle
      Rec.Inflate(-5, -5)
      g.DrawString(VersionText, Font, Brush, CType(Rec, RectangleF), Fmt)
      Brush.Dispose()
      Font.Dispose()
      Fmt.Dispose()
    End Sub
    Private Sub DrawCopyrightText(ByVal g As Graphics)
      Dim Fmt As New StringFormat(StringFormatFlags.NoClip Or StringFormatFlags.NoWrap)
      Fmt.LineAlignment = StringAlignment.Far
      Fmt.Alignment = StringAlignment.Far
      Fmt.Trimming = StringTrimming.None
      Dim Brush As New SolidBrush(Color.FromArgb(150, Color.Black))
      Dim Font As New Font(Me.Font.FontFamily, 12, FontStyle.Regular, GraphicsUnit.Pixel)
      Dim Rec As Rectangle = Me.ClientRectangle
      Rec.Inflate(-5, -5)
      g.DrawString("Copyright ©  2008 Example Software Ltd.", Font, Brush, Rec, Fmt)
      Brush.Dispose()
      Font.Dispose()
      Fmt.Dispose()
    End Sub

    Private Sub EH_Banner_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
      If (e.KeyCode = Keys.Escape) Then
        HideBanner()
      End If
    End Sub

    Public Property AutoHide() As Boolean
      Get
        Return (m_AutoHide)
      End Get
      Set(ByVal value As Boolean)
        m_AutoHide = value
      End Set
    End Property

    ''' <summary>
    ''' Shared exit for the Escape key, a mouse click and the timer; once disposed, the form cannot
    ''' be shown again.
    ''' </summary>
    Public Sub HideBanner()
      Me.tmrHide.Enabled = False
      Me.Hide()
      Me.Close()
      Me.Dispose()
    End Sub

    Private Sub ExplicitBanner_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
      HideBanner()
    End Sub

    Private Sub tmrHide_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrHide.Tick
      m_Ticks += 1
      ' The test is strictly greater than 10, so hiding happens on the 11th tick, about 11 times
      ' tmrHide's Interval after load.
      If (m_Ticks > 10) Then
        tmrHide.Enabled = False
        m_Ticks = 0
        HideBanner()
      End If
    End Sub
  End Class
End Namespace
