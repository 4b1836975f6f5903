' Wraps a parser variant as Grasshopper goo so expression values can move through component
' parameters. The Set methods, the copying constructor and ToVariant all store the result of
' DuplicateVariant, while the Variant property stores exactly what it is given. CastFrom relies on
' ToVariant. ToVariant checks the source against variants, wrappers and generic objects first,
' then primitive and geometry types, and tries a numeric conversion last. CastTo hands out the
' stored variant itself.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Expressions

Namespace EquationComponents
  Partial Public Class EH_ParserVariantType : Inherits EH_Goo

#Region "members"
    ''' <summary>
    ''' Constructors start this at VAR_Null. The Variant setter can make it Nothing, and ToString
    ''' reports "Null" in that case.
    ''' </summary>
    Protected m_var As IEH_ParserVariant
#End Region

#Region "constructors"
    ''' <summary>
    ''' Starts from VAR_Null so the object never begins empty.
    ''' </summary>
    Public Sub New()
      m_var = New VAR_Null
    End Sub
    ''' <summary>
    ''' Because Set ignores Nothing, a Nothing argument leaves the VAR_Null set just above.
    ''' </summary>
    Public Sub New(ByVal var As IEH_ParserVariant)
      m_var = New VAR_Null
      Me.[Set](var)
    End Sub
    Public Sub New(ByVal var As EH_ParserVariantType)
      m_var = New VAR_Null
      Me.[Set](var)
    End Sub
    ''' <summary>
    ''' Stores what DuplicateVariant returns rather than the argument itself. A Nothing argument
    ''' keeps the current value.
    ''' </summary>
    Public Sub [Set](ByVal iOther As IEH_ParserVariant)
      If (iOther Is Nothing) Then Return
      m_var = iOther.DuplicateVariant
    End Sub
    Public Sub [Set](ByVal iOther As EH_ParserVariantType)
      If (iOther Is Nothing) Then Return
      ' A wrapper that holds no variant is ignored as well, so the current value stays.
      If (iOther.m_var Is Nothing) Then Return
      m_var = iOther.m_var.DuplicateVariant
    End Sub
#End Region

#Region "properties"
    Public Property [Variant]() As IEH_ParserVariant
      Get
        Return Me.m_var
      End Get
      Set(ByVal value As IEH_ParserVariant)
        ' Unlike Set, this stores the reference as given, without duplicating it, and accepts
        ' Nothing.
        m_var = value
      End Set
    End Property
#End Region

#Region "methods"
    Public Overrides Function Duplicate() As IEH_Goo
      Return Me.DuplicateVariant
    End Function
    ''' <summary>
    ''' Goes through the copying constructor, so the new wrapper holds a DuplicateVariant of this
    ''' one's variant.
    ''' </summary>
    Public Function DuplicateVariant() As EH_ParserVariantType
      Return New EH_ParserVariantType(Me)
    End Function

    Public Overrides Function ToString() As String
      If (m_var Is Nothing) Then Return "Null"
      Return String.Format("{0}: {1}", m_var.VariantType, m_var.VariantToString)
    End Function
    Public Overrides ReadOnly Property TypeDescription() As String
      Get
        Return "Variant type used in Grasshopper expressions"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Variant"
      End Get
    End Property

    ''' <summary>
    ''' When ToVariant returns Nothing, this returns False and leaves m_var unchanged.
    ''' </summary>
    Public Overrides Function CastFrom(ByVal source As Object) As Boolean
      Dim v As IEH_ParserVariant = ToVariant(source)
      If (v Is Nothing) Then Return False
      m_var = v
      Return True
    End Function
    Public Overrides Function CastTo(Of T)(ByRef target As T) As Boolean
      ' Passes only when T is IEH_ParserVariant or a type it can be assigned to, such as Object.
      ' The stored reference is returned without duplication.
      If GetType(T).IsAssignableFrom(GetType(IEH_ParserVariant)) Then
        'path direct assignment between IEH_Goo types
        Dim ptr As Object = m_var
        target = DirectCast(ptr, T)
        Return True
      End If
      ' Nothing in a Boolean function converts to False, so any other T fails.
      Return Nothing
    End Function
    ''' <summary>
    ''' Converts data to a parser variant: variants are duplicated, generic data is unwrapped,
    ''' booleans, integers, numbers, strings, points, vectors and planes get their VAR_ type, and
    ''' anything else that converts to a number becomes a VAR_Double. Nothing when it can't.
    ''' </summary>
    Public Shared Function ToVariant(ByVal source As Object) As IEH_ParserVariant
      If (source Is Nothing) Then Return Nothing
      If (TypeOf source Is IEH_ParserVariant) Then Return DirectCast(source, IEH_ParserVariant).DuplicateVariant()
      If (TypeOf source Is EH_ParserVariantType) Then
        Dim var As IEH_ParserVariant = DirectCast(source, EH_ParserVariantType).m_var
        If (var Is Nothing) Then Return Nothing
        Return var.DuplicateVariant()
      End If
      ' Generic data is unwrapped recursively, so its Value goes through every check again.
      If (TypeOf source Is EH_Object) Then Return ToVariant(DirectCast(source, EH_Object).Value)

      If (TypeOf source Is EH_Boolean) Then Return New VAR_Boolean(DirectCast(source, EH_Boolean).Value)
      If (TypeOf source Is Boolean) Then Return New VAR_Boolean(CBool(source))
      If (TypeOf source Is EH_Integer) Then Return New VAR_Integer(DirectCast(source, EH_Integer).Value)
      ' Long is not accepted here. It becomes a VAR_Double below instead.
      If (TypeOf source Is Integer OrElse TypeOf source Is Short OrElse TypeOf source Is Byte) Then Return New VAR_Integer(CInt(source))
      If (TypeOf source Is EH_Number) Then Return New VAR_Double(DirectCast(source, EH_Number).Value)
      If (TypeOf source Is Double OrElse TypeOf source Is Single OrElse TypeOf source Is Decimal OrElse TypeOf source Is Long) Then Return New VAR_Double(CDbl(source))
      If (TypeOf source Is EH_String) Then Return New VAR_String(DirectCast(source, EH_String).Value)
      If (TypeOf source Is String) Then Return New VAR_String(DirectCast(source, String))

      If (TypeOf source Is EH_Point) Then Return New VAR_Point(DirectCast(source, EH_Point).Point)
      If (TypeOf source Is RMA.OpenNURBS.IOn3dPoint) Then Return New VAR_Point(DirectCast(source, RMA.OpenNURBS.IOn3dPoint))
      ' Vectors become VAR_Point from their x, y and z, so after conversion they can't be told
      ' apart from points.
      If (TypeOf source Is RMA.OpenNURBS.IOn3dVector) Then
        Dim v As RMA.OpenNURBS.IOn3dVector = DirectCast(source, RMA.OpenNURBS.IOn3dVector)
        Return New VAR_Point(v.x, v.y, v.z)
      End If
      If (TypeOf source Is RMA.OpenNURBS.IOnPlane) Then Return New VAR_Plane(DirectCast(source, RMA.OpenNURBS.IOnPlane))

      Dim d As Double
      ' Tried last, so every specific type above takes precedence over a plain numeric conversion.
      If (EH_DataConverter.ToDouble(source, d)) Then Return New VAR_Double(d)
      Return Nothing
    End Function
#End Region

  End Class
End Namespace
