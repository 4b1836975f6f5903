' Builds HTML table markup as plain strings. An EH_HtmlTable holds a list of EH_HtmlTableRow
' objects. Each row keeps its cell texts and per-cell percent widths in two parallel lists. The
' table's FormatHtml writes the TABLE tag, then appends each row's own FormatHtml output, joining
' every piece with newlines. The constructors fix the row and column counts, and the indexers and
' properties only read or replace entries that already exist. EH_HtmlRemark is a separate holder
' for a text and its foreground and background palette colours.
Imports System.Drawing
Imports System.Windows.Forms

Namespace GUI.HTML


  Public Class EH_HtmlRemark

    Public m_Text As String
    Public m_forecolour As EH_HtmlFormatterPalette
    Public m_backcolour As EH_HtmlFormatterPalette

    ''' <summary>
    ''' A new remark starts as four dashes of text, black on white.
    ''' </summary>
    Public Sub New()
      m_Text = "----"
      m_forecolour = EH_HtmlFormatterPalette.Black
      m_backcolour = EH_HtmlFormatterPalette.White
    End Sub


  End Class

  Public Class EH_HtmlTableRow

    Protected m_cells As List(Of String)
    Protected m_width As List(Of Integer)
    Protected m_backcolor As Color
    Protected m_forecolor As Color
    Protected m_header As Boolean = False
    Protected m_italic As Boolean = False
    Protected m_bold As Boolean = False

    ''' <summary>
    ''' Every cell starts as an empty string with width -1, which means no explicit width, so
    ''' FormatHtml gives it an even share. An n_Cells of 0 gives a row that renders as an empty TR.
    ''' </summary>
    Public Sub New(ByVal n_Cells As Integer)
      m_cells = New List(Of String)(n_Cells)
      m_width = New List(Of Integer)(n_Cells)
      For i As Integer = 0 To n_Cells - 1
        m_cells.Add(String.Empty)
        m_width.Add(-1)
      Next
    End Sub

    Public Property BackColor() As Color
      Get
        Return m_backcolor
      End Get
      Set(ByVal value As Color)
        m_backcolor = value
      End Set
    End Property

    Public Property ForeColor() As Color
      Get
        Return m_forecolor
      End Get
      Set(ByVal value As Color)
        m_forecolor = value
      End Set
    End Property

    Public Property Header() As Boolean
      Get
        Return m_header
      End Get
      Set(ByVal value As Boolean)
        m_header = value
      End Set
    End Property

    Public Property Italic() As Boolean
      Get
        Return m_italic
      End Get
      Set(ByVal value As Boolean)
        m_italic = value
      End Set
    End Property

    Public Property Bold() As Boolean
      Get
        Return m_bold
      End Get
      Set(ByVal value As Boolean)
        m_bold = value
      End Set
    End Property

    ''' <summary>
    ''' Each tag helper returns an empty string when its flag is off, so FormatHtml can always
    ''' splice all four helpers into one format string.
    ''' </summary>
    Private ReadOnly Property ItalicStartTag() As String
      Get
        If m_italic = False Then Return String.Empty
        Return "<i>"
      End Get
    End Property

    Private ReadOnly Property ItalicEndTag() As String
      Get
        If m_italic = False Then Return String.Empty
        Return "</i>"
      End Get
    End Property

    Private ReadOnly Property BoldStartTag() As String
      Get
        If m_bold = False Then Return String.Empty
        Return "<b>"
      End Get
    End Property

    Private ReadOnly Property BoldEndTag() As String
      Get
        If m_bold = False Then Return String.Empty
        Return "</b>"
      End Get
    End Property

    ''' <summary>
    ''' The index must lie in 0 to cell count minus 1, or the underlying List throws
    ''' ArgumentOutOfRangeException; the setter replaces a cell and never adds one.
    ''' </summary>
    Default Public Property Content(ByVal cell_index As Integer) As String
      Get
        Return m_cells.Item(cell_index)
      End Get
      Set(ByVal value As String)
        m_cells.Item(cell_index) = value
      End Set
    End Property

    ''' <summary>
    ''' The width is a percentage of the table width; any value of 0 or less falls back to the even
    ''' share in FormatHtml.
    ''' </summary>
    Public Property Width(ByVal index As Integer) As Integer
      Get
        Return m_width(index)
      End Get
      Set(ByVal value As Integer)
        m_width(index) = value
      End Set
    End Property

    ''' <summary>
    ''' Produces one TR block with top-aligned cells and one TD per cell; every emitted line is
    ''' collected and joined with NewLine.
    ''' </summary>
    Public Function FormatHtml() As String

      Dim lines As New List(Of String)

      lines.Add("<TR VALIGN=TOP>")

      For i As Integer = 0 To m_cells.Count - 1
        Dim width_directive As String = String.Empty
        ' A positive explicit width is used as it stands; otherwise 100 / count is computed as a
        ' Double and the "0" format rounds it to whole percent, e.g. 3 cells gives 33.33, written
        ' as WIDTH=33%, and 6 cells gives 16.67, written as WIDTH=17%.
        If m_width(i) > 0 Then
          width_directive = String.Format("WIDTH={0:0}%", m_width(i))
        Else
          width_directive = String.Format("WIDTH={0:0}%", 100 / m_cells.Count)
        End If

        ' Header cells get a grey background and a fixed italic-bold wrapping; that format string
        ' only uses argument {2}, so the Bold and Italic flags do not change header output.
        If Header = True Then

          lines.Add(String.Format("  <TD {0} BGCOLOR=""#dddddd"">", width_directive))
          lines.Add(String.Format("    <P><FONT SIZE=3 STYLE=""font-size: 12pt""><I><B> {2} </B></I></FONT></P>", BoldStartTag, ItalicStartTag, m_cells.Item(i), ItalicEndTag, BoldEndTag))

        Else

          lines.Add(String.Format("  <TD {0}>", width_directive))
          ' Body text is wrapped in bold then italic opening tags, and the closing tags come in
          ' reverse order, so the tags always nest correctly; the cell text is padded with one
          ' space on each side.
          lines.Add(String.Format("    <P><FONT SIZE=3 STYLE=""font-size: 12pt"">{0}{1} {2} {3}{4}</FONT></P>", BoldStartTag, ItalicStartTag, m_cells.Item(i), ItalicEndTag, BoldEndTag))

        End If

        lines.Add("  </TD>")

      Next

      lines.Add("</TR>")

      Return String.Join(ControlChars.NewLine, lines.ToArray)

    End Function

  End Class

  Public Class EH_HtmlTable

    ''' <summary>
    ''' A new table has a border of 1, padding of 2 and a width of 100 percent.
    ''' </summary>
    Protected m_rows As New List(Of EH_HtmlTableRow)
    Protected m_border As Integer = 1
    Protected m_padding As Integer = 2
    Protected m_width As Integer = 100

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Builds a grid of rows by columns; with rows of 0 or less the loop does not run, and the
    ''' header flag is skipped so row 0 is never indexed.
    ''' </summary>
    Public Sub New(ByVal rows As Integer, ByVal columns As Integer, ByVal FirstRowIsHeader As Boolean)

      For x As Integer = 1 To rows
        m_rows.Add(New EH_HtmlTableRow(columns))
      Next

      If rows > 0 Then
        m_rows(0).Header = FirstRowIsHeader
      End If

    End Sub

    Default Public Property Row(ByVal index As Integer) As EH_HtmlTableRow
      Get
        Return m_rows.Item(index)
      End Get
      Set(ByVal value As EH_HtmlTableRow)
        m_rows.Item(index) = value
      End Set
    End Property

    ''' <summary>
    ''' The row is looked up first, then the column, and both must be in range; the setter writes
    ''' into the existing row object.
    ''' </summary>
    Public Property Content(ByVal row As Integer, ByVal column As Integer) As String
      Get
        Dim ThisRow As EH_HtmlTableRow = m_rows.Item(row)
        Return ThisRow.Content(column)
      End Get
      Set(ByVal value As String)
        Dim ThisRow As EH_HtmlTableRow = m_rows.Item(row)
        ThisRow.Content(column) = value
      End Set
    End Property

    ''' <summary>
    ''' The getter reads row 0's width, so it needs at least one row. The setter writes the same
    ''' width into every row so a column stays consistent; with no rows it does nothing.
    ''' </summary>
    Public Property ColumnWidth(ByVal index As Integer) As Integer
      Get
        Return m_rows(0).Width(index)
      End Get
      Set(ByVal value As Integer)
        For Each row As EH_HtmlTableRow In m_rows
          row.Width(index) = value
        Next
      End Set
    End Property

    Public Property Border() As Integer
      Get
        Return m_border
      End Get
      Set(ByVal value As Integer)
        m_border = value
      End Set
    End Property

    Public Property Padding() As Integer
      Get
        Return m_padding
      End Get
      Set(ByVal value As Integer)
        m_padding = value
      End Set
    End Property

    Public Property Width() As Integer
      Get
        Return m_width
      End Get
      Set(ByVal value As Integer)
        ' Clamps the width to 1..100 percent, e.g. 150 becomes 100 and 0 or -5 becomes 1.
        m_width = Math.Min(Math.Max(value, 1), 100)
      End Set
    End Property

    Public Function FormatHtml() As String

      Dim lines As New List(Of String)

      ' Cell spacing is fixed at 0 and the border colour matches the grey of the header cells;
      ' rows follow in list order.
      lines.Add(String.Format("<TABLE WIDTH={0}% BORDER={1} BORDERCOLOR=""#dddddd"" CELLPADDING={2} CELLSPACING=0>", Width, Border, Padding))

      For Each row As EH_HtmlTableRow In m_rows
        lines.Add(row.FormatHtml)
      Next

      lines.Add("</TABLE>")

      Return String.Join(ControlChars.NewLine, lines.ToArray)

    End Function

  End Class

End Namespace
