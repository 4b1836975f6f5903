Namespace Kernel.Expressions

  ''' <summary>Type of an IEH_ParserVariant. Null_ is another name for Null.</summary>
  Public Enum EH_VariantType
    Null = 0
    Null_ = 0
    [Boolean] = 1
    [Integer] = 2
    [Double] = 3
    [String] = 4
    Point = 5
    Plane = 6
  End Enum

  ''' <summary>Type tag of an EH_ScriptVariant.</summary>
  Public Enum EH_ScriptVariantType
    [nothing] = 0
    [boolean] = 1
    [integer] = 2
    [double] = 3
    [string] = 4
    datetime = 5
    Vector = 6
    Point = 7
    Plane = 8
  End Enum

  ''' <summary>
  ''' Binding level of an operator; a higher level binds tighter (EH_ParserOperator compares them).
  ''' Invalid stands for "any level" in EH_ExpressionParser.IsOperator.
  ''' </summary>
  Public Enum EH_ParserPrecedence
    Invalid = 0
    Level1 = 1
    Level2 = 2
    Level3 = 3
    Level4 = 4
    Level5 = 5
  End Enum

  ''' <summary>Where an operator takes its operands.</summary>
  Public Enum EH_OperatorType
    Binary = 0
    UnaryOnLeft = 1
    UnaryOnRight = 2
  End Enum

  ''' <summary>Character classes of the expression tokeniser (EH_ExpressionString).</summary>
  Public Enum EH_CharType
    Invalid = 0
    WhiteSpace
    EndOfLine
    Comment
    Quote
    DoubleQuote
    LiteralQuote
    EndQuote
    Dot
    Comma
    Colon
    SemiColon
    SelfClosing
  End Enum

  ''' <summary>Class of a token found by the expression parser.</summary>
  Public Enum EH_ParserTokenClass
    Numeric = 0
    Keyword
    Identifier
    Literal
    Punctuation
    [Operator]
  End Enum

End Namespace
