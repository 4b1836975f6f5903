' Describes one expression-parser operator by name, symbol, description, type and precedence, and
' orders operators by symbol and then by precedence.
Option Strict On
Option Explicit On
Option Infer Off


Namespace Kernel.Expressions
  Public Class EH_ParserOperator : Implements IComparable(Of EH_ParserOperator)

    Public m_Name As String
    Public m_Symbol As Char
    Public m_Description As String
    Public m_Type As EH_OperatorType
    Public m_Precedence As EH_ParserPrecedence

    Public Sub New(ByVal nName As String, _
                   ByVal nSymbol As Char, _
                   ByVal nPrecedence As EH_ParserPrecedence, _
                   ByVal nType As EH_OperatorType, _
                   ByVal nDescription As String)
      m_Name = nName
      m_Symbol = nSymbol
      m_Precedence = nPrecedence
      m_Type = nType
      m_Description = nDescription
    End Sub

    Public Function CompareTo(ByVal other As EH_ParserOperator) As Integer _
    Implements IComparable(Of EH_ParserOperator).CompareTo
      ' Operators sort by symbol first. For equal symbols, an Invalid precedence on either side
      ' counts as equal, so a probe with Invalid precedence matches any operator sharing its
      ' symbol, for example in a search of a sorted list.
      If Me.m_Symbol > other.m_Symbol Then Return 1
      If Me.m_Symbol < other.m_Symbol Then Return -1
      If Me.m_Precedence = EH_ParserPrecedence.Invalid Or other.m_Precedence = EH_ParserPrecedence.Invalid Then
        Return 0
      End If
      If Me.m_Precedence > other.m_Precedence Then Return 1
      If Me.m_Precedence < other.m_Precedence Then Return -1
      Return 0
    End Function
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
      If obj Is Nothing Then Return False
      If Not TypeOf obj Is EH_ParserOperator Then Return False

      Dim other As EH_ParserOperator = CType(obj, EH_ParserOperator)
      ' Equality is stricter than CompareTo: symbol and precedence must both match exactly, so
      ' Invalid matches only Invalid.
      If Me.m_Symbol <> other.m_Symbol Then Return False
      If Me.m_Precedence <> other.m_Precedence Then Return False

      Return True
    End Function
  End Class
End Namespace
