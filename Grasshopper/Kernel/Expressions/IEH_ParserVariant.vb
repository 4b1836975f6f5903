Imports Grasshopper.Kernel.Types

Namespace Kernel.Expressions

  ''' <summary>A value handled by the expression parser and its functions.</summary>
  Public Interface IEH_ParserVariant
    ''' <summary>
    ''' Null and Null_ share the value 0, so a variant reporting either one compares equal to
    ''' EH_VariantType.Null.
    ''' </summary>
    ReadOnly Property VariantType() As EH_VariantType
    ReadOnly Property IsNumeric() As Boolean
    Function DuplicateVariant() As IEH_ParserVariant
    Function VariantToDouble() As Double
    Function VariantToString() As String
    Function VariantToObject() As Object
    Function VariantToGoo() As IEH_Goo
  End Interface

  ''' <summary>A named function the expression parser can call.</summary>
  Public Interface IEH_ParserFunction
    ReadOnly Property Name() As String
    ReadOnly Property FriendlyName() As String
    ReadOnly Property Signature() As String
    ReadOnly Property Description() As String
    ''' <summary>
    ''' Arguments arrive as a list of variants and the result is itself a variant, so one function's
    ''' output can become another function's argument.
    ''' </summary>
    Function Run(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
    Function TryRun(ByVal args As List(Of IEH_ParserVariant), ByVal sMessages As List(Of String)) As IEH_ParserVariant
  End Interface

End Namespace
