' Wraps integer, double, boolean and string values as expression-parser variants. Each class
' inherits the matching goo type and keeps its value in that type's inherited field. It adds the
' parser interface on top: a type tag, a numeric flag, conversions to double, string and object,
' duplication, and conversion back to a goo. Only the integer and double classes report themselves
' numeric. The boolean class refuses conversion to double, and the string class converts only text
' that parses.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System
Imports System.Windows.Forms

Namespace Kernel.Expressions

  Public Class VAR_Integer
    Inherits Types.EH_Integer
    Implements IEH_ParserVariant

#Region " Constructors "
    ''' <summary>
    ''' The constructor writes straight into the field inherited from EH_Integer, so the goo value
    ''' and the variant value are the same storage.
    ''' </summary>
    Public Sub New(ByVal nValue As Int32)
      MyBase.New()
      m_number = nValue
    End Sub
#End Region

#Region " IEH_ParserVariant "
    ''' <summary>
    ''' Returns a separate instance holding the same value, so the copy and the original can be
    ''' changed independently.
    ''' </summary>
    Public Function DuplicateVariant() As IEH_ParserVariant Implements IEH_ParserVariant.DuplicateVariant
      Return (New VAR_Integer(m_number))
    End Function

    Public ReadOnly Property VariantType() As EH_VariantType Implements IEH_ParserVariant.VariantType
      Get
        Return EH_VariantType.Integer
      End Get
    End Property

    Public ReadOnly Property IsNumeric() As Boolean Implements IEH_ParserVariant.IsNumeric
      Get
        Return True
      End Get
    End Property

    Public Function VariantToDouble() As Double Implements IEH_ParserVariant.VariantToDouble
      Return (m_number)
    End Function

    Public Function VariantToString() As String Implements IEH_ParserVariant.VariantToString
      Return (m_number.ToString)
    End Function

    ''' <summary>
    ''' The number is boxed into an Object, so callers receive the value, not a reference to this
    ''' variant.
    ''' </summary>
    Public Function VariantToObject() As Object Implements IEH_ParserVariant.VariantToObject
      Return (m_number)
    End Function

    ''' <summary>
    ''' Produces a new EH_Integer with the same value rather than returning this VAR_Integer itself.
    ''' </summary>
    Public Function VariantToGoo() As IEH_Goo Implements IEH_ParserVariant.VariantToGoo
      Return (New EH_Integer(Me.m_number))
    End Function
#End Region

  End Class

  ''' <summary>
  ''' Double variant that mirrors VAR_Integer, but tags itself Double and converts back to an
  ''' EH_Number goo.
  ''' </summary>
  Public Class VAR_Double
    Inherits Types.EH_Number
    Implements IEH_ParserVariant

#Region " Constructors "
    Public Sub New(ByVal nValue As Double)
      MyBase.New()
      m_number = nValue
    End Sub
#End Region

#Region " IEH_ParserVariant "
    Public Function DuplicateVariant() As IEH_ParserVariant Implements IEH_ParserVariant.DuplicateVariant
      Return (New VAR_Double(m_number))
    End Function

    Public ReadOnly Property VariantType() As EH_VariantType Implements IEH_ParserVariant.VariantType
      Get
        Return EH_VariantType.Double
      End Get
    End Property

    Public ReadOnly Property IsNumeric() As Boolean Implements IEH_ParserVariant.IsNumeric
      Get
        Return True
      End Get
    End Property

    Public Function VariantToDouble() As Double Implements IEH_ParserVariant.VariantToDouble
      Return (m_number)
    End Function

    Public Function VariantToString() As String Implements IEH_ParserVariant.VariantToString
      Return (m_number.ToString)
    End Function

    Public Function VariantToObject() As Object Implements IEH_ParserVariant.VariantToObject
      Return (m_number)
    End Function

    Public Function VariantToGoo() As IEH_Goo Implements IEH_ParserVariant.VariantToGoo
      Return (New EH_Number(Me.m_number))
    End Function
#End Region

  End Class

  ''' <summary>
  ''' Boolean variant that reports itself non-numeric. Its VariantToDouble always throws, so True is
  ''' never read as 1.
  ''' </summary>
  Public Class VAR_Boolean
    Inherits Types.EH_Boolean
    Implements IEH_ParserVariant

#Region " Constructors "
    Public Sub New(ByVal nValue As Boolean)
      MyBase.New()
      m_bool = nValue
    End Sub
#End Region

#Region " IEH_ParserVariant "
    Public Function DuplicateVariant() As IEH_ParserVariant Implements IEH_ParserVariant.DuplicateVariant
      Return (New VAR_Boolean(m_bool))
    End Function

    Public ReadOnly Property VariantType() As EH_VariantType Implements IEH_ParserVariant.VariantType
      Get
        Return EH_VariantType.Boolean
      End Get
    End Property

    Public ReadOnly Property IsNumeric() As Boolean Implements IEH_ParserVariant.IsNumeric
      Get
        Return False
      End Get
    End Property

    Public Function VariantToDouble() As Double Implements IEH_ParserVariant.VariantToDouble
      Throw New Exception("Boolean cannot be cast to Double")
    End Function

    Public Function VariantToString() As String Implements IEH_ParserVariant.VariantToString
      If m_bool Then
        Return "True"
      Else
        Return "False"
      End If
    End Function

    Public Function VariantToObject() As Object Implements IEH_ParserVariant.VariantToObject
      Return (m_bool)
    End Function

    Public Function VariantToGoo() As IEH_Goo Implements IEH_ParserVariant.VariantToGoo
      Return (New EH_Boolean(m_bool))
    End Function
#End Region

  End Class

  ''' <summary>
  ''' String variant that reports itself non-numeric even when its text would parse, so IsNumeric
  ''' depends on the type, not the content.
  ''' </summary>
  Public Class VAR_String
    Inherits Types.EH_String
    Implements IEH_ParserVariant

#Region " Constructors "
    Public Sub New(ByVal nValue As String)
      MyBase.New()
      m_string = nValue
    End Sub
#End Region

#Region " IEH_ParserVariant "
    Public Function DuplicateVariant() As IEH_ParserVariant Implements IEH_ParserVariant.DuplicateVariant
      Return (New VAR_String(m_string))
    End Function

    Public ReadOnly Property VariantType() As EH_VariantType Implements IEH_ParserVariant.VariantType
      Get
        Return EH_VariantType.String
      End Get
    End Property

    Public ReadOnly Property IsNumeric() As Boolean Implements IEH_ParserVariant.IsNumeric
      Get
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Parses with Double.TryParse under the current culture. Text that does not parse, including
    ''' an empty string or Nothing, raises an exception instead of returning zero. For example,
    ''' "2.5" yields 2.5 where the culture uses a period as decimal separator.
    ''' </summary>
    Public Function VariantToDouble() As Double Implements IEH_ParserVariant.VariantToDouble
      Dim doubleFloatValue As Double
      If Not Double.TryParse(m_string, doubleFloatValue) Then Throw New Exception("String cannot be converted to Double")
      Return (doubleFloatValue)
    End Function

    Public Function VariantToString() As String Implements IEH_ParserVariant.VariantToString
      Return (m_string)
    End Function

    Public Function VariantToObject() As Object Implements IEH_ParserVariant.VariantToObject
      Return (m_string)
    End Function

    Public Function VariantToGoo() As IEH_Goo Implements IEH_ParserVariant.VariantToGoo
      Return (New EH_String(m_string))
    End Function
#End Region

  End Class

End Namespace
