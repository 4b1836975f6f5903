' Holds one parser token as its text, token class and precedence level, and orders symbols by text
' and then by level.
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

Namespace Kernel.Expressions
  Public Class EH_ParserSymbol
    Implements IComparable(Of EH_ParserSymbol)

#Region "Members"
    Public m_Token As String
    Public m_Class As EH_ParserTokenClass
    Public m_Level As EH_ParserPrecedence
#End Region

#Region "Constructors"
    Public Sub New()

    End Sub
    Public Sub New(ByVal nToken As String, ByVal nClass As EH_ParserTokenClass, ByVal nLevel As EH_ParserPrecedence)
      m_Token = nToken
      m_Class = nClass
      m_Level = nLevel
    End Sub
    ''' <summary>
    ''' Prints the class and token but not the level, so symbols that differ only in level print
    ''' alike.
    ''' </summary>
    Public Overloads Overrides Function ToString() As String
      Return String.Format("Symbol: {0}  -> {1}", m_Class, m_Token)
    End Function
#End Region

#Region "Standard methods"
    ''' <summary>
    ''' Orders by token text first, then by level. An Invalid level on either side acts as a
    ''' wildcard, so "+" at Invalid compares equal to "+" at any level.
    ''' </summary>
    Public Function CompareTo(ByVal other As EH_ParserSymbol) As Integer Implements System.IComparable(Of EH_ParserSymbol).CompareTo
      'Try to compare the tokens. 
      If m_Token > other.m_Token Then Return 1
      If m_Token < other.m_Token Then Return -1

      'The tokens are the same, so try to compare on level. 
      If (m_Level = EH_ParserPrecedence.Invalid) Or (other.m_Level = EH_ParserPrecedence.Invalid) Then Return 0
      If (m_Level > other.m_Level) Then Return 1
      If (m_Level < other.m_Level) Then Return -1

      'Both are the same.
      Return 0
    End Function
    ''' <summary>
    ''' Stricter than CompareTo: token, level and class must all match, and an Invalid level equals
    ''' only Invalid.
    ''' </summary>
    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
      If obj Is Nothing Then Return False
      If Not TypeOf (obj) Is EH_ParserSymbol Then Return False

      Dim other As EH_ParserSymbol = DirectCast(obj, EH_ParserSymbol)
      If m_Token <> other.m_Token Then Return False
      If m_Level <> other.m_Level Then Return False
      If m_Class <> other.m_Class Then Return False

      Return True
    End Function
#End Region

  End Class
End Namespace
