' Implements expression-parser functions of two kinds: numeric aggregates (product, arithmetic,
' harmonic and geometric mean) and string utilities. Each class overrides Run, which receives the
' argument variants, checks their count and types, then computes a result and wraps it in a VAR_
' variant. The aggregate functions choose a branch from the first argument's type. A protected
' helper then rechecks every element so that lists of mixed types are rejected. On invalid input
' the functions report through ThrowSolverException or the shared check helpers and return
' VAR_Null. None of the shown classes keeps state between calls.
Namespace Kernel.Expressions.Functions

  ''' <summary>
  ''' Defines a parser function to return the product ∏ of numeric elements in a list of variants.
  ''' </summary>
  Public Class Function_NAry_Product : Inherits EH_ParserFunction

    ''' <summary>
    ''' Initializes a new instance of the <see cref="T:Grasshopper.Kernel.Expressions.Functions.Function_NAry_Product" /> class.
    ''' </summary>
    Public Sub New()
      MyBase.New("Prod", "∏(x[, y, z, …])", "Returns the product of a set of numbers")
    End Sub

    ''' <summary>
    ''' Rejects an empty argument list, then routes on the first argument only. A numeric first
    ''' argument sends the whole list to Prod_Numbers, which validates the remaining elements
    ''' itself.
    ''' </summary>
    Public Overrides Function Run(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If args.Count = 0 Then
        ThrowSolverException(String.Format("Function {0} requires at least one parameter", Name))
        Return New VAR_Null()
      End If

      If args(0).IsNumeric Then
        Return Prod_Numbers(args)
      Else
        ThrowSolverException(String.Format("Function {0} not defined for data of type {1}", Name, args(0).VariantType))
        Return New VAR_Null()
      End If

    End Function

    ''' <summary>
    ''' Multiplies every argument into an accumulator that starts at 1.0, so Prod(5) returns 5 and
    ''' Prod(2, 3, 4) returns 24. A non-numeric element anywhere in the list aborts with a
    ''' mixed-types error, even though Run only inspected the first one.
    ''' </summary>
    Protected Function Prod_Numbers(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
      Dim Product As Double = 1.0
      For Each [variant] As IEH_ParserVariant In args
        If [variant].IsNumeric = False Then
          ThrowSolverException(String.Format("Function {0} not defined for mixed data types", Name))
          Return New VAR_Null()
        End If
        Product *= [variant].VariantToDouble()
      Next
      ' On success the result is a VAR_Double, even when all inputs were integers.
      Return New VAR_Double(Product)
    End Function

  End Class

  ''' <summary>
  ''' Defines the arithmetic mean or average of the set of numeric elements in a list of variants.
  ''' </summary>
  Public Class Function_NAry_Mean : Inherits EH_ParserFunction

    ''' <summary>
    ''' Initializes a new instance of the <see cref="T:Grasshopper.Kernel.Expressions.Functions.Function_NAry_Mean" /> class.
    ''' </summary>
    Public Sub New()
      MyBase.New("Mean", "Ā(x[, y, z, …])", "Returns the mean (average) of a set of numbers, vectors or planes")
    End Sub

    ''' <summary>
    ''' Dispatches on the first argument's kind: numeric, Point or Plane. Each helper then demands
    ''' that every element match that kind, so Mean(1, point) fails instead of coercing the point.
    ''' </summary>
    Public Overrides Function Run(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If args.Count = 0 Then
        ThrowSolverException(String.Format("Function {0} requires at least one parameter", Name))
        Return New VAR_Null()
      End If

      If args(0).IsNumeric Then
        Return Mean_Numbers(args)
      ElseIf args(0).VariantType = EH_VariantType.Point Then
        Return Mean_Vectors(args)
      ElseIf args(0).VariantType = EH_VariantType.Plane Then
        Return Mean_Planes(args)
      Else
        ThrowSolverException(String.Format("Function {0} not defined for data of type {1}", Name, args(0).VariantType))
        Return New VAR_Null()
      End If
    End Function

    ''' <summary>
    ''' Sums the values and then divides by args.Count, which Run has already ensured is at least
    ''' one. For example, Mean(1, 2, 6) gives 9 / 3 = 3.
    ''' </summary>
    Protected Function Mean_Numbers(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
      Dim Sum As Double = 0.0
      For Each [variant] As IEH_ParserVariant In args
        If [variant].IsNumeric = False Then
          ThrowSolverException(String.Format("Function {0} not defined for mixed data types", Name))
          Return New VAR_Null()
        End If
        Sum += [variant].VariantToDouble()
      Next
      Return New VAR_Double(Sum / args.Count)
    End Function

    ''' <summary>
    ''' Averages points component by component. Mean of (0,0,0) and (2,4,6) gives (1,2,3).
    ''' </summary>
    Protected Function Mean_Vectors(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
      Dim X As Double = 0.0, Y As Double = 0.0, Z As Double = 0.0

      For Each [variant] As IEH_ParserVariant In args
        If [variant].VariantType <> EH_VariantType.Point Then
          ThrowSolverException(String.Format("Function {0} not defined for mixed data types", Name))
          Return New VAR_Null()
        End If
        ' The DirectCast assumes that a variant reporting the Point type is a VAR_Point.
        Dim vec As VAR_Point = DirectCast([variant], VAR_Point)
        X += vec.X
        Y += vec.Y
        Z += vec.Z
      Next
      Return New VAR_Point(X / args.Count, Y / args.Count, Z / args.Count)
    End Function

    ''' <summary>
    ''' Builds an average plane by averaging origins, X axes and Y axes separately, then
    ''' constructing an OnPlane from the three results. For planes with origins (0,0,0) and (2,4,0)
    ''' the new origin is (1,2,0).
    ''' </summary>
    Protected Function Mean_Planes(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
      Dim pl As RMA.OpenNURBS.OnPlane
      ' The accumulators start at zero so that the sums contain only the input components.
      Dim orgn As New RMA.OpenNURBS.On3dPoint(0, 0, 0)
      Dim xaxs As New RMA.OpenNURBS.On3dVector(0, 0, 0)
      Dim yaxs As New RMA.OpenNURBS.On3dVector(0, 0, 0)

      For Each [variant] As IEH_ParserVariant In args
        If [variant].VariantType <> EH_VariantType.Plane Then
          ThrowSolverException(String.Format("Function {0} not defined for mixed data types", Name))
          Return New VAR_Null()
        End If
        Dim vec0 As VAR_Plane = DirectCast([variant], VAR_Plane)
        orgn += vec0.origin
        xaxs += vec0.xaxis
        yaxs += vec0.yaxis
      Next
      ' Divides each component separately, turning the three running sums into means.
      orgn.x /= args.Count : orgn.y /= args.Count : orgn.z /= args.Count
      xaxs.x /= args.Count : xaxs.y /= args.Count : xaxs.z /= args.Count
      yaxs.x /= args.Count : yaxs.y /= args.Count : yaxs.z /= args.Count
      ' The averaged axes are passed to the OnPlane constructor as they are; this method does no
      ' length or angle adjustment of its own.
      pl = New RMA.OpenNURBS.OnPlane(orgn, xaxs, yaxs)
      Return New VAR_Plane(pl)
    End Function
  End Class


  ''' <summary>
  ''' Defines the harmonic mean of the set of numeric elements in a list of variants.
  ''' </summary>
  Public Class Function_NAry_HarmonicMean : Inherits EH_ParserFunction

    ''' <summary>
    ''' Initializes a new instance of the <see cref="T:Grasshopper.Kernel.Expressions.Functions.Function_NAry_HarmonicMean" /> class.
    ''' </summary>
    Public Sub New()
      MyBase.New("HMean", "Ū(x[, y, z, …])", "Returns the harmonic mean of a set of numbers")
    End Sub

    Public Overrides Function Run(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If args.Count = 0 Then
        ThrowSolverException(String.Format("Function {0} requires at least one parameter", Name))
        Return New VAR_Null()
      End If
      ' Only the first argument is checked here; HMean_Numbers repeats the test for every element.
      If args(0).IsNumeric = False Then
        ThrowSolverException(String.Format("Function {0} only defined for numeric parameter", Name))
        Return New VAR_Null()
      End If
      Return HMean_Numbers(args)
    End Function

    ''' <summary>
    ''' Computes the count divided by the sum of reciprocals. HMean(1, 2, 4) is 3 / 1.75 ≈ 1.714.
    ''' </summary>
    Protected Function HMean_Numbers(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
      Dim Sum As Double = 0.0
      For Each [variant] As IEH_ParserVariant In args
        If [variant].IsNumeric = False Then
          ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Name))
          Return New VAR_Null()
        End If
        ' A zero argument yields an infinite reciprocal under Double arithmetic rather than an
        ' exception. For example, HMean(0, 1) gives 2 / ∞ = 0.
        Sum += 1.0 / [variant].VariantToDouble()
      Next
      ' Reciprocals that cancel exactly, as in HMean(2, -2), would make the final step divide by
      ' zero, so that case is reported instead.
      If Sum = 0.0 Then
        ThrowSolverException("Harmonic Mean equation is invalid because the sum of the reciprocals equals zero")
        Return New VAR_Null()
      End If
      Return New VAR_Double(args.Count / Sum)
    End Function
  End Class

  ''' <summary>
  ''' Defines the geometric mean of the set of numeric elements in a list of variants.
  ''' </summary>
  Public Class Function_NAry_GeometricMean : Inherits EH_ParserFunction

    ''' <summary>
    ''' Initializes a new instance of the <see cref="T:Grasshopper.Kernel.Expressions.Functions.Function_NAry_GeometricMean" /> class.
    ''' </summary>
    Public Sub New()
      MyBase.New("GMean", "Ġ(x[, y, z, …])", "Returns the geometric mean of a set of numbers")
    End Sub

    Public Overrides Function Run(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If args.Count = 0 Then
        ThrowSolverException(String.Format("Function {0} requires at least one parameter", Name))
        Return New VAR_Null()
      End If
      If args(0).IsNumeric = False Then
        ThrowSolverException(String.Format("Function {0} only defined for numeric parameter", Name))
        Return New VAR_Null()
      End If
      Return GMean_Numbers(args)
    End Function

    ''' <summary>
    ''' Takes the n-th root of the product: GMean(2, 8) is 16 ^ 0.5 = 4. The full product is formed
    ''' before the root, so very large or very small inputs can reach infinity or zero first.
    ''' </summary>
    Protected Function GMean_Numbers(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
      Dim Prod As Double = 1.0
      For Each [variant] As IEH_ParserVariant In args
        If [variant].IsNumeric = False Then
          ThrowSolverException(String.Format("Function {0} only defined for numeric parameters", Name))
          Return New VAR_Null()
        End If
        Prod *= [variant].VariantToDouble()
      Next
      ' Math.Pow returns NaN for a negative base with a fractional exponent, so GMean(-2, 8)
      ' yields NaN. A single negative argument passes through unchanged because the exponent is 1.
      Return New VAR_Double(Math.Pow(Prod, (1.0 / args.Count)))
    End Function
  End Class

  ''' <summary>
  ''' Defines a parser function to make all characters in a String lower-case.
  ''' </summary>
  Public Class Function_StringLowerCase : Inherits EH_ParserFunction

    ''' <summary>
    ''' Initializes a new instance of the <see cref="T:Grasshopper.Kernel.Expressions.Functions.Function_StringLowerCase" /> class.
    ''' </summary>
    Public Sub New()
      MyBase.New("LCase", "LCase(s)", "Converts all characters in a String to their lower case equivalent")
    End Sub

    ''' <summary>
    ''' Requires exactly one String argument. ToLowerInvariant keeps the result independent of the
    ''' current culture.
    ''' </summary>
    Public Overrides Function Run(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Not ParameterCount_SyntaxCheck(args, 1) Then
        Return New VAR_Null()
      End If
      If Not ParameterType_SolverCheck(args, 0, EH_VariantType.String) Then
        Return New VAR_Null()
      End If
      Return New VAR_String(args(0).VariantToString().ToLowerInvariant())
    End Function
  End Class

  ''' <summary>
  ''' Defines a parser function to make all characters in a String upper-case.
  ''' </summary>
  Public Class Function_StringUpperCase : Inherits EH_ParserFunction

    ''' <summary>
    ''' Initializes a new instance of the <see cref="T:Grasshopper.Kernel.Expressions.Functions.Function_StringUpperCase" /> class.
    ''' </summary>
    Public Sub New()
      MyBase.New("UCase", "UCase(s)", "Converts all characters in a String to their upper case equivalent")
    End Sub

    ''' <summary>
    ''' Mirrors LCase, using ToUpperInvariant for a culture-independent result.
    ''' </summary>
    Public Overrides Function Run(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Not ParameterCount_SyntaxCheck(args, 1) Then
        Return New VAR_Null()
      End If
      If Not ParameterType_SolverCheck(args, 0, EH_VariantType.String) Then
        Return New VAR_Null()
      End If
      Return New VAR_String(args(0).VariantToString().ToUpperInvariant())
    End Function
  End Class

  ''' <summary>
  ''' Defines a parser function to extract a specific substring from a String.
  ''' </summary>
  Public Class Function_StringSubString : Inherits EH_ParserFunction

    ''' <summary>
    ''' Initializes a new instance of the <see cref="T:Grasshopper.Kernel.Expressions.Functions.Function_StringSubString" /> class.
    ''' </summary>
    Public Sub New()
      MyBase.New("SubString", "SubString(s, i[, l])", "Returns a substring based on start char index and length")
    End Sub

    ''' <summary>
    ''' Accepts two or three arguments: a string, a start index and an optional length.
    ''' </summary>
    Public Overrides Function Run(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Not ParameterCount_SyntaxCheck(args, 2, 3) Then
        Return New VAR_Null()
      End If
      If Not ParameterType_SolverCheck(args, 0, EH_VariantType.String) Then
        Return New VAR_Null()
      End If
      If Not args(1).IsNumeric Then
        ThrowSolverException(String.Format("Function {0} not defined for parameter types ({1}, {2}, …)", Name, args(0).VariantType, args(1).VariantType))
        Return New VAR_Null()
      End If
      ' The length is type-checked only when it was supplied.
      If args.Count = 3 Then
        If Not args(2).IsNumeric Then
          ThrowSolverException(String.Format("Function {0} not defined for parameter types ({1}, {2}, {3})", Name, args(0).VariantType, args(1).VariantType, args(2).VariantType))
          Return New VAR_Null()
        End If
      End If

      Dim s As String = args(0).VariantToString()
      ' Convert.ToInt32 rounds to the nearest integer with ties going to even, so an index of 2.5
      ' becomes 2 and 3.5 becomes 4. Values outside the Int32 range throw OverflowException.
      Dim i As Integer = Convert.ToInt32(args(1).VariantToDouble())
      Dim l As Integer
      Select Case args.Count
        ' Integer.MaxValue stands for "to the end of the string" and is trimmed by the Math.Min
        ' below.
        Case 2 : l = Integer.MaxValue
        Case 3 : l = Convert.ToInt32(args(2).VariantToDouble())
      End Select

      'Check lower and upper bound
      If i < 0 OrElse i >= s.Length Then
        ' The start index must fall inside the string, so any call on an empty string ends here.
        ThrowSolverException(String.Format("Function {0} has invalid parameter values", Name))
        Return New VAR_Null()
      End If

      ' A zero or negative length is rejected here, whereas Left and Right return an empty string
      ' for a count of zero.
      If l <= 0 Then
        ThrowSolverException(String.Format("Function {0} has invalid parameter values", Name))
        Return New VAR_Null()
      End If

      ' Clamps the length to the characters remaining after i. SubString("hello", 1, 10) gives l =
      ' Min(10, 4) = 4 and returns "ello".
      l = Math.Min(l, s.Length - i)
      Return New VAR_String(s.Substring(i, l))
    End Function
  End Class

  ''' <summary>
  ''' Defines a parser function to extract a specific number of characters from the left hand side of a string.
  ''' </summary>
  Public Class Function_StringLeft : Inherits EH_ParserFunction

    ''' <summary>
    ''' Initializes a new instance of the <see cref="T:Grasshopper.Kernel.Expressions.Functions.Function_StringLeft" /> class.
    ''' </summary>
    Public Sub New()
      MyBase.New("Left", "Left(s, i)", "Returns the [i] characters on the left hand side of the string")
    End Sub

    Public Overrides Function Run(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Not ParameterCount_SyntaxCheck(args, 2) Then
        Return New VAR_Null()
      End If
      If Not ParameterType_SolverCheck(args, 0, EH_VariantType.String) Then
        Return New VAR_Null()
      End If
      If Not args(1).IsNumeric Then
        ThrowSolverException(String.Format("Function {0} not defined for parameter types ({1}, {2})", Name, args(0), args(1)))
        Return New VAR_Null()
      End If

      Dim str As String = args(0).VariantToString()
      ' The count is rounded by Convert.ToInt32 in the same way as in SubString.
      Dim len As Integer = Convert.ToInt32(args(1).VariantToDouble())

      ' The empty-string check comes before the count checks, so Left("", 0) is an error rather
      ' than an empty result.
      If str.Length = 0 Then
        ThrowSolverException(String.Format("Function {0} not defined for zero-length strings", Name))
        Return New VAR_Null()
      End If

      If len < 0 Then
        ThrowSolverException(String.Format("Function {0} not defined for smaller than zero parameters", Name))
        Return New VAR_Null()
      End If

      If len = 0 Then
        Return New VAR_String("")
      End If

      ' A count longer than the string returns the whole string. Left("hello", 9) gives "hello",
      ' while Left("hello", 3) gives "hel".
      len = Math.Min(len, str.Length)
      Return New VAR_String(str.Substring(0, len))

    End Function
  End Class

  ''' <summary>
  ''' Defines a parser function to extract a specific number of characters from the right hand side of a string.
  ''' </summary>
  Public Class Function_StringRight : Inherits EH_ParserFunction

    ''' <summary>
    ''' Initializes a new instance of the <see cref="T:Grasshopper.Kernel.Expressions.Functions.Function_StringRight" /> class.
    ''' </summary>
    Public Sub New()
      MyBase.New("Right", "Right(s, i)", "Returns the [i] characters on the right hand side of the string")
    End Sub

    Public Overrides Function Run(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Not ParameterCount_SyntaxCheck(args, 2) Then
        Return New VAR_Null()
      End If
      If Not ParameterType_SolverCheck(args, 0, EH_VariantType.String) Then
        Return New VAR_Null()
      End If
      If Not args(1).IsNumeric Then
        ThrowSolverException(String.Format("Function {0} not defined for parameter types ({1}, {2})", Name, args(0), args(1)))
        Return New VAR_Null()
      End If

      Dim str As String = args(0).VariantToString()
      Dim len As Integer = Convert.ToInt32(args(1).VariantToDouble())

      ' As in Left, an empty source string is rejected whatever the count.
      If str.Length = 0 Then
        ThrowSolverException(String.Format("Function {0} not defined for zero-length strings", Name))
        Return New VAR_Null()
      End If

      If len < 0 Then
        ThrowSolverException(String.Format("Function {0} not defined for smaller than zero parameters", Name))
        Return New VAR_Null()
      End If

      If len = 0 Then
        Return New VAR_String("")
      End If

      ' Returns early when the count covers the whole string, which also keeps the Substring start
      ' below from going negative.
      If len >= str.Length Then
        Return New VAR_String(str)
      End If

      ' Starts at Length - len: Right("hello", 2) begins at index 3 and returns "lo".
      Return New VAR_String(str.Substring((str.Length - len)))

    End Function
  End Class

  ''' <summary>
  ''' Defines a parser function to replace all occurrences of a sub-string within a string.
  ''' </summary>
  Public Class Function_StringReplace : Inherits EH_ParserFunction

    ''' <summary>
    ''' Initializes a new instance of the <see cref="T:Grasshopper.Kernel.Expressions.Functions.Function_StringReplace" /> class.
    ''' </summary>
    Public Sub New()
      MyBase.New("Replace", "Replace(s, a, b)", "Replaces all occurrences of [a] in [s], with [b]")
    End Sub

    Public Overrides Function Run(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Not ParameterCount_SyntaxCheck(args, 3) Then
        Return New VAR_Null()
      End If

      If Not ParameterType_SolverCheck(args, 0, EH_VariantType.String) Then
        Return New VAR_Null()
      End If
      If Not ParameterType_SolverCheck(args, 1, EH_VariantType.String) Then
        Return New VAR_Null()
      End If
      If Not ParameterType_SolverCheck(args, 2, EH_VariantType.String) Then
        Return New VAR_Null()
      End If

      Dim str As String = args(0).VariantToString()
      ' String.Replace matches ordinally and case-sensitively and replaces every occurrence. It
      ' throws ArgumentException when [a] is empty, and an empty [b] simply deletes the matches.
      str = str.Replace(args(1).VariantToString(), args(2).VariantToString())

      Return New VAR_String(str)
    End Function
  End Class

  ''' <summary>
  ''' Defines a parser function to find the first index of a sub-string within a string.
  ''' </summary>
  Public Class Function_StringIndexOf : Inherits EH_ParserFunction

    ''' <summary>
    ''' Initializes a new instance of the <see cref="T:Grasshopper.Kernel.Expressions.Functions.Function_StringIndexOf" /> class.
    ''' </summary>
    Public Sub New()
      MyBase.New("IndexOf", "IndexOf(s, a[, i])", "Find the first character position of [a] within [s], starting the search at index [i]")
    End Sub

    Public Overrides Function Run(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Not ParameterCount_SyntaxCheck(args, 2, 3) Then
        Return New VAR_Null()
      End If

      If Not ParameterType_SolverCheck(args, 0, EH_VariantType.String) Then
        Return New VAR_Null()
      End If
      If Not ParameterType_SolverCheck(args, 1, EH_VariantType.String) Then
        Return New VAR_Null()
      End If

      ' Without a third argument the search starts at index 0.
      Dim n As Integer = 0
      If args.Count = 3 Then
        If Not args(2).IsNumeric Then
          ThrowSolverException(String.Format("Function {0} cannot be called with a non-numeric index indicator", Name))
          Return New VAR_Null()
        End If
        ' The index is rounded like the indices in SubString before being range-checked.
        n = Convert.ToInt32(args(2).VariantToDouble())
        If n < 0 Then
          ThrowSolverException(String.Format("Function {0} has an invalid index parameter", Name))
          Return New VAR_Null()
        End If
        ' An index past the end is clamped to the last character. For an empty string, Length - 1
        ' is -1 and Math.Max raises it back to 0.
        n = Math.Max(0, Math.Min(n, args(0).VariantToString().Length - 1))
      End If

      ' String.IndexOf(String, Int32) compares using the current culture and returns -1 when [a]
      ' is absent. For example, IndexOf("banana", "an", 3) searches from index 3 and returns 3.
      Return New VAR_Integer(args(0).VariantToString().IndexOf(args(1).VariantToString(), n))
    End Function
  End Class

  ''' <summary>
  ''' Defines a parser function to test whether a string starts with a particular sequence.
  ''' </summary>
  Public Class Function_StringStartsWith : Inherits EH_ParserFunction

    ''' <summary>
    ''' Initializes a new instance of the <see cref="T:Grasshopper.Kernel.Expressions.Functions.Function_StringStartsWith" /> class.
    ''' </summary>
    Public Sub New()
      MyBase.New("StartsWith", "StartsWith(s, a)", "Test whether [s] starts with [a]")
    End Sub

    Public Overrides Function Run(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Not ParameterCount_SyntaxCheck(args, 2) Then
        Return New VAR_Null()
      End If
      If Not ParameterType_SolverCheck(args, 0, EH_VariantType.String) Then
        Return New VAR_Null()
      End If
      If Not ParameterType_SolverCheck(args, 1, EH_VariantType.String) Then
        Return New VAR_Null()
      End If
      ' StartsWith(String) uses a current-culture comparison, so results can depend on the culture
      ' settings of the machine.
      Return New VAR_Boolean(args(0).VariantToString().StartsWith(args(1).VariantToString()))
    End Function
  End Class

  ''' <summary>
  ''' Defines a parser function to test whether a string ends with a particular sequence.
  ''' </summary>
  Public Class Function_StringEndsWith : Inherits EH_ParserFunction

    ''' <summary>
    ''' Initializes a new instance of the <see cref="T:Grasshopper.Kernel.Expressions.Functions.Function_StringEndsWith" /> class.
    ''' </summary>
    Public Sub New()
      MyBase.New("EndsWith", "EndsWith(s, a)", "Test whether [s] ends with [a]")
    End Sub

    Public Overrides Function Run(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Not ParameterCount_SyntaxCheck(args, 2) Then
        Return New VAR_Null()
      End If
      If Not ParameterType_SolverCheck(args, 0, EH_VariantType.String) Then
        Return New VAR_Null()
      End If
      If Not ParameterType_SolverCheck(args, 1, EH_VariantType.String) Then
        Return New VAR_Null()
      End If
      ' EndsWith(String) also compares using the current culture.
      Return New VAR_Boolean(args(0).VariantToString().EndsWith(args(1).VariantToString()))
    End Function
  End Class

  ''' <summary>
  ''' Defines a parser function to test whether a string contains a particular sequence.
  ''' </summary>
  Public Class Function_StringConstains : Inherits EH_ParserFunction

    ''' <summary>
    ''' Initializes a new instance of the <see cref="Function_StringConstains" /> class.
    ''' </summary>
    Public Sub New()
      MyBase.New("Contains", "Contains(s, p)", "Tests whether [p] occurs within [s]")
    End Sub

    Public Overrides Function Run(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If Not ParameterCount_SyntaxCheck(args, 2) Then
        Return New VAR_Null()
      End If
      If Not ParameterType_SolverCheck(args, 0, EH_VariantType.String) Then
        Return New VAR_Null()
      End If
      If Not ParameterType_SolverCheck(args, 1, EH_VariantType.String) Then
        Return New VAR_Null()
      End If

      ' String.Contains compares ordinally and case-sensitively, unlike StartsWith and EndsWith
      ' above.
      Return New VAR_Boolean(args(0).VariantToString().Contains(args(1).VariantToString()))
    End Function
  End Class

  ''' <summary>
  ''' Defines a parser function to format strings.
  ''' </summary>
  Public Class Function_StringFormat : Inherits EH_ParserFunction

    ''' <summary>
    ''' Initializes a new instance of the <see cref="Function_StringFormat" /> class.
    ''' </summary>
    Public Sub New()
      MyBase.New("Format", "Format(s[, a, b, …])", "Replaces each format item in a specified String with the text equivalent of a corresponding value")
    End Sub

    ''' <summary>
    ''' Zero arguments are reported as a syntax error here, not as a solver error as in the
    ''' aggregate functions.
    ''' </summary>
    Public Overrides Function Run(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant
      If args.Count = 0 Then
        ThrowSyntaxException(String.Format("Function {0} has insufficient parameters", Name))
        Return New VAR_Null()
      End If
      If Not ParameterType_SolverCheck(args, 0, EH_VariantType.String) Then
        Return New VAR_Null()
      End If

      Dim c As Integer = args.Count
      ' With only the format string there is nothing to substitute and String.Format is not
      ' called, so escaped braces such as {{ come back unchanged.
      If c = 1 Then
        Return New VAR_String(args(0).VariantToString())
      End If

      ' Collects the values for placeholders {0}, {1}, … in argument order.
      Dim v As New List(Of Object)

      For i As Integer = 1 To args.Count - 1
        ' Variant types not listed in this Select add nothing to v, which shifts every later value
        ' down by one placeholder index.
        Select Case args(i).VariantType

          ' Boolean, numeric and String variants are passed through VariantToObject, while Point
          ' and Plane arguments are added in their text form.
          Case EH_VariantType.Boolean, EH_VariantType.Integer, EH_VariantType.Double, EH_VariantType.String
            v.Add(args(i).VariantToObject)

          ' A Null argument still takes a slot, rendered as empty text, so later placeholders keep
          ' their numbering.
          Case EH_VariantType.Null
            v.Add("")

          Case EH_VariantType.Point, EH_VariantType.Plane
            v.Add(args(i).VariantToString())
        End Select
      Next

      ' String.Format throws FormatException when a placeholder index exceeds the number of
      ' collected values. Format("{0}+{1}", 1, 2) gives "1+2".
      Return New VAR_String(String.Format(args(0).VariantToString(), v.ToArray))

    End Function
  End Class

End Namespace
