Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Expressions

Namespace EquationComponents
  Partial Public Class EH_ParserVariantType : Inherits EH_Goo

#Region "members"
    ''' <summary>
    ''' Every constructor starts this as a VAR_Null, so it is only Nothing if the Variant setter was
    ''' given Nothing.
    ''' </summary>
    Protected m_var As IEH_ParserVariant
#End Region

#Region "constructors"
    Public Sub New()
      m_var = New VAR_Null
    End Sub
    Public Sub New(ByVal var As IEH_ParserVariant)
      m_var = New VAR_Null
      Me.[Set](var)
    End Sub
    Public Sub New(ByVal var As EH_ParserVariantType)
      m_var = New VAR_Null
      Me.[Set](var)
    End Sub
    ''' <summary>
    ''' A Nothing argument returns early, so the constructors keep their VAR_Null.
    ''' </summary>
    Public Sub [Set](ByVal iOther As IEH_ParserVariant)
      If (iOther Is Nothing) Then Return
      m_var = iOther.DuplicateVariant
    End Sub
    ''' <summary>
    ''' A Nothing wrapper, or a wrapper that holds no variant, leaves the current value unchanged.
    ''' </summary>
    Public Sub [Set](ByVal iOther As EH_ParserVariantType)
      If (iOther Is Nothing) Then Return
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
        ' Stores the given reference as it is, with no DuplicateVariant call and no null check.
        m_var = value
      End Set
    End Property
#End Region

#Region "methods"
    Public Overrides Function Duplicate() As IEH_Goo
      Return Me.DuplicateVariant
    End Function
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
    ''' When ToVariant yields Nothing, the current variant is kept and False reports the failed
    ''' cast.
    ''' </summary>
    Public Overrides Function CastFrom(ByVal source As Object) As Boolean
      Dim v As IEH_ParserVariant = ToVariant(source)
      If (v Is Nothing) Then Return False
      m_var = v
      Return True
    End Function
    Public Overrides Function CastTo(Of T)(ByRef target As T) As Boolean
      ' This only matches when T can hold an IEH_ParserVariant, such as the interface itself or
      ' Object. The stored variant is then handed out directly.
      If GetType(T).IsAssignableFrom(GetType(IEH_ParserVariant)) Then
        'path direct assignment between IEH_Goo types
        Dim ptr As Object = m_var
        target = DirectCast(ptr, T)
        Return True
      End If
      Return Nothing
    End Function
#End Region

  End Class
End Namespace
