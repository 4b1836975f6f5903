' Wraps one expression value as a tagged variant: m_value holds the payload and m_type records
' whether it is numeric, Boolean, string, date, or an OpenNURBS point, vector or plane.
' Constructors and the widening conversions set both fields together, and each typed accessor
' casts m_value back, so every operator reads the tags first and only then calls the matching
' accessor. The overloaded operators dispatch on the pair of tags and build a new variant for the
' result. They send each unsupported combination to the shared throw helpers. Comparison and
' logical operators return a plain Boolean rather than a variant.
Imports RMA.OpenNURBS

Namespace Kernel.Expressions
Public Class EH_ScriptVariant

#Region "Constructors"
  ''' <summary>
  ''' Boxed payload. Its runtime type must match m_type, because the accessors cast it with
  ''' DirectCast or CType and throw InvalidCastException on a mismatch.
  ''' </summary>
  Protected m_value As Object
  ''' <summary>
  ''' Tag read by every operator to choose a branch. The parameterless constructor leaves it at the
  ''' enum's default value with m_value left as Nothing.
  ''' </summary>
  Protected m_type As EH_ScriptVariantType

  Public Sub New()
  End Sub
  Public Sub New(ByVal [val] As Double)
    m_value = [val]
    m_type = EH_ScriptVariantType.double
  End Sub
  Public Sub New(ByVal [val] As Integer)
    m_value = [val]
    m_type = EH_ScriptVariantType.integer
  End Sub
  Public Sub New(ByVal [val] As Byte)
    ' Stored as a boxed Integer rather than a Byte because the Integer accessor unboxes with
    ' DirectCast, which rejects a boxed Byte. So a byte of 200 reads back as integer 200.
    m_value = Convert.ToInt32([val])
    m_type = EH_ScriptVariantType.integer
  End Sub
  Public Sub New(ByVal [val] As Boolean)
    m_value = [val]
    m_type = EH_ScriptVariantType.Boolean
  End Sub
  ''' <summary>
  ''' A Nothing string is still tagged string, unlike the geometry constructors below, which reject
  ''' Nothing.
  ''' </summary>
  Public Sub New(ByVal [val] As String)
    m_value = [val]
    m_type = EH_ScriptVariantType.string
  End Sub
  Public Sub New(ByVal [val] As DateTime)
    m_value = [val]
    m_type = EH_ScriptVariantType.datetime
  End Sub
  Public Sub New(ByVal [val] As IOn3dPoint)
    ' A Nothing argument returns before either field is set, leaving the variant in the same state
    ' as one from the parameterless constructor. The vector and plane constructors do the same.
    If [val] Is Nothing Then Return
    ' Stores a newly constructed On3dPoint built from the argument rather than the argument
    ' itself, so this field does not hold the caller's object.
    m_value = New On3dPoint([val])
    m_type = EH_ScriptVariantType.Point
  End Sub
  Public Sub New(ByVal [val] As IOn3dVector)
    If [val] Is Nothing Then Return
    m_value = New On3dVector([val])
    m_type = EH_ScriptVariantType.Vector
  End Sub
  Public Sub New(ByVal [val] As IOnPlane)
    If [val] Is Nothing Then Return
    m_value = New OnPlane([val])
    m_type = EH_ScriptVariantType.Plane
  End Sub

  ''' <summary>
  ''' Widening conversions let raw values appear wherever a variant is expected. Each calls the
  ''' matching constructor, so a Nothing point, vector or plane yields a variant with no payload
  ''' rather than Nothing.
  ''' </summary>
  Public Shared Widening Operator CType([in] As Boolean) As EH_ScriptVariant
    Return New EH_ScriptVariant([in])
  End Operator
  Public Shared Widening Operator CType([in] As Integer) As EH_ScriptVariant
    Return New EH_ScriptVariant([in])
  End Operator
  Public Shared Widening Operator CType([in] As Double) As EH_ScriptVariant
    Return New EH_ScriptVariant([in])
  End Operator
  Public Shared Widening Operator CType([in] As String) As EH_ScriptVariant
    Return New EH_ScriptVariant([in])
  End Operator
  Public Shared Widening Operator CType([in] As DateTime) As EH_ScriptVariant
    Return New EH_ScriptVariant([in])
  End Operator
  Public Shared Widening Operator CType([in] As On3dPoint) As EH_ScriptVariant
    Return New EH_ScriptVariant([in])
  End Operator
  Public Shared Widening Operator CType([in] As On3dVector) As EH_ScriptVariant
    Return New EH_ScriptVariant([in])
  End Operator
  Public Shared Widening Operator CType([in] As OnPlane) As EH_ScriptVariant
    Return New EH_ScriptVariant([in])
  End Operator

  ''' <summary>
  ''' Narrowing conversions read the typed accessor without checking m_type. Converting a variant of
  ''' another kind throws InvalidCastException, and converting a Nothing reference throws
  ''' NullReferenceException.
  ''' </summary>
  Public Shared Narrowing Operator Ctype([in] As EH_ScriptVariant) As Boolean
    Return [in].Boolean
  End Operator
  Public Shared Narrowing Operator Ctype([in] As EH_ScriptVariant) As Integer
    Return [in].integer
  End Operator
  Public Shared Narrowing Operator Ctype([in] As EH_ScriptVariant) As Double
    Return [in].double
  End Operator
  Public Shared Narrowing Operator Ctype([in] As EH_ScriptVariant) As String
    Return [in].string
  End Operator
  Public Shared Narrowing Operator Ctype([in] As EH_ScriptVariant) As DateTime
    Return [in].DateTime
  End Operator
  Public Shared Narrowing Operator Ctype([in] As EH_ScriptVariant) As On3dPoint
    Return [in].point
  End Operator
  Public Shared Narrowing Operator Ctype([in] As EH_ScriptVariant) As On3dVector
    Return [in].vector
  End Operator
  Public Shared Narrowing Operator Ctype([in] As EH_ScriptVariant) As OnPlane
    Return [in].Plane
  End Operator
#End Region

  ''' <summary>
  ''' Writes the tag name, two colons and the payload. An integer 3 gives the integer tag's name
  ''' followed by "::3", and a Nothing payload leaves nothing after the colons.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return String.Format("{0}::{1}", m_type, m_value)
  End Function
  ''' <summary>
  ''' Every helper here always throws. The Return statements after each call in the operators are
  ''' never reached and only give the functions a value on every path.
  ''' </summary>
  Protected Shared Sub ThrowNullOperatorException(ByVal sName As String)
    Throw New Exception(String.Format("Operator {0} cannot be used on a null reference", sName))
  End Sub
  ''' <summary>
  ''' The enum overloads format the tags with String.Format and forward to the string overloads, so
  ''' all messages share one wording.
  ''' </summary>
  Protected Shared Sub ThrowOperatorException(ByVal op_name As String, ByVal A As EH_ScriptVariantType)
    ThrowOperatorException(op_name, String.Format("{0}", A))
  End Sub
  Protected Shared Sub ThrowOperatorException(ByVal op_name As String, ByVal A As String)
    Throw New Exception(String.Format("Operator {0} not defined for {1}.", op_name, A))
  End Sub
  Protected Shared Sub ThrowOperatorException(ByVal op_name As String, ByVal A As EH_ScriptVariantType, ByVal B As EH_ScriptVariantType)
    ThrowOperatorException(op_name, String.Format("{0}", A), String.Format("{0}", B))
  End Sub
  Protected Shared Sub ThrowOperatorException(ByVal op_name As String, ByVal A As String, ByVal B As String)
    Throw New Exception(String.Format("Operator {0} not defined for {1} and {2}.", op_name, A, B))
  End Sub

#Region "Unary Operators"
  ''' <summary>
  ''' Inversion means something different for each kind. Numbers are negated, a Boolean is logically
  ''' inverted, point components change sign and a vector is scaled by -1.0.
  ''' </summary>
  Public Shared Operator -(ByVal A As EH_ScriptVariant) As EH_ScriptVariant
    If A Is Nothing Then
      ThrowNullOperatorException("- (inversion)")
      Return Nothing
    ElseIf A.m_type = EH_ScriptVariantType.double Then
      Return New EH_ScriptVariant(-A.double)
    ElseIf A.m_type = EH_ScriptVariantType.integer Then
      Return New EH_ScriptVariant(-A.integer)
    ElseIf A.m_type = EH_ScriptVariantType.boolean Then
      Return New EH_ScriptVariant(Not A.boolean)
    ElseIf A.m_type = EH_ScriptVariantType.Point Then
      Dim p As On3dPoint = A.point
      Return New EH_ScriptVariant(New On3dPoint(-p.x, -p.y, -p.z))
    ElseIf A.m_type = EH_ScriptVariantType.Vector Then
      Return New EH_ScriptVariant(A.vector * -1.0)
    ElseIf A.m_type = EH_ScriptVariantType.Plane Then
      ' Works on a new OnPlane built from the operand so the operand's plane is untouched.
      ' UpdateEquation runs after Flip so the stored plane equation is recomputed for the flipped
      ' orientation.
      Dim p As New OnPlane(A.plane)
      p.Flip()
      p.UpdateEquation()
      Return New EH_ScriptVariant(p)
    ElseIf A.m_type = EH_ScriptVariantType.string Then
      ' Strings invert by reversing their characters, so "abc" becomes "cba" and an empty string
      ' stays empty.
      Dim chars() As Char = A.String.ToCharArray()
      Array.Reverse(chars)
      Return New EH_ScriptVariant(New String(chars))
    Else
      ' Reached for datetime and for a variant carrying any tag not handled above.
      ThrowOperatorException("- (negation)", A.m_type)
      Return Nothing
    End If
  End Operator
  ''' <summary>
  ''' Identity returns a new variant with the same payload. For point, vector and plane this passes
  ''' through the constructors, which build a new geometry object.
  ''' </summary>
  Public Shared Operator +(ByVal A As EH_ScriptVariant) As EH_ScriptVariant
    If A Is Nothing Then
      ThrowNullOperatorException("+ (identity)")
      Return Nothing
    ElseIf A.m_type = EH_ScriptVariantType.Boolean Then
      Return New EH_ScriptVariant(A.boolean)
    ElseIf A.m_type = EH_ScriptVariantType.Double Then
      Return New EH_ScriptVariant(A.double)
    ElseIf A.m_type = EH_ScriptVariantType.Integer Then
      Return New EH_ScriptVariant(A.integer)
    ElseIf A.m_type = EH_ScriptVariantType.datetime Then
      Return New EH_ScriptVariant(A.DateTime)
    ElseIf A.m_type = EH_ScriptVariantType.String Then
      Return New EH_ScriptVariant(A.string)
    ElseIf A.m_type = EH_ScriptVariantType.Point Then
      Return New EH_ScriptVariant(A.point)
    ElseIf A.m_type = EH_ScriptVariantType.Vector Then
      Return New EH_ScriptVariant(A.vector)
    ElseIf A.m_type = EH_ScriptVariantType.Plane Then
      Return New EH_ScriptVariant(A.plane)
    Else
      ThrowOperatorException("+ (identity)", A.m_type)
      Return Nothing
    End If
  End Operator
  ''' <summary>
  ''' Unlike unary minus, Not accepts only Boolean variants and throws for every other kind.
  ''' </summary>
  Public Shared Operator Not(ByVal A As EH_ScriptVariant) As EH_ScriptVariant
    If A Is Nothing Then
      ThrowNullOperatorException("Not (negation)")
      Return Nothing
    ElseIf A.m_type = EH_ScriptVariantType.boolean Then
      Return New EH_ScriptVariant(Not A.boolean)
    Else
      ThrowOperatorException("Not (negation)", A.m_type)
      Return Nothing
    End If
  End Operator
  ''' <summary>
  ''' IsTrue and IsFalse let a variant be tested directly in If and loop conditions. A Boolean gives
  ''' its value and any other kind throws.
  ''' </summary>
  Public Shared Operator IsTrue(ByVal A As EH_ScriptVariant) As Boolean
    If A Is Nothing Then Return False
    ' A nothing-tagged variant counts as false, the same as a Nothing reference.
    If A.m_type = EH_ScriptVariantType.nothing Then Return False
    If A.m_type = EH_ScriptVariantType.boolean Then Return A.boolean
    ThrowOperatorException("IsTrue", A.m_type)
    Return False
  End Operator
  ''' <summary>
  ''' Mirrors IsTrue for every accepted input, so Nothing and nothing-tagged variants test as false
  ''' here too.
  ''' </summary>
  Public Shared Operator IsFalse(ByVal A As EH_ScriptVariant) As Boolean
    If A Is Nothing Then Return True
    If A.m_type = EH_ScriptVariantType.nothing Then Return True
    If A.m_type = EH_ScriptVariantType.boolean Then Return Not A.boolean
    ThrowOperatorException("IsFalse", A.m_type)
    Return False
  End Operator
#End Region

#Region "Binary Operators"

  ''' <summary>
  ''' The numeric branches follow the promotion rule also used by +, * and Mod. Two integers give an
  ''' integer and any double operand gives a double, so 5 - 2.5 yields double 2.5 and 5 - 2 yields
  ''' integer 3.
  ''' </summary>
  Public Shared Operator -(ByVal A As EH_ScriptVariant, ByVal B As EH_ScriptVariant) As EH_ScriptVariant
    If A Is Nothing OrElse B Is Nothing Then
      ThrowNullOperatorException("- (subtraction)")
      Return Nothing
    ElseIf A.m_type = EH_ScriptVariantType.double AndAlso _
      B.m_type = EH_ScriptVariantType.double Then
      Return New EH_ScriptVariant(A.double - B.double)
    ElseIf A.m_type = EH_ScriptVariantType.double AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      Return New EH_ScriptVariant(A.double - B.integer)
    ElseIf A.m_type = EH_ScriptVariantType.integer AndAlso _
      B.m_type = EH_ScriptVariantType.double Then
      Return New EH_ScriptVariant(A.integer - B.double)
    ElseIf A.m_type = EH_ScriptVariantType.integer AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      Return New EH_ScriptVariant(A.integer - B.integer)
    ElseIf A.m_type = EH_ScriptVariantType.Point AndAlso _
      B.m_type = EH_ScriptVariantType.Point Then
      ' Point and vector combinations use the OpenNURBS operators. The result's kind follows
      ' whichever constructor overload matches the type those operators return.
      Return New EH_ScriptVariant(A.Point - B.Point)
    ElseIf A.m_type = EH_ScriptVariantType.Point AndAlso _
      B.m_type = EH_ScriptVariantType.Vector Then
      Return New EH_ScriptVariant(A.Point - B.Vector)
    ElseIf A.m_type = EH_ScriptVariantType.Vector AndAlso _
      B.m_type = EH_ScriptVariantType.Point Then
      Return New EH_ScriptVariant(A.Vector - B.Point)
    ElseIf A.m_type = EH_ScriptVariantType.Vector AndAlso _
      B.m_type = EH_ScriptVariantType.Vector Then
      Return New EH_ScriptVariant(A.Vector - B.Vector)
    ElseIf A.m_type = EH_ScriptVariantType.String AndAlso _
      B.m_type = EH_ScriptVariantType.String Then
      ' String subtraction removes every occurrence of B, so "banana" - "an" gives "ba". An empty
      ' B makes String.Replace throw ArgumentException.
      Return New EH_ScriptVariant(A.String.Replace(B.String, String.Empty))
    Else
      ThrowOperatorException("- (subtraction)", A.m_type, B.m_type)
      Return Nothing
    End If
  End Operator
  Public Shared Operator +(ByVal A As EH_ScriptVariant, ByVal B As EH_ScriptVariant) As EH_ScriptVariant
    If A Is Nothing OrElse B Is Nothing Then
      ThrowNullOperatorException("+ (addition)")
      Return Nothing
    ElseIf A.m_type = EH_ScriptVariantType.double AndAlso _
      B.m_type = EH_ScriptVariantType.double Then
      Return New EH_ScriptVariant(A.double + B.double)
    ElseIf A.m_type = EH_ScriptVariantType.double AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      Return New EH_ScriptVariant(A.double + B.integer)
    ElseIf A.m_type = EH_ScriptVariantType.integer AndAlso _
      B.m_type = EH_ScriptVariantType.double Then
      Return New EH_ScriptVariant(A.integer + B.double)
    ElseIf A.m_type = EH_ScriptVariantType.integer AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      Return New EH_ScriptVariant(A.integer + B.integer)
    ElseIf A.m_type = EH_ScriptVariantType.Point AndAlso _
      B.m_type = EH_ScriptVariantType.Point Then
      Return New EH_ScriptVariant(A.Point + B.Point)
    ElseIf A.m_type = EH_ScriptVariantType.Point AndAlso _
      B.m_type = EH_ScriptVariantType.Vector Then
      Return New EH_ScriptVariant(A.Point + B.Vector)
    ElseIf A.m_type = EH_ScriptVariantType.Vector AndAlso _
      B.m_type = EH_ScriptVariantType.Point Then
      Return New EH_ScriptVariant(A.Vector + B.Point)
    ElseIf A.m_type = EH_ScriptVariantType.Vector AndAlso _
      B.m_type = EH_ScriptVariantType.Vector Then
      Return New EH_ScriptVariant(A.Vector + B.Vector)
    ElseIf A.m_type = EH_ScriptVariantType.String AndAlso _
      B.m_type = EH_ScriptVariantType.String Then
      ' Two strings are concatenated, so "ab" + "cd" gives "abcd". A string plus a number throws
      ' instead of converting.
      Return New EH_ScriptVariant(A.String + B.String)
    Else
      ThrowOperatorException("+ (addition)", A.m_type, B.m_type)
      Return Nothing
    End If
  End Operator
  ''' <summary>
  ''' Concatenation never fails on a kind mismatch. Two strings join directly, and any other pair
  ''' formats both raw payloads, so integer 1 &amp; integer 2 gives "12" and a Nothing payload
  ''' contributes an empty string.
  ''' </summary>
  Public Shared Operator &(ByVal A As EH_ScriptVariant, ByVal B As EH_ScriptVariant) As EH_ScriptVariant
    If A Is Nothing OrElse B Is Nothing Then
      ThrowNullOperatorException("& (concatenation)")
      Return Nothing
    ElseIf A.m_type = EH_ScriptVariantType.String AndAlso _
      B.m_type = EH_ScriptVariantType.String Then
      Return New EH_ScriptVariant(A.String & B.String)
    Else
      Return New EH_ScriptVariant(String.Format("{0}{1}", A.Object, B.object))
    End If
  End Operator
  ''' <summary>
  ''' Scaling puts the vector or point on the left even when the scalar comes first, so only the
  ''' library's geometry-times-scalar operators are used. For example, 2 * vector (1,0,3) gives
  ''' (2,0,6).
  ''' </summary>
  Public Shared Operator *(ByVal A As EH_ScriptVariant, ByVal B As EH_ScriptVariant) As EH_ScriptVariant
    If A Is Nothing OrElse B Is Nothing Then
      ThrowNullOperatorException("* (multiplication)")
      Return Nothing
    ElseIf A.m_type = EH_ScriptVariantType.double AndAlso _
      B.m_type = EH_ScriptVariantType.double Then
      Return New EH_ScriptVariant(A.double * B.double)
    ElseIf A.m_type = EH_ScriptVariantType.double AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      Return New EH_ScriptVariant(A.double * B.integer)
    ElseIf A.m_type = EH_ScriptVariantType.integer AndAlso _
      B.m_type = EH_ScriptVariantType.double Then
      Return New EH_ScriptVariant(A.integer * B.double)
    ElseIf A.m_type = EH_ScriptVariantType.integer AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      Return New EH_ScriptVariant(A.integer * B.integer)

    ElseIf A.m_type = EH_ScriptVariantType.Vector AndAlso _
      B.m_type = EH_ScriptVariantType.double Then
      Return New EH_ScriptVariant(A.Vector * B.double)
    ElseIf A.m_type = EH_ScriptVariantType.Vector AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      Return New EH_ScriptVariant(A.Vector * B.integer)
    ElseIf A.m_type = EH_ScriptVariantType.double AndAlso _
      B.m_type = EH_ScriptVariantType.Vector Then
      Return New EH_ScriptVariant(B.Vector * A.double)
    ElseIf A.m_type = EH_ScriptVariantType.integer AndAlso _
      B.m_type = EH_ScriptVariantType.Vector Then
      Return New EH_ScriptVariant(B.Vector * A.integer)

    ElseIf A.m_type = EH_ScriptVariantType.Point AndAlso _
      B.m_type = EH_ScriptVariantType.double Then
      Return New EH_ScriptVariant(A.Point * B.double)
    ElseIf A.m_type = EH_ScriptVariantType.Point AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      Return New EH_ScriptVariant(A.Point * B.integer)
    ElseIf A.m_type = EH_ScriptVariantType.double AndAlso _
      B.m_type = EH_ScriptVariantType.Point Then
      Return New EH_ScriptVariant(B.Point * A.double)
    ElseIf A.m_type = EH_ScriptVariantType.integer AndAlso _
      B.m_type = EH_ScriptVariantType.Point Then
      Return New EH_ScriptVariant(B.Point * A.integer)

    ElseIf A.m_type = EH_ScriptVariantType.Vector AndAlso _
      B.m_type = EH_ScriptVariantType.double Then
      Return New EH_ScriptVariant(A.Vector * B.double)
    ElseIf A.m_type = EH_ScriptVariantType.Vector AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      Return New EH_ScriptVariant(A.Vector * B.integer)
    ElseIf A.m_type = EH_ScriptVariantType.double AndAlso _
      B.m_type = EH_ScriptVariantType.Vector Then
      Return New EH_ScriptVariant(B.Vector * A.double)
    ElseIf A.m_type = EH_ScriptVariantType.integer AndAlso _
      B.m_type = EH_ScriptVariantType.Vector Then
      Return New EH_ScriptVariant(B.Vector * A.integer)

    ElseIf A.m_type = EH_ScriptVariantType.Point AndAlso _
      B.m_type = EH_ScriptVariantType.Point Then
      ' Products between two geometry values use the OpenNURBS * operators, and the variant's kind
      ' follows the type those operators return.
      Return New EH_ScriptVariant(A.Point * B.Point)
    ElseIf A.m_type = EH_ScriptVariantType.Point AndAlso _
      B.m_type = EH_ScriptVariantType.Vector Then
      Return New EH_ScriptVariant(A.Point * B.Vector)
    ElseIf A.m_type = EH_ScriptVariantType.Vector AndAlso _
      B.m_type = EH_ScriptVariantType.Point Then
      Return New EH_ScriptVariant(A.Vector * B.Point)
    ElseIf A.m_type = EH_ScriptVariantType.Vector AndAlso _
      B.m_type = EH_ScriptVariantType.Vector Then
      Return New EH_ScriptVariant(A.Vector * B.Vector)

    ElseIf A.m_type = EH_ScriptVariantType.String AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      ' Repeats A B times by appending in a loop, so "ab" * 3 gives "ababab". A count of zero or
      ' less skips the loop and yields an empty string.
      Dim str As String = String.Empty
      For i As Integer = 1 To B.integer
        str &= A.String
      Next
      Return New EH_ScriptVariant(str)

    Else
      ThrowOperatorException("* (multiplication)", A.m_type, B.m_type)
      Return Nothing
    End If
  End Operator
  ''' <summary>
  ''' Numeric division always produces a double. A zero divisor follows IEEE rules, giving Infinity
  ''' or NaN without throwing.
  ''' </summary>
  Public Shared Operator /(ByVal A As EH_ScriptVariant, ByVal B As EH_ScriptVariant) As EH_ScriptVariant
    If A Is Nothing OrElse B Is Nothing Then
      ThrowNullOperatorException("/ (division)")
      Return Nothing
    ElseIf A.m_type = EH_ScriptVariantType.double AndAlso _
      B.m_type = EH_ScriptVariantType.double Then
      Return New EH_ScriptVariant(A.double / B.double)
    ElseIf A.m_type = EH_ScriptVariantType.double AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      Return New EH_ScriptVariant(A.double / B.integer)
    ElseIf A.m_type = EH_ScriptVariantType.integer AndAlso _
      B.m_type = EH_ScriptVariantType.double Then
      Return New EH_ScriptVariant(A.integer / B.double)
    ElseIf A.m_type = EH_ScriptVariantType.integer AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      ' Both integers are widened first, so 7 / 2 gives double 3.5 rather than a truncated 3.
      Return New EH_ScriptVariant(CDbl(A.integer) / CDbl(B.integer))
    ElseIf A.m_type = EH_ScriptVariantType.Vector AndAlso _
      B.m_type = EH_ScriptVariantType.double Then
      ' Vectors and points divide by a scalar through the OpenNURBS operators. A scalar divided by
      ' geometry has no branch and throws.
      Return New EH_ScriptVariant(A.Vector / B.double)
    ElseIf A.m_type = EH_ScriptVariantType.Vector AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      Return New EH_ScriptVariant(A.Vector / B.integer)
    ElseIf A.m_type = EH_ScriptVariantType.Point AndAlso _
      B.m_type = EH_ScriptVariantType.double Then
      Return New EH_ScriptVariant(A.Point / B.double)
    ElseIf A.m_type = EH_ScriptVariantType.Point AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      Return New EH_ScriptVariant(A.Point / B.integer)
    Else
      ThrowOperatorException("/ (division)", A.m_type, B.m_type)
      Return Nothing
    End If
  End Operator
  ''' <summary>
  ''' Doubles are first rounded to Int64 with Convert.ToInt64, which rounds half to even. So 7.6 \
  ''' 2.0 becomes 8 \ 2 = 4, and 2.5 rounds to 2.
  ''' </summary>
  Public Shared Operator \(ByVal A As EH_ScriptVariant, ByVal B As EH_ScriptVariant) As EH_ScriptVariant
    If A Is Nothing OrElse B Is Nothing Then
      ThrowNullOperatorException("\ (integer division)")
      Return Nothing
    ElseIf A.m_type = EH_ScriptVariantType.double AndAlso _
      B.m_type = EH_ScriptVariantType.double Then
      ' The Int64 quotient has no constructor of its own and widens to Double, so every branch
      ' with a double operand yields a double-tagged variant. Only integer \ integer stays
      ' integer.
      Return New EH_ScriptVariant(Convert.ToInt64(A.double) \ Convert.ToInt64(B.Double))
    ElseIf A.m_type = EH_ScriptVariantType.double AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      Return New EH_ScriptVariant(Convert.ToInt64(A.double) \ B.integer)
    ElseIf A.m_type = EH_ScriptVariantType.integer AndAlso _
      B.m_type = EH_ScriptVariantType.double Then
      Return New EH_ScriptVariant(A.integer \ Convert.ToInt64(B.double))
    ElseIf A.m_type = EH_ScriptVariantType.integer AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      ' Integer division truncates toward zero, so -7 \ 2 gives -3. Because every branch here
      ' divides whole numbers, a divisor of zero (including a double that rounds to 0) throws
      ' DivideByZeroException.
      Return New EH_ScriptVariant(A.integer \ B.integer)
    Else
      ThrowOperatorException("\ (integer division)", A.m_type, B.m_type)
      Return Nothing
    End If
  End Operator
  ''' <summary>
  ''' The VB ^ operator always returns Double, so even integer 2 ^ integer 3 yields double 8.
  ''' </summary>
  Public Shared Operator ^(ByVal A As EH_ScriptVariant, ByVal B As EH_ScriptVariant) As EH_ScriptVariant
    If A Is Nothing OrElse B Is Nothing Then
      ThrowNullOperatorException("^ (exponent)")
      Return Nothing
    ElseIf A.m_type = EH_ScriptVariantType.double AndAlso _
      B.m_type = EH_ScriptVariantType.double Then
      Return New EH_ScriptVariant(A.double ^ B.double)
    ElseIf A.m_type = EH_ScriptVariantType.double AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      Return New EH_ScriptVariant(A.double ^ B.integer)
    ElseIf A.m_type = EH_ScriptVariantType.integer AndAlso _
      B.m_type = EH_ScriptVariantType.double Then
      ' Converting A with CDbl keeps the work in Double, so integer 2 ^ -1.0 gives 0.5.
      Return New EH_ScriptVariant(CDbl(A.integer) ^ B.double)
    ElseIf A.m_type = EH_ScriptVariantType.integer AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      Return New EH_ScriptVariant(CDbl(A.integer) ^ CDbl(B.integer))
    ElseIf A.m_type = EH_ScriptVariantType.vector AndAlso _
      B.m_type = EH_ScriptVariantType.double Then
      ' Geometry is raised component-wise, so vector (2,3,4) ^ 2 gives (4,9,16). A negative
      ' component with a fractional exponent becomes NaN.
      With A.vector
        Dim p As Double = B.double
        Return New EH_ScriptVariant(New On3dVector(.x ^ p, .y ^ p, .z ^ p))
      End With
    ElseIf A.m_type = EH_ScriptVariantType.vector AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      With A.vector
        Dim p As Integer = B.integer
        Return New EH_ScriptVariant(New On3dVector(.x ^ p, .y ^ p, .z ^ p))
      End With
    ElseIf A.m_type = EH_ScriptVariantType.point AndAlso _
      B.m_type = EH_ScriptVariantType.double Then
      With A.point
        Dim p As Double = B.double
        Return New EH_ScriptVariant(New On3dPoint(.x ^ p, .y ^ p, .z ^ p))
      End With
    ElseIf A.m_type = EH_ScriptVariantType.point AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      With A.point
        Dim p As Integer = B.integer
        Return New EH_ScriptVariant(New On3dPoint(.x ^ p, .y ^ p, .z ^ p))
      End With
    Else
      ThrowOperatorException("^ (exponent)", A.m_type, B.m_type)
      Return Nothing
    End If
  End Operator
  Public Shared Operator Mod(ByVal A As EH_ScriptVariant, ByVal B As EH_ScriptVariant) As EH_ScriptVariant
    If A Is Nothing OrElse B Is Nothing Then
      ThrowNullOperatorException("Mod (remainder)")
      Return Nothing
    ElseIf A.m_type = EH_ScriptVariantType.double AndAlso _
      B.m_type = EH_ScriptVariantType.double Then
      ' Double remainders keep the sign of the dividend, so -7.5 Mod 2 gives -1.5. A zero divisor
      ' yields NaN rather than throwing.
      Return New EH_ScriptVariant(A.double Mod B.double)
    ElseIf A.m_type = EH_ScriptVariantType.double AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      Return New EH_ScriptVariant(A.double Mod B.integer)
    ElseIf A.m_type = EH_ScriptVariantType.integer AndAlso _
      B.m_type = EH_ScriptVariantType.double Then
      Return New EH_ScriptVariant(A.integer Mod B.double)
    ElseIf A.m_type = EH_ScriptVariantType.integer AndAlso _
      B.m_type = EH_ScriptVariantType.integer Then
      ' Integer remainder by zero throws DivideByZeroException, unlike the branches with a double
      ' operand.
      Return New EH_ScriptVariant(A.integer Mod B.integer)
    Else
      ThrowOperatorException("Mod (remainder)", A.m_type, B.m_type)
      Return Nothing
    End If
  End Operator
  ''' <summary>
  ''' Equality is lenient. Two Nothing references are equal, Nothing never equals an instance, and
  ''' different kinds are simply unequal rather than an error, so integer 1 = double 1.0 is False.
  ''' </summary>
  Public Shared Operator =(ByVal A As EH_ScriptVariant, ByVal B As EH_ScriptVariant) As Boolean
    If A Is Nothing AndAlso B Is Nothing Then Return True
    If A Is Nothing Then Return False
    If B Is Nothing Then Return False
    If A.m_type <> B.m_type Then Return False
    ' Two nothing-tagged variants are equal, matching the treatment of two Nothing references.
    If A.m_type = EH_ScriptVariantType.nothing Then Return True
    If A.m_type = EH_ScriptVariantType.boolean Then Return A.boolean = B.boolean
    If A.m_type = EH_ScriptVariantType.double Then Return A.double = B.double
    If A.m_type = EH_ScriptVariantType.integer Then Return A.integer = B.integer
    If A.m_type = EH_ScriptVariantType.datetime Then Return DateTime.Compare(A.DateTime, B.DateTime) = 0
    If A.m_type = EH_ScriptVariantType.string Then Return A.string = B.string
    ' Geometry kinds compare with the OpenNURBS = operators. Any kind without a branch falls
    ' through to the throw below.
    If A.m_type = EH_ScriptVariantType.Point Then Return A.point = B.point
    If A.m_type = EH_ScriptVariantType.Vector Then Return A.vector = B.vector
    If A.m_type = EH_ScriptVariantType.Plane Then Return A.plane = B.plane
    ThrowOperatorException("= (equality)", A.m_type, B.m_type)
    Return False
  End Operator
  ''' <summary>
  ''' Mirrors = case by case, so for any pair the two operators give opposite results or both throw.
  ''' </summary>
  Public Shared Operator <>(ByVal A As EH_ScriptVariant, ByVal B As EH_ScriptVariant) As Boolean
    If A Is Nothing AndAlso B Is Nothing Then Return False
    If A Is Nothing Then Return True
    If B Is Nothing Then Return True
    If A.m_type <> B.m_type Then Return True
    If A.m_type = EH_ScriptVariantType.nothing Then Return False
    If A.m_type = EH_ScriptVariantType.boolean Then Return a.boolean <> B.boolean
    If A.m_type = EH_ScriptVariantType.double Then Return A.double <> B.double
    If A.m_type = EH_ScriptVariantType.integer Then Return A.integer <> B.integer
    If A.m_type = EH_ScriptVariantType.datetime Then Return DateTime.Compare(A.datetime, B.datetime) <> 0
    If A.m_type = EH_ScriptVariantType.string Then Return A.string <> B.string
    If A.m_type = EH_ScriptVariantType.Point Then Return A.point <> B.point
    If A.m_type = EH_ScriptVariantType.Vector Then Return A.vector <> B.vector
    If A.m_type = EH_ScriptVariantType.Plane Then Return A.plane <> B.plane
    ThrowOperatorException("<> (inequality)", A.m_type, B.m_type)
    Return False
  End Operator
  ''' <summary>
  ''' Ordering puts Nothing before every instance. Unlike =, it throws for two instances of
  ''' different kinds, so integer 1 &lt; double 2.0 raises an exception.
  ''' </summary>
  Public Shared Operator <(ByVal A As EH_ScriptVariant, ByVal B As EH_ScriptVariant) As Boolean
    If A Is Nothing AndAlso B Is Nothing Then Return False
    If A Is Nothing Then Return True
    If B Is Nothing Then Return False
    If A.m_type <> B.m_type Then
      ThrowOperatorException("< (less than)", A.m_type, B.m_type)
      Return False
    End If
    If A.m_type = EH_ScriptVariantType.nothing Then Return False
    ' VB compares Booleans with True converted to -1, so True < False is True.
    If A.m_type = EH_ScriptVariantType.boolean Then Return a.boolean < B.boolean
    If A.m_type = EH_ScriptVariantType.double Then Return A.double < B.double
    If A.m_type = EH_ScriptVariantType.integer Then Return A.integer < B.integer
    If A.m_type = EH_ScriptVariantType.datetime Then Return DateTime.Compare(A.datetime, B.datetime) < 0
    If A.m_type = EH_ScriptVariantType.string Then Return A.string < B.string
    ' Points and vectors are ordered by the OpenNURBS comparison operators. Planes have no
    ' ordering and reach the throw below.
    If A.m_type = EH_ScriptVariantType.Point Then Return A.point < B.point
    If A.m_type = EH_ScriptVariantType.Vector Then Return A.vector < B.vector
    ThrowOperatorException("< (less than)", A.m_type, B.m_type)
    Return False
  End Operator
  ''' <summary>
  ''' Mirror of &lt;: any instance is greater than Nothing, and Nothing is never greater than
  ''' anything.
  ''' </summary>
  Public Shared Operator >(ByVal A As EH_ScriptVariant, ByVal B As EH_ScriptVariant) As Boolean
    If A Is Nothing AndAlso B Is Nothing Then Return False
    If A Is Nothing Then Return False
    If B Is Nothing Then Return True
    If A.m_type <> B.m_type Then
      ThrowOperatorException("> (more than)", A.m_type, B.m_type)
      Return False
    End If
    If A.m_type = EH_ScriptVariantType.nothing Then Return False
    If A.m_type = EH_ScriptVariantType.boolean Then Return a.boolean > B.boolean
    If A.m_type = EH_ScriptVariantType.double Then Return A.double > B.double
    If A.m_type = EH_ScriptVariantType.integer Then Return A.integer > B.integer
    If A.m_type = EH_ScriptVariantType.datetime Then Return DateTime.Compare(A.datetime, B.datetime) > 0
    If A.m_type = EH_ScriptVariantType.string Then Return A.string > B.string
    If A.m_type = EH_ScriptVariantType.Point Then Return A.point > B.point
    If A.m_type = EH_ScriptVariantType.Vector Then Return A.vector > B.vector
    ThrowOperatorException("> (more than)", A.m_type, B.m_type)
    Return False
  End Operator
  Public Shared Operator <=(ByVal A As EH_ScriptVariant, ByVal B As EH_ScriptVariant) As Boolean
    ' Two Nothing references give True here because = calls them equal, so <= is the same
    ' as < Or =.
    If A Is Nothing AndAlso B Is Nothing Then Return True
    If A Is Nothing Then Return True
    If B Is Nothing Then Return False
    If A.m_type <> B.m_type Then
      ThrowOperatorException("<= (less than or equal to)", A.m_type, B.m_type)
      Return False
    End If
    If A.m_type = EH_ScriptVariantType.nothing Then Return True
    If A.m_type = EH_ScriptVariantType.boolean Then Return a.boolean <= B.boolean
    If A.m_type = EH_ScriptVariantType.double Then Return A.double <= B.double
    If A.m_type = EH_ScriptVariantType.integer Then Return A.integer <= B.integer
    If A.m_type = EH_ScriptVariantType.datetime Then Return DateTime.Compare(A.datetime, B.datetime) <= 0
    If A.m_type = EH_ScriptVariantType.string Then Return A.string <= B.string
    If A.m_type = EH_ScriptVariantType.Point Then Return A.point <= B.point
    If A.m_type = EH_ScriptVariantType.Vector Then Return A.vector <= B.vector
    ThrowOperatorException("<= (less than or equal to)", A.m_type, B.m_type)
    Return False
  End Operator
  ''' <summary>
  ''' Like &lt;=, two Nothing references or two nothing-tagged variants count as equal and so give
  ''' True.
  ''' </summary>
  Public Shared Operator >=(ByVal A As EH_ScriptVariant, ByVal B As EH_ScriptVariant) As Boolean
    If A Is Nothing AndAlso B Is Nothing Then Return True
    If A Is Nothing Then Return False
    If B Is Nothing Then Return True
    If A.m_type <> B.m_type Then
      ThrowOperatorException(">= (more than or equal to)", A.m_type, B.m_type)
      Return False
    End If
    If A.m_type = EH_ScriptVariantType.nothing Then Return True
    If A.m_type = EH_ScriptVariantType.boolean Then Return a.boolean >= B.boolean
    If A.m_type = EH_ScriptVariantType.double Then Return A.double >= B.double
    If A.m_type = EH_ScriptVariantType.integer Then Return A.integer >= B.integer
    If A.m_type = EH_ScriptVariantType.datetime Then Return DateTime.Compare(A.datetime, B.datetime) >= 0
    If A.m_type = EH_ScriptVariantType.string Then Return A.string >= B.string
    If A.m_type = EH_ScriptVariantType.point Then Return A.point >= B.point
    If A.m_type = EH_ScriptVariantType.vector Then Return A.vector >= B.vector
    ThrowOperatorException(">= (more than or equal to)", A.m_type, B.m_type)
    Return False
  End Operator
#End Region

#Region "Shift Operators"
  ''' <summary>
  ''' Shifts accept only an integer left operand. VB masks the shift count to its low five bits, so
  ''' 1 &lt;&lt; 33 shifts by 1 and gives 2.
  ''' </summary>
  Public Shared Operator <<(ByVal A As EH_ScriptVariant, ByVal B As Integer) As EH_ScriptVariant
    If A Is Nothing Then
      ThrowNullOperatorException("<< (left shift)")
      Return Nothing
    ElseIf A.m_type = EH_ScriptVariantType.integer Then
      Return New EH_ScriptVariant(A.integer << B)
    Else
      ThrowOperatorException("<< (left shift)", A.m_type, EH_ScriptVariantType.integer)
      Return Nothing
    End If
  End Operator
  ''' <summary>
  ''' &gt;&gt; on Integer is arithmetic and keeps the sign, so -8 &gt;&gt; 1 gives -4.
  ''' </summary>
  Public Shared Operator >>(ByVal A As EH_ScriptVariant, ByVal B As Integer) As EH_ScriptVariant
    If A Is Nothing Then
      ThrowNullOperatorException(">> (left right)")
      Return Nothing
    ElseIf A.m_type = EH_ScriptVariantType.integer Then
      Return New EH_ScriptVariant(A.integer >> B)
    Else
      ThrowOperatorException(">> (left right)", A.m_type, EH_ScriptVariantType.integer)
      Return Nothing
    End If
  End Operator
#End Region

#Region "Logical Operators"
  ''' <summary>
  ''' The logical operators return a plain Boolean rather than a variant, and both operands are
  ''' evaluated before the call. Each requires two Boolean variants and throws otherwise.
  ''' </summary>
  Public Shared Operator And(ByVal A As EH_ScriptVariant, ByVal B As EH_ScriptVariant) As Boolean
    If A Is Nothing OrElse B Is Nothing Then
      ThrowNullOperatorException("And (conjunction)")
      Return Nothing
    ElseIf A.m_type = EH_ScriptVariantType.boolean AndAlso B.m_type = EH_ScriptVariantType.boolean Then
      Return A.boolean And B.boolean
    Else
      ThrowOperatorException("And (conjunction)", A.m_type, B.m_type)
      Return Nothing
    End If
  End Operator
  ''' <summary>
  ''' Follows the same null and kind checks as And, differing only in the Boolean operation applied.
  ''' </summary>
  Public Shared Operator Or(ByVal A As EH_ScriptVariant, ByVal B As EH_ScriptVariant) As Boolean
    If A Is Nothing OrElse B Is Nothing Then
      ThrowNullOperatorException("And (conjunction)")
      Return Nothing
    ElseIf A.m_type = EH_ScriptVariantType.boolean AndAlso B.m_type = EH_ScriptVariantType.boolean Then
      Return A.boolean Or B.boolean
    Else
      ThrowOperatorException("And (conjunction)", A.m_type, B.m_type)
      Return Nothing
    End If
  End Operator
  Public Shared Operator Xor(ByVal A As EH_ScriptVariant, ByVal B As EH_ScriptVariant) As Boolean
    If A Is Nothing OrElse B Is Nothing Then
      ThrowNullOperatorException("And (conjunction)")
      Return Nothing
    ElseIf A.m_type = EH_ScriptVariantType.boolean AndAlso B.m_type = EH_ScriptVariantType.boolean Then
      Return A.boolean Xor B.boolean
    Else
      ThrowOperatorException("And (conjunction)", A.m_type, B.m_type)
      Return Nothing
    End If
  End Operator
#End Region

  ''' <summary>
  ''' Exposes the tag so callers can check the kind before calling a typed accessor.
  ''' </summary>
  Public ReadOnly Property Type() As EH_ScriptVariantType
    Get
      Return m_type
    End Get
  End Property
  ''' <summary>
  ''' Each typed accessor unboxes with DirectCast and performs no conversion. Reading Double on an
  ''' integer-tagged 3 throws InvalidCastException instead of returning 3.0.
  ''' </summary>
  Public ReadOnly Property [Double]() As Double
    Get
      Return DirectCast(m_value, Double)
    End Get
  End Property
  Public ReadOnly Property [Integer]() As Integer
    Get
      Return DirectCast(m_value, Integer)
    End Get
  End Property
  Public ReadOnly Property [Boolean]() As Boolean
    Get
      Return DirectCast(m_value, Boolean)
    End Get
  End Property
  Public ReadOnly Property [String]() As String
    Get
      Return DirectCast(m_value, String)
    End Get
  End Property
  Public ReadOnly Property [DateTime]() As DateTime
    Get
      Return DirectCast(m_value, DateTime)
    End Get
  End Property
  ''' <summary>
  ''' The geometry accessors cast with CType. A payload of another type throws rather than being
  ''' converted.
  ''' </summary>
  Public ReadOnly Property Point() As On3dPoint
    Get
      Return CType(m_value, On3dPoint)
    End Get
  End Property
  Public ReadOnly Property Vector() As On3dVector
    Get
      Return CType(m_value, On3dVector)
    End Get
  End Property
  Public ReadOnly Property Plane() As OnPlane
    Get
      Return CType(m_value, OnPlane)
    End Get
  End Property
  ''' <summary>
  ''' Returns the raw payload, which &amp; formats for operands of any kind.
  ''' </summary>
  Public ReadOnly Property [Object]() As Object
    Get
      Return m_value
    End Get
  End Property


End Class
End Namespace
