' Stores an expression as a list of characters and builds a parallel table that gives each
' character a type, tracking comment and quoted-string state as it scans. The indexer, Next and
' Prev return a sentinel character instead of throwing outside the valid range, which lets
' BuildLUT look ahead and behind freely. The table is filled only by BuildLUT, so it must be run
' again after the list is edited.
Namespace Kernel.Expressions

  Public Class EH_ExpressionString
    Inherits List(Of Char)

    ''' <summary>
    ''' One EH_CharType per character once BuildLUT has run; it stays empty when the input was null
    ''' or empty.
    ''' </summary>
    Protected m_t As New List(Of EH_CharType)

    ''' <summary>
    ''' Sentinel returned by the position lookups for out-of-range indices, so comparisons with real
    ''' characters fail.
    ''' </summary>
    Protected Shared invalid As Char = ChrW(64335)

    Protected Shared quote As Char = "'"c
    Protected Shared dquote As Char = """"c
    Protected Shared space As Char = " "c
    Protected Shared dot As Char = "."c
    Protected Shared comma As Char = ","c
    Protected Shared colon As Char = ":"c
    Protected Shared scolon As Char = ";"c
    Protected Shared underbar As Char = "_"c
    Protected Shared tab As Char = Convert.ToChar(vbTab)
    Protected Shared linefeed As Char = ChrW(10)
    Protected Shared [return] As Char = ChrW(13)

    Protected Shared paren_open As Char = "("c
    Protected Shared paren_close As Char = ")"c
    Protected Shared bracket_open As Char = "{"c
    Protected Shared bracket_closed As Char = "}"c

    Public Sub New(ByVal [in] As String)
      ' Null or empty input leaves both the characters and the table empty without running
      ' BuildLUT.
      If String.IsNullOrEmpty([in]) Then Return

      Me.AddRange([in].ToCharArray)
      Me.BuildLUT()
    End Sub

    Public Overrides Function ToString() As String
      If (Me.Count = 0) Then
        Return String.Empty
      Else
        Return New String(Me.ToArray)
      End If
    End Function

    Public Sub BuildLUT()
      Me.m_t.Clear()

      Me.m_t.Capacity = Me.Count

      Dim v As Char = Nothing
      Dim str As Boolean = False
      Dim line As Boolean = False
      For k As Integer = 0 To Me.Count - 1
        v = Me(k)
        ' After a single quote, everything up to a CR or LF is Comment, and that line break is
        ' EndOfLine.
        If line Then
          If (v = linefeed) OrElse (v = [return]) Then
            line = False
            Me.m_t.Add(EH_CharType.EndOfLine)
          Else
            Me.m_t.Add(EH_CharType.Comment)
          End If
        ElseIf str Then
          If v = dquote Then
            ' Inside a string, a doubled quote is an escape: both characters are LiteralQuote and
            ' k skips the second. For "a""b", the middle pair does not end the string.
            If Me.Next(k) = dquote Then
              Me.m_t.Add(EH_CharType.LiteralQuote)
              Me.m_t.Add(EH_CharType.LiteralQuote)
              k += 1
            Else
              Me.m_t.Add(EH_CharType.EndQuote)
              str = False
            End If
          Else
            Me.m_t.Add(EH_CharType.LiteralQuote)
          End If
        Else
          If v = quote Then
            Me.m_t.Add(EH_CharType.Quote)
            line = True

          ElseIf v = dquote Then
            Me.m_t.Add(EH_CharType.DoubleQuote)
            str = True

          ElseIf v = dot Then
            Me.m_t.Add(EH_CharType.Dot)

          ElseIf v = comma Then
            Me.m_t.Add(EH_CharType.Comma)

          ElseIf v = colon Then
            Me.m_t.Add(EH_CharType.Colon)

          ElseIf v = scolon Then
            Me.m_t.Add(EH_CharType.SemiColon)

          ElseIf v = space OrElse v = tab Then
            Me.m_t.Add(EH_CharType.WhiteSpace)

          Else
            ' A space followed by an underscore is SelfClosing when it ends the text or comes
            ' right before CR or LF; example "x _" + LF. In any other case the underscore falls
            ' through to Invalid.
            If v = underbar AndAlso Me.Prev(k) = space Then
              If k <> Me.Count - 1 Then
                If Me.Next(k) = linefeed Then GoTo self_closing
                If Me.Next(k) = [return] Then GoTo self_closing

              Else
self_closing:
                Me.m_t.Add(EH_CharType.SelfClosing) : Continue For

              End If
            End If

            ' Every other character, letters and digits included, is tagged Invalid.
            Me.m_t.Add(EH_CharType.Invalid)

          End If
        End If
      Next
    End Sub

#Region "String behaviour"

    Default Public ReadOnly Property [Char](ByVal index As Integer) As Char
      Get
        If index < 0 Then Return invalid
        If index >= Me.Count Then Return invalid
        Return Me.Item(index)
      End Get
    End Property

    Public ReadOnly Property [Next](ByVal index As Integer) As Char
      Get
        ' The last index has no successor, so it also yields the sentinel.
        If index >= Me.Count - 1 Then Return invalid
        Return Me.Item(index + 1)
      End Get
    End Property

    Public ReadOnly Property Prev(ByVal index As Integer) As Char
      Get
        If index <= 0 Then Return invalid
        Return Me.Item(index - 1)
      End Get
    End Property

#End Region

    Public Function IsWhiteSpace(ByVal index As Integer) As Boolean
      Return Me(index) = space OrElse Me(index) = tab
    End Function

    ''' <summary>
    ''' Toggles on each double quote from the start up to and including index. An opening quote
    ''' therefore reports True, a closing quote reports False, and an escaped pair toggles twice.
    ''' </summary>
    Public Function IsInString(ByVal index As Integer) As Boolean
      Dim qCount As Integer = 0
      Dim inString As Boolean = False

      For i As Integer = 0 To index
        If Me(i) = dquote Then inString = Not inString
      Next
      Return inString
    End Function

  End Class

End Namespace
