Imports Grasshopper.Kernel.Expressions
Imports GH_IO.Serialization
Imports System.ComponentModel

Namespace Kernel.Types
#Region "EH_Guid"
  Partial Public Class EH_Guid : Inherits EH_Goo

#Region "Constructors"
    Public Sub New()
      Me.m_guid = Guid.Empty
    End Sub
    ''' <summary>
    ''' Guid is a structure, so the instance stores its own copy.
    ''' </summary>
    Public Sub New(ByVal nGuid As Guid)
      Me.m_guid = nGuid
    End Sub
#End Region

#Region "Duplication"
    ''' <summary>
    ''' Duplicate override, returns an EH_Guid.
    ''' </summary>
    ''' <returns>A deeply copied duplicate of this object</returns>
    Public Overrides Function Duplicate() As IEH_Goo
      Return DuplicateGuid()
    End Function
    ''' <summary>
    ''' Duplicate the Guid
    ''' </summary>
    ''' <returns>Deep copy of Guid</returns>
    Public Function DuplicateGuid() As EH_Guid
      Return New EH_Guid(Me.m_guid)
    End Function
#End Region

#Region "Casting"
    ''' <summary>
    ''' Implicit cast from Grasshopper.Kernel.Types.EH_Guid to System.Guid.
    ''' </summary>
    ''' <param name="in">Source for cast.</param>
    ''' <returns>Value data if succesful. If the source is Nothing, the default will be Guid.Empty</returns>
    Public Shared Widening Operator CType(ByVal [in] As EH_Guid) As Guid
      ' A Nothing source becomes Guid.Empty, which IsValid reports as invalid.
      If ([in] Is Nothing) Then Return Guid.Empty
      Return [in].Value
    End Operator

    ''' <summary>
    '''  Emit a proxy
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function EmitProxy() As IEH_GooProxy
      Return New EH_GuidProxy(Me)
    End Function
#End Region

#Region "Public properties"
    ''' <summary>
    ''' Extract the value of the Guid
    ''' </summary>
    ''' <value How="extract the data from a Guid">
    ''' Dim guid As Guid = myEH_Guid
    ''' </value>
    ''' <returns>Value of Guid</returns>
    Public Property Value() As Guid
      Get
        Return m_guid
      End Get
      Set(ByVal value_ As Guid)
        Me.m_guid = value_
      End Set
    End Property
#End Region

#Region "Preconditions"
    ''' <summary>
    ''' Simple validity based on empty state.
    ''' </summary>
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        ' A default-constructed instance is therefore invalid until a value is assigned or read.
        Return (Me.m_guid <> Guid.Empty)
      End Get
    End Property
#End Region

#Region "Verbose description"
    ''' <summary>
    ''' Description of Guid
    ''' </summary>
    ''' <returns>A GUID converted to a string</returns>
    Public Overrides Function ToString() As String
      ' The "{0}" format gives the standard hyphenated form of 32 hexadecimal digits, the same
      ' text that CastTo produces for strings.
      Return String.Format("{0}", Me.m_guid)
    End Function
    ''' <summary>
    ''' Fixed description
    ''' </summary>
    ''' <value Why="Not for this object..."></value>
    ''' <returns>"A 128-bit universally unique identifier"</returns>
    Public Overrides ReadOnly Property TypeDescription() As String
      Get
        Return "A 128-bit universally unique identifier"
      End Get
    End Property
    ''' <summary>
    ''' Fixed name
    ''' </summary>
    ''' <value Why="General for this object"></value>
    ''' <returns>"Guid"</returns>
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Guid"
      End Get
    End Property
#End Region

#Region "Casting"
    ''' <summary>
    ''' Simple value assignment switcher on the eType
    ''' </summary>
    ''' <param name="source">Commonly simple value that can be assigned to our m_value</param>
    ''' <returns>True if source was succesfully assigned to internal structures, false if no suitable conversion was found</returns>
    Public Overrides Function CastFrom(ByVal source As Object) As Boolean
      Return EH_DataConverter.ToGuid(source, m_guid)
    End Function
    ''' <summary>
    ''' Guid can be cast to other Guids and to the string version of the Guid
    ''' </summary>
    ''' <typeparam name="T">Guid/string</typeparam>
    ''' <param name="target">Target for case</param>
    ''' <returns>True on success, false on failure</returns>
    Public Overrides Function CastTo(Of T)(ByRef target As T) As Boolean

      ' When T is Object this branch matches first, so an Object target receives the Guid itself,
      ' not its string.
      If GetType(T).IsAssignableFrom(EH_TypeLib.t_guid) Then
        target = CType(CObj(m_guid), T)
        Return True
      ElseIf GetType(T).IsAssignableFrom(EH_TypeLib.t_string) Then
        target = CType(CObj(String.Format("{0}", Me.m_guid)), T)
        Return True
      End If

      Return False
    End Function
#End Region

#Region "I/O"
    ''' <summary>
    ''' Read data
    ''' </summary>
    ''' <param name="iReader"></param>
    ''' <returns></returns>
    Public Overrides Function Read_WRM(ByVal iReader As Grasshopper.Archive.IEH_ArchiveReader) As Boolean
      ' Must stay paired with Write_WRM, in the same position.
      m_guid = iReader.ReadGUID
      Return True
    End Function
    ''' <summary>
    ''' Write data
    ''' </summary>
    ''' <param name="iWriter"></param>
    ''' <returns></returns>
    Public Overrides Function Write_WRM(ByVal iWriter As Grasshopper.Archive.IEH_ArchiveWriter) As Boolean
      iWriter.WriteGuid(m_guid)
      Return True
    End Function

    Public Overrides Function Write(ByVal writer As GH_IWriter) As Boolean
      ' The "id" key must match Read; renaming it stops existing files from loading this value.
      writer.SetGuid("id", m_guid)
      Return True
    End Function

    Public Overrides Function Read(ByVal reader As GH_IReader) As Boolean
      m_guid = reader.GetGuid("id")
      Return True
    End Function
#End Region

#Region "Subclass for exposure of properties"
    ''' <summary>
    ''' Proxy for EH_Guid
    ''' </summary>
    Public Class EH_GuidProxy : Inherits Types.EH_GooProxy(Of EH_Guid)

      Public Sub New(ByVal Value As EH_Guid)
        MyBase.New(Value)
      End Sub

      <Description("True if the Guid is empty"), Category("Misc")> _
      Public ReadOnly Property Empty() As Boolean
        Get
          ' Read-only; the grid cannot edit the Guid through this proxy.
          Return Me.m_owner.Value = Guid.Empty
        End Get
      End Property

#Region "Properties by byte"
      <Category("Fields"), Description("The first byte field"), DisplayName("01 field")> _
      Public ReadOnly Property Segment_0() As Byte
        Get
          ' ToByteArray stores the first three groups in little-endian order, so the fields do not
          ' follow the order of the hex text. For 00112233-4455-6677-8899-aabbccddeeff, field 01
          ' is &H33, not &H00. Each getter builds a new 16-byte array.
          Return Me.m_owner.Value.ToByteArray()(0)
        End Get
      End Property

      <Category("Fields"), Description("The second byte field"), DisplayName("02 field")> _
      Public ReadOnly Property Segment_1() As Byte
        Get
          Return Me.m_owner.Value.ToByteArray()(1)
        End Get
      End Property

      <Category("Fields"), Description("The third byte field"), DisplayName("03 field")> _
      Public ReadOnly Property Segment_2() As Byte
        Get
          Return Me.m_owner.Value.ToByteArray()(2)
        End Get
      End Property

      <Category("Fields"), Description("The fourth byte field"), DisplayName("04 field")> _
      Public ReadOnly Property Segment_3() As Byte
        Get
          Return Me.m_owner.Value.ToByteArray()(3)
        End Get
      End Property

      <Category("Fields"), Description("The fifth byte field"), DisplayName("05 field")> _
      Public ReadOnly Property Segment_4() As Byte
        Get
          Return Me.m_owner.Value.ToByteArray()(4)
        End Get
      End Property

      <Category("Fields"), Description("The sixth byte field"), DisplayName("06 field")> _
      Public ReadOnly Property Segment_5() As Byte
        Get
          Return Me.m_owner.Value.ToByteArray()(5)
        End Get
      End Property

      <Category("Fields"), Description("The seventh byte field"), DisplayName("07 field")> _
      Public ReadOnly Property Segment_6() As Byte
        Get
          Return Me.m_owner.Value.ToByteArray()(6)
        End Get
      End Property

      <Category("Fields"), Description("The eighth byte field"), DisplayName("08 field")> _
      Public ReadOnly Property Segment_7() As Byte
        Get
          Return Me.m_owner.Value.ToByteArray()(7)
        End Get
      End Property

      <Category("Fields"), Description("The ninth byte field"), DisplayName("09 field")> _
      Public ReadOnly Property Segment_8() As Byte
        Get
          Return Me.m_owner.Value.ToByteArray()(8)
        End Get
      End Property

      <Category("Fields"), Description("The tenth byte field"), DisplayName("10 field")> _
      Public ReadOnly Property Segment_9() As Byte
        Get
          Return Me.m_owner.Value.ToByteArray()(9)
        End Get
      End Property

      <Category("Fields"), Description("The eleventh byte field"), DisplayName("11 field")> _
      Public ReadOnly Property Segment_10() As Byte
        Get
          Return Me.m_owner.Value.ToByteArray()(10)
        End Get
      End Property

      <Category("Fields"), Description("The twelfth byte field"), DisplayName("12 field")> _
      Public ReadOnly Property Segment_11() As Byte
        Get
          Return Me.m_owner.Value.ToByteArray()(11)
        End Get
      End Property

      <Category("Fields"), Description("The thirteenth byte field"), DisplayName("13 field")> _
      Public ReadOnly Property Segment_12() As Byte
        Get
          Return Me.m_owner.Value.ToByteArray()(12)
        End Get
      End Property

      <Category("Fields"), Description("The fourteenth byte field"), DisplayName("14 field")> _
      Public ReadOnly Property Segment_13() As Byte
        Get
          Return Me.m_owner.Value.ToByteArray()(13)
        End Get
      End Property

      <Category("Fields"), Description("The fifteenth byte field"), DisplayName("15 field")> _
      Public ReadOnly Property Segment_14() As Byte
        Get
          Return Me.m_owner.Value.ToByteArray()(14)
        End Get
      End Property

      <Category("Fields"), Description("The sixteenth byte field"), DisplayName("16 field")> _
      Public ReadOnly Property Segment_15() As Byte
        Get
          Return Me.m_owner.Value.ToByteArray()(15)
        End Get
      End Property
#End Region
    End Class
#End Region

  End Class
#End Region

End Namespace
