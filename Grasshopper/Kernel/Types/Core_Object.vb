Imports System.Windows.Forms
Imports Grasshopper.GUI.Gradient
Imports Grasshopper.Kernel.Expressions
Imports Grasshopper.Kernel.Parameters

Namespace Kernel.Types

#Region "Object"

  ''' <summary>
  ''' Wraps any IEH_Goo. A wrapped Nothing makes the item invalid and prints as "Null".
  ''' </summary>
  Public Class EH_Object
    Inherits EH_Goo

#Region "Members"

    ''' <summary>
    ''' Holds the wrapped item, and Nothing is the invalid state. The one-argument constructor and
    ''' the Value setter store the reference they are given, so whoever passed it in can still
    ''' change the same object.
    ''' </summary>
    Protected m_object As IEH_Goo

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Leaves m_object as Nothing, so a new instance is invalid and prints as "Null" until Value or
    ''' CastFrom supplies an item.
    ''' </summary>
    Public Sub New()
      MyBase.New()
    End Sub
    ''' <summary>
    ''' Stores the given reference as is; the caller's object and this wrapper share it.
    ''' </summary>
    Public Sub New(ByVal iOther As IEH_Goo)
      m_object = iOther
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Delegates to DuplicateObject, so callers that only know IEH_Goo still get an EH_Object back.
    ''' </summary>
    Public Overrides Function Duplicate() As IEH_Goo
      Return DuplicateObject()
    End Function
    ''' <summary>
    ''' How deep the copy goes depends entirely on the wrapped item's Duplicate.
    ''' </summary>
    Public Function DuplicateObject() As EH_Object
      ' An empty wrapper is copied as a new empty wrapper rather than by calling Duplicate on
      ' Nothing.
      If m_object Is Nothing Then
        Return New EH_Object
      Else
        Return New EH_Object(m_object.Duplicate)
      End If
    End Function

#End Region

#Region "Properties"

    ''' <summary>
    ''' Neither accessor copies anything: the getter hands out the stored reference, and setting
    ''' Nothing makes the wrapper invalid.
    ''' </summary>
    Public Property Value() As IEH_Goo
      Get
        Return m_object
      End Get
      Set(ByVal v As IEH_Goo)
        m_object = v
      End Set
    End Property

#End Region

#Region "Type Casting"

    ''' <summary>
    ''' When conversion fails, m_object keeps its previous value.
    ''' </summary>
    Public Overloads Overrides Function CastFrom(ByVal source As Object) As Boolean

      ' Only a non-Nothing result from EH_DataConverter.ToGoo is stored. Whatever that result is,
      ' it replaces the wrapped item outright rather than being merged into it.
      Dim Goo As IEH_Goo = EH_DataConverter.ToGoo(source)
      If Goo Is Nothing Then Return False

      m_object = Goo
      Return True

    End Function
    ''' <summary>
    ''' The cast is entirely the wrapped item's own CastTo. An empty wrapper returns False without
    ''' touching target.
    ''' </summary>
    Public Overloads Overrides Function CastTo(Of T)(ByRef target As T) As Boolean

      If m_object Is Nothing Then Return False
      Return m_object.CastTo(Of T)(target)

    End Function

#End Region

#Region "Preview"
    'Inherit
#End Region

#Region "Misc"

    ''' <summary>
    ''' Only checks that an item is present; the wrapped item's own IsValid is not consulted, so a
    ''' wrapper around an EH_Number holding NaN still reports valid.
    ''' </summary>
    Public Overrides ReadOnly Property IsValid As Boolean
      Get
        Return (Not m_object Is Nothing)
      End Get
    End Property
    Public Overrides Function ToString() As String
      If (m_object Is Nothing) Then Return "Null"

      Return m_object.ToString
    End Function

    ''' <summary>
    ''' These descriptions are the same whatever type is wrapped; only ToString reflects the wrapped
    ''' item.
    ''' </summary>
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "Generic goo"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Goo"
      End Get
    End Property

#End Region

  End Class

#End Region
#Region "Number"

  ''' <summary>
  ''' Double wrapper in which NaN marks the invalid state; infinities count as valid.
  ''' </summary>
  Public Class EH_Number
    Inherits EH_Goo
    Implements IComparable(Of EH_Number)

#Region "Members"

    ''' <summary>
    ''' NaN in this field is the only value that makes the item invalid, and it is what every failed
    ''' parse stores.
    ''' </summary>
    Protected m_number As Double

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Zero rather than NaN, so a default instance is valid.
    ''' </summary>
    Public Sub New()
      MyBase.New()

      m_number = 0.0

    End Sub
    Public Sub New(ByVal nNumber As Double)
      MyBase.New()
      m_number = nNumber
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Double is a value type, so the copy is fully independent of this instance.
    ''' </summary>
    Public Overrides Function Duplicate() As IEH_Goo
      Return DuplicateNumber()
    End Function
    Public Function DuplicateNumber() As EH_Number
      Return New EH_Number(m_number)
    End Function

#End Region

#Region "Operators"

    ''' <summary>
    ''' Nothing maps to NaN, the same value that makes IsValid false.
    ''' </summary>
    Public Overloads Shared Widening Operator CType( _
    ByVal [in] As EH_Number) As Double
      If [in] Is Nothing Then Return Double.NaN
      Return [in].Value
    End Operator

#End Region

#Region "Parser"

    ''' <summary>
    ''' Builds a proxy around this instance; the proxy's FromString and formatting members work
    ''' through that owner.
    ''' </summary>
    Public Overrides Function EmitProxy() As IEH_GooProxy
      Return New EH_NumberProxy(Me)
    End Function
    ''' <summary>
    ''' Editing front end for an EH_Number. Its read-only properties carry System.ComponentModel
    ''' attributes that group them for display in a property grid.
    ''' </summary>
    Public Class EH_NumberProxy
      Inherits EH_GooProxy(Of EH_Number)

      Public Sub New(ByVal Value As EH_Number)
        MyBase.New(Value)
      End Sub


      Public Overrides ReadOnly Property IsParsable() As Boolean
        Get
          Return True
        End Get
      End Property
      ''' <summary>
      ''' Every failure path (null result, non-numeric result or exception) overwrites the owner
      ''' with NaN, so the previous value never survives a failed parse.
      ''' </summary>
      Public Overrides Function FromString(ByVal [in] As String) As Boolean

        ' Only the number proxy runs the input through RewriteForEvaluator before evaluating it;
        ' the integer proxy passes text to the parser unchanged.
        [in] = EH_ExpressionSyntaxWriter.RewriteForEvaluator([in])

        Dim rc As Boolean
        ' A fresh parser is created on every call, so no evaluation state carries from one parse
        ' to the next.
        Dim Parser As New Grasshopper.Kernel.Expressions.EH_ExpressionParser
        Try
          Dim S As IEH_ParserVariant = Parser.Evaluate([in])
          If S Is Nothing Then
            m_owner.Value = Double.NaN
            rc = False
          Else
            ' The result is checked with IsNumeric before VariantToDouble is called, so a
            ' non-numeric result is stored as NaN rather than converted.
            If S.IsNumeric Then
              m_owner.Value = S.VariantToDouble
              rc = True
            Else
              m_owner.Value = Double.NaN
              rc = False
            End If
          End If
        Catch ex As Exception
          m_owner.Value = Double.NaN
          rc = False
        End Try

        Return rc

      End Function
      ''' <summary>
      ''' The infinity and NaN checks come first, so the named-constant matches and the owner's own
      ''' formatting only ever see finite values. CDbl(m_owner) goes through the widening operator,
      ''' which maps a missing owner to NaN.
      ''' </summary>
      Public Overrides Function ToString() As String

        If Double.IsPositiveInfinity(CDbl(m_owner)) Then Return String.Format("{0}", Double.PositiveInfinity)
        If Double.IsNegativeInfinity(CDbl(m_owner)) Then Return String.Format("{0}", Double.NegativeInfinity)
        If Double.IsNaN(CDbl(m_owner)) Then Return String.Format("{0}", Double.NaN)

        ' Exact equality only: 3.14159 prints as a number, not "Pi".
        If m_owner.Value = Double.Epsilon Then Return "Epsilon"
        If m_owner.Value = Math.PI Then Return "Pi"
        If m_owner.Value = Math.E Then Return "e"


        ' Finite values without a name fall back to the owner's ToString, which formats through
        ' EH_DataConverter.FormatDouble.
        Return m_owner.ToString

      End Function

      <System.ComponentModel.Description("The scientific numeric format of the value")> _
      <System.ComponentModel.DisplayName("Scientific notation")> _
      <System.ComponentModel.Category("Format")> _
      Public ReadOnly Property FormatScientific() As String
        Get
          If Double.IsPositiveInfinity(CDbl(m_owner)) Then Return "Positive Infinity"
          If Double.IsNegativeInfinity(CDbl(m_owner)) Then Return "Negative Infinity"
          If Double.IsNaN(CDbl(m_owner)) Then Return "NaN"

          ' E format uses six decimals, e.g. 1234.5 gives "1.234500E+003".
          Return String.Format("{0:E}", m_owner.Value)
        End Get
      End Property
      <System.ComponentModel.Category("Format")> _
      <System.ComponentModel.Description("The sign of the number")> _
      Public ReadOnly Property Sign() As String
        Get
          ' NaN fails all three comparisons and falls through to "unspecified".
          If (m_owner.Value = 0) Then Return "no sign"
          If (m_owner.Value > 0) Then Return "positive"
          If (m_owner.Value < 0) Then Return "negative"
          Return "unspecified"
        End Get
      End Property

      <System.ComponentModel.Category("Format")> _
      <System.ComponentModel.DisplayName("Number")> _
      <System.ComponentModel.Description("Number")> _
      Public ReadOnly Property Number() As String
        Get
          ' NaN is handed to the proxy's ToString, which returns the NaN text before any rounding
          ' is tried.
          If Double.IsNaN(m_owner.Value) Then Return ToString()
          ' Assigning the owner to a Double uses the widening operator defined above.
          Dim d As Double = m_owner
          ' Rounding to 12 places hides binary noise before round-trip formatting: 0.1 + 0.2
          ' (0.30000000000000004) shows as "0.3".
          d = Math.Round(d, 12)
          Return String.Format("{0:R}", d)
        End Get
      End Property

    End Class

#End Region

#Region "Properties"

    ''' <summary>
    ''' The setter accepts any Double, so assigning NaN makes the item invalid.
    ''' </summary>
    Public Property Value() As Double
      Get
        Return m_number
      End Get
      Set(ByVal v As Double)
        m_number = v
      End Set
    End Property

#End Region

#Region "Format Casting"
    Public Overloads Overrides Function CastFrom(ByVal source As Object) As Boolean
      Return EH_DataConverter.ToDouble(source, m_number)
    End Function
    Public Overloads Overrides Function CastTo(Of T)(ByRef target As T) As Boolean

      ' IsAssignableFrom also accepts Object, so an Object target gets a boxed Double because this
      ' test runs first.
      If GetType(T).IsAssignableFrom(EH_TypeLib.t_double) Then
        ' CObj boxes the Double and CType unboxes or casts it to T, which succeeds because T was
        ' just shown to accept a Double.
        target = CType(CObj(m_number), T)
        Return True
      End If
      ' Reached only when T cannot hold a Double, for example Single itself.
      If GetType(T).IsAssignableFrom(EH_TypeLib.t_single) Then
        ' Single has less precision; magnitudes beyond its range become infinity.
        target = CType(CObj(Convert.ToSingle(m_number)), T)
        Return True
      End If

      ' Any other target type is refused and target is left as it was.
      Return False

    End Function

#End Region

#Region "Preview"
    'inherits from IEH_Goo (no GDI interfaces?)
#End Region

#Region "Misc"

    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        Return (Not Double.IsNaN(m_number))
      End Get
    End Property

    Public Overrides Function ToString() As String
      ' Display text comes from EH_DataConverter.FormatDouble, the same formatter the proxy falls
      ' back to.
      Return EH_DataConverter.FormatDouble(m_number)
    End Function

    Public Overrides ReadOnly Property TypeDescription() As String
      Get
        Return "A double-precision, floating point number"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Number"
      End Get
    End Property

#End Region

#Region "Read and write"
    ''' <summary>
    ''' Reads exactly one double, matching the single WriteDouble in Write_WRM; the two must stay in
    ''' step or later reads in the archive shift.
    ''' </summary>
    Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean

      m_number = iReader.ReadDouble
      Return True

    End Function
    Public Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean

      iWriter.WriteDouble(m_number)
      Return True

    End Function

    ''' <summary>
    ''' Same key as EH_Integer, but stored as a double.
    ''' </summary>
    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      writer.SetDouble("number", m_number)
      Return True
    End Function
    ''' <summary>
    ''' Reads the same "number" key that Write stores.
    ''' </summary>
    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      m_number = reader.GetDouble("number")
      Return True
    End Function

#End Region

#Region "Support : IComparable(T)"

    ''' <summary>
    ''' other must not be Nothing. Double.CompareTo sorts NaN below every number and treats two NaNs
    ''' as equal.
    ''' </summary>
    Public Function CompareTo(ByVal other As EH_Number) As Integer Implements IComparable(Of EH_Number).CompareTo
      ' Compares the raw doubles, so two EH_Number objects holding equal values return 0 whatever
      ' their identity.
      Return m_number.CompareTo(other.m_number)
    End Function
#End Region

  End Class

#End Region
#Region "Integer"

  ''' <summary>
  ''' 32-bit integer wrapper; every value is valid.
  ''' </summary>
  Public Class EH_Integer
    Inherits EH_Goo

#Region "Members"

    ''' <summary>
    ''' Every Integer is a legal value here; nothing marks an invalid state.
    ''' </summary>
    Protected m_number As Integer

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Zero by default, which is also the value a failed parse stores.
    ''' </summary>
    Public Sub New()
      MyBase.New()

      m_number = 0

    End Sub
    Public Sub New(ByVal nNumber As Integer)
      MyBase.New()

      m_number = nNumber

    End Sub
#End Region

#Region "Methods"

    Public Overrides Function Duplicate() As IEH_Goo
      Return DuplicateInteger()
    End Function
    Public Function DuplicateInteger() As EH_Integer
      Return New EH_Integer(m_number)
    End Function

#End Region

#Region "Operators"

    Public Shared Widening Operator CType( _
    ByVal [in] As EH_Integer) As Integer
      ' Nothing maps to 0, since integers have no invalid value.
      If [in] Is Nothing Then Return 0
      Return [in].Value
    End Operator

#End Region

#Region "Parser"

    ''' <summary>
    ''' Builds a proxy around this instance; its members read and write this item's Value.
    ''' </summary>
    Public Overrides Function EmitProxy() As IEH_GooProxy
      Return New EH_IntegerProxy(Me)
    End Function
    Public Class EH_IntegerProxy
      Inherits EH_GooProxy(Of EH_Integer)

      Public Sub New(ByVal Value As EH_Integer)
        MyBase.New(Value)
      End Sub

      Public Overrides ReadOnly Property IsParsable() As Boolean
        Get
          Return True
        End Get
      End Property
      ''' <summary>
      ''' Every failure stores 0, which is also a legal result, so only the returned flag tells a
      ''' failed parse from a genuine zero. The previous value never survives a call.
      ''' </summary>
      Public Overrides Function FromString(ByVal [in] As String) As Boolean

        Dim rc As Boolean

        Dim Parser As New Grasshopper.Kernel.Expressions.EH_ExpressionParser
        Try
          ' Unlike the number proxy, the text is evaluated without any syntax rewriting first.
          Dim S As IEH_ParserVariant = Parser.Evaluate([in])
          If S Is Nothing Then
            m_owner.Value = 0
            rc = False
          Else
            If S.IsNumeric Then
              Dim d As Double = S.VariantToDouble
              ' Out-of-range results clamp, e.g. 3e9 becomes 2147483647. NaN fails both tests, so
              ' CInt throws and the Catch stores 0.
              If d < Int32.MinValue Then
                m_owner.Value = Int32.MinValue
              ElseIf d > Int32.MaxValue Then
                m_owner.Value = Int32.MaxValue
              Else
                ' CInt rounds halves to even: 2.5 gives 2, 3.5 gives 4.
                m_owner.Value = CInt(d)
              End If
              ' Reports success even when the value was clamped, so a caller cannot tell 3e9 apart
              ' from a true 2147483647.
              rc = True
            Else
              m_owner.Value = 0
              rc = False
            End If
          End If
        Catch ex As Exception
          m_owner.Value = 0
          rc = False
        End Try

        Return rc

      End Function

      <System.ComponentModel.Description("The sign of the number")> _
      <System.ComponentModel.Category("Number")> _
      Public ReadOnly Property Sign() As String
        Get
          ' An integer always falls into one of the first three cases.
          If (m_owner.Value = 0) Then Return "no sign"
          If (m_owner.Value > 0) Then Return "positive"
          If (m_owner.Value < 0) Then Return "negative"
          Return "unspecified"
        End Get
      End Property

      <System.ComponentModel.Description("Decimal notation")> _
      <System.ComponentModel.Category("Format")> _
      <System.ComponentModel.DisplayName("Dec")> _
      Public ReadOnly Property DecimalFormat() As String
        Get
          ' Decimal text is simply the proxy's ToString.
          Return Me.ToString
        End Get
      End Property
      <System.ComponentModel.DisplayName("Hex")> _
      <System.ComponentModel.Description("Hexadecimal notation")> _
      <System.ComponentModel.Category("Format")> _
      Public ReadOnly Property HexadecimalFormat() As String
        Get
          ' Hex of a negative value is two's complement, e.g. -1 gives "#FFFFFFFF".
          Return String.Format("#{0}", Hex(m_owner.Value))
        End Get
      End Property
      <System.ComponentModel.Description("Octal notation")> _
      <System.ComponentModel.Category("Format")> _
      <System.ComponentModel.DisplayName("Oct")> _
      Public ReadOnly Property OctalFormat() As String
        Get
          ' Oct, like Hex, gives the two's complement of negatives, e.g. -1 gives "@37777777777".
          ' The "@" and "#" prefixes mark the base.
          Return String.Format("@{0}", Oct(m_owner.Value))
        End Get
      End Property
      <System.ComponentModel.Description("Binary notation")> _
      <System.ComponentModel.Category("Format")> _
      <System.ComponentModel.DisplayName("Bin")> _
      Public ReadOnly Property BinaryFormat() As String
        Get

          Dim S As String = String.Empty

          ' The absolute value is taken as a Long because Math.Abs on Int32.MinValue would
          ' overflow. Through Long it is 2147483648, which still fits in UInt32.
          Dim V As UInt32 = CType(Math.Abs(CLng(m_owner.Value)), UInt32)

          ' 33 passes leave a leading zero that TrimStart removes along with the others.
          For i As Integer = 0 To 32
            ' Tests the lowest bit and prepends its digit, so the most significant bit ends up
            ' first. For 5 the passes produce 1, then 0, then 1, giving "101" followed by leading
            ' zeros.
            If (V And &H1UI) = &H1 Then
              S = "1" & S
            Else
              S = "0" & S
            End If
            V = V >> 1
          Next

          S = S.TrimStart("0"c)
          ' Padding to at least eight digits: 5 gives "00000101", -5 gives "-00000101", 0 gives
          ' "00000000".
          If S.Length < 8 Then S = New String("0"c, 8 - S.Length) & S
          ' The minus sign is added after padding, so it precedes the zeros. The digits are the
          ' magnitude, not two's complement as in Hex and Oct.
          If (m_owner.Value < 0) Then S = "-" & S

          Return S

        End Get
      End Property

    End Class

#End Region

#Region "Properties"

    Public Property Value() As Integer
      Get
        Return m_number
      End Get
      Set(ByVal v As Integer)
        m_number = v
      End Set
    End Property

#End Region

#Region "Format Casting"
    ''' <summary>
    ''' m_number is passed by reference, so EH_DataConverter.ToInteger writes straight into the
    ''' field and its result is returned.
    ''' </summary>
    Public Overloads Overrides Function CastFrom(ByVal source As Object) As Boolean
      Return EH_DataConverter.ToInteger(source, m_number)
    End Function
    Public Overloads Overrides Function CastTo(Of T)(ByRef target As T) As Boolean

      ' Both tests store the same boxed Integer. A target such as Object that can hold an Int32 is
      ' satisfied by the first test.
      If GetType(T).IsAssignableFrom(EH_TypeLib.t_int32) Then
        target = CType(CObj(m_number), T)
        Return True
      End If
      If GetType(T).IsAssignableFrom(EH_TypeLib.t_integer) Then
        target = CType(CObj(m_number), T)
        Return True
      End If

      ' Other targets, including Double, are refused here, and target is left unchanged.
      Return False

    End Function
#End Region

#Region "Preview"
    'inherits from IEH_Goo (no GDI interfaces?)
#End Region

#Region "Misc"

    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        Return True
      End Get
    End Property

    Public Overrides Function ToString() As String
      ' Plain Integer.ToString, using the current culture.
      Return m_number.ToString
    End Function

    Public Overrides ReadOnly Property TypeDescription() As String
      Get
        Return "A 32bit, signed integer"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Integer"
      End Get
    End Property

#End Region

#Region "Read and write"
    ''' <summary>
    ''' Reads one Int32 to mirror the single WriteInt32 in Write_WRM.
    ''' </summary>
    Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean

      m_number = iReader.ReadInt32
      Return True

    End Function
    Public Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean

      iWriter.WriteInt32(m_number)
      Return True

    End Function

    ''' <summary>
    ''' Uses the same "number" key as EH_Number but writes it as Int32, so Read here expects an
    ''' integer entry under that key.
    ''' </summary>
    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      writer.SetInt32("number", m_number)
      Return True
    End Function
    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      m_number = reader.GetInt32("number")
      Return True
    End Function

#End Region

#Region "Support : IComparable(T)"
    ''' <summary>
    ''' Compares the raw integers; other must not be Nothing, since its field is read directly.
    ''' </summary>
    Public Function CompareTo(ByVal other As EH_Integer) As Integer
      Return m_number.CompareTo(other.m_number)
    End Function
#End Region

  End Class

#End Region
#Region "String"

  ''' <summary>
  ''' Text wrapper in which Nothing is kept apart from the empty string: Nothing is invalid, yet
  ''' both print as empty.
  ''' </summary>
  Public Class EH_String
    Inherits EH_Goo

#Region "Members"

    ''' <summary>
    ''' Nothing and String.Empty are distinct states here, and both archive formats below keep them
    ''' apart.
    ''' </summary>
    Protected m_string As String

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Defaults to empty rather than Nothing, so a new instance is valid.
    ''' </summary>
    Public Sub New()
      MyBase.New()

      m_string = String.Empty

    End Sub
    ''' <summary>
    ''' Stores the argument as given, so passing Nothing produces an invalid instance.
    ''' </summary>
    Public Sub New(ByVal nString As String)
      MyBase.New()

      m_string = nString

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' .NET strings are immutable, so sharing the reference gives the copy the same independence as
    ''' a deep copy would.
    ''' </summary>
    Public Overrides Function Duplicate() As IEH_Goo
      Return DuplicateString()
    End Function
    Public Function DuplicateString() As EH_String
      Return New EH_String(m_string)
    End Function

#End Region

#Region "Operators"

    Public Overloads Shared Widening Operator CType( _
    ByVal [in] As EH_String) As String
      ' A Nothing wrapper and a wrapper holding Nothing both convert to Nothing.
      If [in] Is Nothing Then Return Nothing
      Return [in].Value
    End Operator

#End Region

#Region "Parser"

    ''' <summary>
    ''' Builds a proxy around this instance for text entry and property display.
    ''' </summary>
    Public Overrides Function EmitProxy() As IEH_GooProxy
      Return New EH_StringProxy(Me)
    End Function
    Public Class EH_StringProxy
      Inherits EH_GooProxy(Of EH_String)
      Public Sub New(ByVal Value As EH_String)
        MyBase.New(Value)
      End Sub


      Public Overrides ReadOnly Property IsParsable() As Boolean
        Get
          Return True
        End Get
      End Property
      ''' <summary>
      ''' Nothing input is stored as empty. Any text is accepted, so this reports True after
      ''' storing the text.
      ''' </summary>
      Public Overrides Function FromString(ByVal [in] As String) As Boolean

        ' Mapping Nothing to empty means parsing can never leave the owner invalid.
        If [in] Is Nothing Then [in] = String.Empty
        m_owner.Value = [in]

        Return True

      End Function

      <System.ComponentModel.Description("Number of characters")> _
      <System.ComponentModel.Category("Misc")> _
      Public ReadOnly Property Length() As Integer
        Get
          ' Guards against a Nothing value, which would otherwise throw on .Length.
          If String.IsNullOrEmpty(m_owner.Value) Then Return 0
          Return m_owner.Value.Length
        End Get
      End Property
      <System.ComponentModel.Description("True if the string contains newline characters")> _
      <System.ComponentModel.Category("Misc")> _
      Public ReadOnly Property MultiLine() As Boolean
        Get
          If String.IsNullOrEmpty(m_owner.Value) Then Return False
          ' A CrLf pair already contains Cr, so one of the first two tests matches it.
          If m_owner.Value.Contains(ControlChars.Cr) Then Return True
          If m_owner.Value.Contains(ControlChars.Lf) Then Return True
          If m_owner.Value.Contains(ControlChars.CrLf) Then Return True
          Return False
        End Get
      End Property

    End Class

#End Region

#Region "Properties"

    ''' <summary>
    ''' The setter accepts Nothing, which makes the item invalid; the proxy's FromString never
    ''' stores Nothing.
    ''' </summary>
    Public Property Value() As String
      Get
        Return m_string
      End Get
      Set(ByVal v As String)
        m_string = v
      End Set
    End Property

    ''' <summary>
    ''' Nothing and empty both report 0, so Length cannot tell them apart; IsValid can.
    ''' </summary>
    Public ReadOnly Property Length() As Integer
      Get
        If m_string Is Nothing Then Return 0
        Return m_string.Length
      End Get
    End Property

    ''' <summary>
    ''' m_string must not be Nothing. The comparison is ordinal and case-sensitive, and iOther is
    ''' not changed.
    ''' </summary>
    Public Function StringEquals(ByRef iOther As String) As Boolean
      Return (m_string.Equals(iOther))
    End Function

#End Region

#Region "Format Casting"
    ''' <summary>
    ''' Any non-null object is accepted through its ToString; Nothing leaves the text unchanged.
    ''' </summary>
    Public Overloads Overrides Function CastFrom(ByVal source As Object) As Boolean

      ' Any object's ToString becomes the text, e.g. an Integer 42 becomes "42". The result never
      ' comes back Nothing from this path unless the source's own ToString returns Nothing.
      If Not source Is Nothing Then
        m_string = source.ToString
        Return True
      End If

      Return False

    End Function
    Public Overloads Overrides Function CastTo(Of T)(ByRef target As T) As Boolean

      ' A Nothing m_string still returns True and sets target to Nothing.
      If GetType(T).IsAssignableFrom(EH_TypeLib.t_string) Then
        target = CType(CObj(m_string), T)
        Return True
      End If

      Return False

    End Function

#End Region

#Region "Preview"
    'inherits from IEH_Goo (no GDI interfaces?)
#End Region

#Region "Misc"

    ''' <summary>
    ''' Only Nothing is invalid; an empty string is valid.
    ''' </summary>
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        Return Not m_string Is Nothing
      End Get
    End Property

    Public Overrides Function ToString() As String
      ' Nothing is mapped to empty, so ToString never returns Nothing.
      If String.IsNullOrEmpty(m_string) Then Return String.Empty
      Return m_string
    End Function

    Public Overrides ReadOnly Property TypeDescription() As String
      Get
        Return "A Unicode textual String"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "String"
      End Get
    End Property

#End Region

#Region "Read and write"
    Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean

      ' The leading flag keeps Nothing apart from empty and must match the order written by
      ' Write_WRM.
      If iReader.ReadBoolean Then
        m_string = iReader.ReadString()
      Else
        m_string = Nothing
      End If

      Return True

    End Function
    ''' <summary>
    ''' Writes a presence flag before the text, so Nothing can be archived without writing a string
    ''' at all.
    ''' </summary>
    Public Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean

      If m_string Is Nothing Then
        iWriter.WriteBoolean(False)
      Else
        iWriter.WriteBoolean(True)
        iWriter.WriteString(m_string)
      End If

      Return True

    End Function

    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean

      ' The "string" entry exists only when the flag is False; Read relies on that.
      If m_string Is Nothing Then
        writer.SetBoolean("null_string", True)
      Else
        writer.SetBoolean("null_string", False)
        writer.SetString("string", m_string)
      End If

      Return True

    End Function
    ''' <summary>
    ''' The flag is read first, and "string" is only looked up when the flag says a value was
    ''' written.
    ''' </summary>
    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean

      If reader.GetBoolean("null_string") Then
        m_string = Nothing
      Else
        m_string = reader.GetString("string")
      End If

      Return True

    End Function

#End Region

  End Class

#End Region
#Region "Boolean"

  ''' <summary>
  ''' Boolean wrapper; every value is valid.
  ''' </summary>
  Public Class EH_Boolean
    Inherits EH_Goo

#Region "Members"

    ''' <summary>
    ''' Both Boolean values are legal, so this type has no invalid state.
    ''' </summary>
    Protected m_bool As Boolean

#End Region

#Region "Constructors"

    ''' <summary>
    ''' False by default, which is also what a Nothing EH_Boolean converts to.
    ''' </summary>
    Public Sub New()
      MyBase.New()

      m_bool = False

    End Sub
    Public Sub New(ByVal nBool As Boolean)
      MyBase.New()
      m_bool = nBool
    End Sub

#End Region

#Region "Methods"

    Public Overrides Function Duplicate() As IEH_Goo
      Return DuplicateBoolean()
    End Function
    Public Function DuplicateBoolean() As EH_Boolean
      Return New EH_Boolean(m_bool)
    End Function

#End Region

#Region "Operators"

    ''' <summary>
    ''' Lets an EH_Boolean be used wherever a Boolean is expected, including the proxy assignments
    ''' below.
    ''' </summary>
    Public Overloads Shared Widening Operator CType( _
    ByVal [in] As EH_Boolean) As Boolean
      ' Nothing maps to False.
      If [in] Is Nothing Then Return False
      Return [in].Value
    End Operator

#End Region

#Region "Parser"

    ''' <summary>
    ''' Builds a proxy around this instance for parsing and display.
    ''' </summary>
    Public Overrides Function EmitProxy() As IEH_GooProxy
      Return New EH_BooleanProxy(Me)
    End Function
    Public Class EH_BooleanProxy
      Inherits EH_GooProxy(Of EH_Boolean)

      Public Sub New(ByVal Value As EH_Boolean)
        MyBase.New(Value)
      End Sub

      Public Overrides ReadOnly Property IsParsable() As Boolean
        Get
          Return True
        End Get
      End Property
      ''' <summary>
      ''' [in] must not be Nothing. Matching ignores case. The EH_Boolean assigned below becomes the
      ''' Boolean Value through its widening operator.
      ''' </summary>
      Public Overrides Function FromString(ByVal [in] As String) As Boolean

        ' ToUpperInvariant makes the matching independent of culture, so "yes", "Yes" and "YES"
        ' all reach the same case.
        Select Case [in].ToUpperInvariant
          Case "TRUE", "YES", "Y", "1"
            m_owner.Value = New EH_Boolean(True)
            Return True
          Case "FALSE", "NO", "N", "0"
            m_owner.Value = New EH_Boolean(False)
            Return True
        End Select

        ' rc receives the parsed value from Boolean.TryParse; it is not a status flag.
        Dim rc As Boolean
        ' TryParse also accepts padded forms such as " true ", which the exact matches above
        ' reject. Input that matches nothing leaves the owner unchanged.
        If (Boolean.TryParse([in], rc)) Then
          m_owner.Value = New EH_Boolean(rc)
          Return True
        End If

        Return False

      End Function
      ''' <summary>
      ''' Parses into a throwaway item so this proxy's value is never changed; unrecognised input
      ''' comes back exactly as typed.
      ''' </summary>
      Public Overrides Function MutateString(ByVal [in] As String) As String

        ' The temporary proxy wraps a fresh EH_Boolean, so parsing here cannot touch this proxy's
        ' owner.
        Dim temp As New EH_BooleanProxy(New EH_Boolean)
        If (Not temp.FromString([in])) Then Return [in]
        ' Recognised input comes back in the temporary proxy's own formatting rather than as
        ' typed, so "y" is replaced by that canonical text.
        Return temp.ToString

      End Function

      <System.ComponentModel.Description("Boolean flag")> _
      <System.ComponentModel.DisplayName("Value")> _
      <System.ComponentModel.Category("Properties")> _
      Public ReadOnly Property BooleanValue() As String
        Get
          ' Always one of the two fixed words, independent of culture.
          If m_owner.Value Then Return "True"
          Return "False"
        End Get
      End Property

    End Class

#End Region

#Region "Properties"

    Public Property Value() As Boolean
      Get
        Return m_bool
      End Get
      Set(ByVal v As Boolean)
        m_bool = v
      End Set
    End Property

#End Region

#Region "Format Casting"
    Public Overloads Overrides Function CastFrom(ByVal source As Object) As Boolean

      ' Nothing is rejected here, before it reaches the converter.
      If source Is Nothing Then Return False
      ' m_bool is passed by reference, so EH_DataConverter.ToBoolean writes straight into the
      ' field.
      Return EH_DataConverter.ToBoolean(source, m_bool)

    End Function
    Public Overloads Overrides Function CastTo(Of T)(ByRef target As T) As Boolean

      ' Only targets that can hold a Boolean, such as Boolean or Object, receive the value.
      If GetType(T).IsAssignableFrom(EH_TypeLib.t_boolean) Then
        target = CType(CObj(m_bool), T)
        Return True
      End If

      Return False

    End Function

#End Region

#Region "Preview"
    'inherits from IEH_Goo (no GDI interfaces?)
#End Region

#Region "Misc"

    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        Return True
      End Get
    End Property

    Public Overrides Function ToString() As String
      ' Display text comes from EH_DataConverter.FormatBoolean, not from Boolean.ToString.
      Return EH_DataConverter.FormatBoolean(m_bool)
    End Function

    Public Overrides ReadOnly Property TypeDescription() As String
      Get
        Return "A Boolean value"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Boolean"
      End Get
    End Property

#End Region

#Region "Read and write"
    ''' <summary>
    ''' Reads one Boolean to mirror Write_WRM.
    ''' </summary>
    Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean

      m_bool = iReader.ReadBoolean()
      Return True

    End Function
    Public Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean

      iWriter.WriteBoolean(m_bool)
      Return True

    End Function

    ''' <summary>
    ''' Stores under the "boolean" key that Read looks up.
    ''' </summary>
    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean

      writer.SetBoolean("boolean", m_bool)
      Return True

    End Function
    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean

      m_bool = reader.GetBoolean("boolean")
      Return True

    End Function

#End Region

  End Class

#End Region

End Namespace
