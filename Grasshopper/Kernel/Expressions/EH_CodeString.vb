Namespace Kernel.Expressions

  ''' <summary>
  ''' Contains all information about a string or code component of a CodeString
  ''' </summary>
  Public Class EH_CodeStringSegment

#Region "properties and field"
    'Simple public properties

    Protected m_String As String
    Protected m_IsCode As Boolean

    Public Sub New(ByVal nString As String, ByVal bIsCode As Boolean)
      m_String = nString
      m_IsCode = bIsCode
    End Sub


    Public Property [String]() As String
      Get
        Return m_String
      End Get
      Set(ByVal value As String)
        m_String = value
      End Set
    End Property

    Public Property IsCode() As Boolean
      Get
        Return m_IsCode
      End Get
      Set(ByVal value As Boolean)
        m_IsCode = value
      End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Interprets a string segment as a string value.
    ''' String segments will have the double quotes at the start and the end removed.
    ''' Additionally, double quotes inside the string segment will be unescaped.
    ''' If the actual segment is a code segment, an exception will be thrown.
    ''' </summary>
    Public ReadOnly Property StringValue() As String
      Get
        ' Only literal segments hold quote escaping, so code segments are rejected here.
        If m_IsCode Then Throw New System.Exception("Code segment cannot be cast to a String segment")

        'Remove segment marking from regular strings
        Dim valueString As String = m_String
        If valueString Is Nothing Then Return String.Empty
        ' Values shorter than two characters are returned as stored, quotes included.
        If valueString.Length < 2 Then Return valueString

        If valueString.StartsWith("""") Then _
          valueString = valueString.Substring(1)

        ' An unterminated literal has no closing quote, so only the opening one is removed.
        If valueString.EndsWith("""") Then _
          valueString = valueString.Substring(0, valueString.Length - 1)

        'Replace double-double quotes with single double quotes
        valueString = valueString.Replace("""""", """")

        Return valueString
      End Get
    End Property

    ''' <summary>
    ''' Replace occurences of search string with replace string.
    ''' Replacing is permitted only inside the segment. 
    ''' </summary>
    Public Sub Replace(ByVal search As String, ByVal replace As String, Optional ByVal bIgnoreCase As Boolean = True)
      Dim index As Integer
      Dim pos As Integer = 0
      Do
        If bIgnoreCase Then
          index = m_String.IndexOf(search, pos, StringComparison.OrdinalIgnoreCase)
        Else
          index = m_String.IndexOf(search, pos, StringComparison.Ordinal)
        End If

        If index < 0 Then Exit Do
        pos = index + 1
        m_String = m_String.Substring(0, index) & replace & m_String.Substring(index + search.Length)
        ' Continue searching after the inserted text
        pos = index + If(replace, String.Empty).Length
      Loop While True
    End Sub

    ''' <summary>
    ''' Replace occurences of token with replace string.
    ''' Replacing is permitted only inside the segment. 
    ''' A token in the segment will only be replaced if it is not preceded or followed by an 
    ''' alphabetical character.
    ''' </summary>
    Public Sub ReplaceToken(ByVal token As String, ByVal replace As String, Optional ByVal bIgnoreCase As Boolean = True)
      Dim index As Integer
      Dim pos As Integer = 0
      Do
        If bIgnoreCase Then
          index = m_String.IndexOf(token, pos, StringComparison.OrdinalIgnoreCase)
        Else
          index = m_String.IndexOf(token, pos, StringComparison.Ordinal)
        End If

        If index < 0 Then Exit Do
        ' A match rejected by the boundary check is skipped by one character, so an overlapping
        ' later match is still found.
        pos = index + 1

        ' Check if there are no alpha characters before and after the token.
        ' If there are, then this is not a true token
        If index > 0 AndAlso IsAlpha(m_String(index - 1)) Then Continue Do
        ' Only letters and underscores count as word characters, so digits do not block a match.
        ' Replacing token x with 5 turns "max+x*2x" into "max+5*25".
        If index + token.Length < m_String.Length AndAlso IsAlpha(m_String(index + token.Length)) Then Continue Do

        m_String = m_String.Substring(0, index) & replace & m_String.Substring(index + token.Length)
        ' Continue searching after the inserted text
        pos = index + If(replace, String.Empty).Length
      Loop While True
    End Sub

    Protected Function IsAlpha(ByVal C As Char) As Boolean
      ' An underscore counts as a word character, so identifiers such as _x or x_1 are not split
      ' by token replacement.
      If C = "_"c Then Return True
      Return Char.IsLetter(C)
    End Function
#End Region

#Region "String Conversion"
    ''' <summary>
    ''' String conversion for debugging purposes
    ''' </summary>
    Public Overrides Function ToString() As String
      If m_IsCode Then
        ' A segment can be built with a null string through the constructor or the setter.
        If m_String Is Nothing Then Return "Empty code segment"
        Return String.Format("code: {0}", m_String)
      Else
        If m_String Is Nothing Then Return "Empty string segment"
        Return String.Format("string: {0}", m_String)
      End If
    End Function

#End Region

  End Class


  ''' <summary>
  ''' A CodeString partitions a string into string literal segments and code segments.
  ''' Code segments begin before a string literal and end right before a string literal
  ''' </summary>
  Public Class EH_CodeString

#Region "Fields and properties"
    'Simple public properties
    Protected m_Segments As List(Of EH_CodeStringSegment)

    Protected Const DoubleQuote As Char = """"c

    Public Sub New(ByVal input As String)
      Me.m_Segments = New List(Of EH_CodeStringSegment)()
      ParseNewString(input)
    End Sub

    ''' <summary>
    ''' Refill Segment collection with segments from a new string
    ''' </summary>
    Public Sub ParseNewString(ByVal input As String)
      ' Existing segments are discarded only after a non-null input has been accepted.
      If input Is Nothing Then Throw New Exception("EH_CodeString cannot be constructed with a null-reference")
      m_Segments.Clear()

      Dim bLastSegmentWasLiteral As Boolean = False

      ' Segments are contiguous and in input order, so Flatten returns the input unchanged until a
      ' replace runs. For a+"b""c"+d the segments are code a+, string "b""c" and code +d.
      Dim nCurrentToken As Integer = 0 ' index at which current segment begins
      Dim nCurrentPosition As Integer = 0
      While nCurrentPosition < input.Length

        If (input.Chars(nCurrentPosition) = DoubleQuote) Then

          If (bLastSegmentWasLiteral) Then
            'Quotes inside a literal are escaped using double quotes.
            'A double quote pair is skipped and remains part of the current literal.
            'A single quote ends the literal; anything after that quote is not part of this literal.

            If (nCurrentPosition < input.Length - 1) AndAlso input.Chars(nCurrentPosition + 1) = DoubleQuote Then
              ' Both quotes of an escaped pair stay in the literal, and the second one is skipped
              ' so it cannot close the literal.
              nCurrentPosition = nCurrentPosition + 2
            Else
              'We are in a literal segment, but we are encountering a quote that is not followed by another quote
              'Therefore, this quote ends the literal
              'The next segment will be a code segment
              m_Segments.Add(New EH_CodeStringSegment(input.Substring(nCurrentToken, nCurrentPosition - nCurrentToken + 1), False))
              nCurrentToken = nCurrentPosition + 1 ' next segment starts after quote
              nCurrentPosition += 1 ' move past the closing quote
              bLastSegmentWasLiteral = False
            End If
          Else

            'We are in a code segment and found a quote that starts a literal
            If nCurrentPosition <> nCurrentToken Then
              ' Close the preceding code segment
              m_Segments.Add(New EH_CodeStringSegment(input.Substring(nCurrentToken, nCurrentPosition - nCurrentToken), True))
            End If
            ' The literal starts at its opening quote, so string segments always keep their
            ' surrounding quotes.
            nCurrentToken = nCurrentPosition
            nCurrentPosition += 1
            bLastSegmentWasLiteral = True
          End If

        Else
          nCurrentPosition += 1
        End If
      End While

      ' An unterminated literal such as "abc at the end stays a string segment, so replacements in
      ' code segments never touch it.
      If nCurrentPosition <> nCurrentToken Then
        'We have leftover chars and must add a segment for them
        If bLastSegmentWasLiteral Then
          'The leftover chars are an unterminated literal
          m_Segments.Add(New EH_CodeStringSegment(input.Substring(nCurrentToken), Not bLastSegmentWasLiteral))
        Else
          'The leftover chars are code
          m_Segments.Add(New EH_CodeStringSegment(input.Substring(nCurrentToken), True))
        End If


      End If

    End Sub

#End Region

#Region "Enumerations and Flattening"
    ''' <summary>
    ''' Returns the segments contained in this CodeString
    ''' </summary>
    Public ReadOnly Property Segments As System.Collections.Generic.List(Of EH_CodeStringSegment)
      Get
        ' This is the internal list itself, so changes made through it show up in Flatten and in
        ' later replacements.
        Return m_Segments
      End Get
    End Property

    ''' <summary>
    ''' Returns the string that is represented by this CodeString
    ''' </summary>
    Public Function Flatten() As String
      ' An empty segment list flattens to an empty string.
      Dim flattenedString As String = String.Empty
      For Each segment As EH_CodeStringSegment In m_Segments
        flattenedString += segment.String
      Next
      Return flattenedString
    End Function

#End Region

#Region "CodeString manipulation"

    ''' <summary>
    ''' Replace occurences of search String with replace String in all code segments.
    ''' </summary>
    ''' <param name="bOmitNonCode">If true, replacing will occur only in code segments.</param>
    Public Sub Replace(ByVal search As String, ByVal replace As String, Optional ByVal bIgnoreCase As Boolean = True, Optional ByVal bOmitNonCode As Boolean = True)
      For Each segment As EH_CodeStringSegment In m_Segments
        ' Literal segments include their quotes, so with bOmitNonCode False the search also sees
        ' the quote characters.
        If bOmitNonCode = True AndAlso segment.IsCode = False Then
          Continue For
        End If
        segment.Replace(search, replace, bIgnoreCase)
      Next
    End Sub

    ''' <summary>
    ''' Replace occurences of token with replace string (in all code segments).
    ''' A token will only be replaced if it is not preceded or followed by an alphabetical character.
    ''' </summary>
    ''' <param name="bOmitNonCode">If true, replacing will occur only in code segments.</param>
    Public Sub ReplaceToken(ByVal search As String, ByVal replace As String, Optional ByVal bIgnoreCase As Boolean = True, Optional ByVal bOmitNonCode As Boolean = True)
      For Each segment As EH_CodeStringSegment In m_Segments
        If bOmitNonCode = True AndAlso segment.IsCode = False Then
          Continue For
        End If
        segment.ReplaceToken(search, replace, bIgnoreCase)
      Next
    End Sub
#End Region

  End Class

End Namespace
