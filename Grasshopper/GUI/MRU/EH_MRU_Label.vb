' Draws one entry of a recent-files list: the file's icon and name, greyed when the file is
' missing, with a rounded highlight while the mouse is over an existing file. SetFilePathAndDate
' stores the path and date. SetFileData then derives the name, extension, existence and icon, and
' sets the height through SolveLayout. OnPaintBackground draws everything from those fields, and
' the mouse handlers flip the highlight flag and repaint.
Namespace GUI.MRU

  Partial Public Class EH_MRU_Label

    Protected m_highlight As Boolean = False
    Protected m_filepath As String
    Protected m_exists As Boolean
    Protected m_filename As String
    Protected m_fileextension As String
    Protected m_filedate As Date
    Protected m_icon As Image = Nothing

    ''' <summary>
    ''' Setting this alone leaves name, extension, icon and existence as they were;
    ''' SetFilePathAndDate refreshes them.
    ''' </summary>
    Public Property FilePath() As String
      Get
        Return m_filepath
      End Get
      Set(ByVal value As String)
        m_filepath = value
      End Set
    End Property

    Public Property FileDate() As Date
      Get
        Return m_filedate
      End Get
      Set(ByVal value As Date)
        m_filedate = value
      End Set
    End Property
    Public Sub SetFilePathAndDate(ByVal sPath As String, ByVal iDate As Date)
      m_filepath = sPath
      m_filedate = iDate
      SetFileData()
    End Sub

    Public ReadOnly Property FileName() As String
      Get
        Return m_filename
      End Get
    End Property

    Public ReadOnly Property Extension() As String
      Get
        Return m_fileextension
      End Get
    End Property

    Private Sub SetFileData()

      ' An empty path returns early, so the fields and height from an earlier path stay as they
      ' were.
      If String.IsNullOrEmpty(m_filepath) Then Return

      m_filename = IO.Path.GetFileNameWithoutExtension(m_filepath)
      m_fileextension = IO.Path.GetExtension(m_filepath)
      m_exists = IO.File.Exists(m_filepath)

      ' A missing file gets the blank icon whatever its extension. An existing .gh or .ghx file,
      ' in any letter case, gets the file icon, and any other existing file gets the unknown icon.
      ' For example, Model.GHX on disk yields name Model, extension .GHX and the file icon.
      If Not m_exists Then
        m_icon = My.Resources.GH_Blank_32
      ElseIf m_fileextension.Equals(".gh", StringComparison.OrdinalIgnoreCase) Then
        m_icon = My.Resources.GH_File_32
      ElseIf m_fileextension.Equals(".ghx", StringComparison.OrdinalIgnoreCase) Then
        m_icon = My.Resources.GH_File_32
      Else
        m_icon = My.Resources.GH_Unknown_32
      End If

      SolveLayout()

    End Sub

    ''' <summary>
    ''' Height is the icon's height plus vertical padding: a 32-pixel icon with 3 pixels above and
    ''' below gives 38. Before any icon is set, the height is 24.
    ''' </summary>
    Public Sub SolveLayout()
      If m_icon Is Nothing Then
        Me.Height = 24
      Else
        Me.Height = m_icon.Height + Me.Padding.Vertical
      End If
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)

      e.Graphics.Clear(Me.BackColor)

      If m_exists AndAlso m_highlight Then

        ' Inset by the padding and shrunk one more pixel each way so the 1-pixel outline stays
        ' inside the control.
        Dim _box_geo As Rectangle = New Rectangle(Me.Padding.Left, Me.Padding.Top, Me.Width - (Me.Padding.Horizontal + 1), Me.Height - (Me.Padding.Vertical + 1))
        Dim _rounded_box As Drawing2D.GraphicsPath = Canvas.EH_UI_Box.CreateRoundedRectangle(_box_geo, 5)

        Dim _pen As Pen = New Pen(Color.FromArgb(128, 50, 125, 165), 1.0F)
        Dim _brush As SolidBrush = New SolidBrush(Color.FromArgb(128, 155, 210, 250))

        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        e.Graphics.FillPath(_brush, _rounded_box)
        e.Graphics.DrawPath(_pen, _rounded_box)

        _pen.Dispose()
        _brush.Dispose()

      End If

      If m_icon IsNot Nothing Then
        e.Graphics.DrawImage(m_icon, Me.Padding.Left, Me.Padding.Top, m_icon.Width, m_icon.Height)
      End If

      If Not String.IsNullOrEmpty(m_filename) Then

        Dim _text_format As New StringFormat()
        _text_format.Alignment = StringAlignment.Near
        _text_format.LineAlignment = StringAlignment.Center
        _text_format.Trimming = StringTrimming.EllipsisCharacter
        _text_format.FormatFlags = StringFormatFlags.NoClip

        ' Text fills the padded area right of the icon, is centred vertically, and is cut with an
        ' ellipsis when too long.
        Dim _text_rectangle As New Rectangle(Me.Padding.Left, Me.Padding.Top, Me.Width - Me.Padding.Horizontal, Me.Height - Me.Padding.Vertical)
        If m_icon IsNot Nothing Then
          _text_rectangle.X += m_icon.Width
          _text_rectangle.Width -= m_icon.Width
        End If

        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
        If m_exists Then
          e.Graphics.DrawString(String.Format("{0}{1}", m_filename, m_fileextension), Me.Font, Brushes.Black, _text_rectangle, _text_format)
        Else
          ' Missing files are drawn in black at alpha 100, so they appear greyed.
          Using _grey_brush As New SolidBrush(Color.FromArgb(100, 0, 0, 0))
            e.Graphics.DrawString(String.Format("{0}{1}", m_filename, m_fileextension), Me.Font, _grey_brush, _text_rectangle, _text_format)
          End Using
        End If

      End If

    End Sub

    ''' <summary>
    ''' Left empty so the base OnPaint, and with it the Paint event, doesn't run; all drawing
    ''' happens in OnPaintBackground.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

    End Sub

    Private Sub EH_MRU_Label_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter

      m_highlight = True
      Me.Refresh()

    End Sub

    Private Sub EH_MRU_Label_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave

      m_highlight = False
      Me.Refresh()

    End Sub

  End Class

End Namespace
