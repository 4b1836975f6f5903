' Turns a text expression into a value in two stages: SolveSymbols scans the string into a queue
' of EH_ParserSymbol tokens (literals, numerals, identifiers, function keywords, punctuation and
' one-character operators), and the Level0 to Level6 recursive descent chain takes a copy of that
' queue and evaluates as it parses, without building a tree. The constructor runs Init_Functions,
' Init_Operators, Init_FSMachine and Init_OperatorLUT in that order, because the lookup string is
' built from the operator list and the lexer needs both it and the state table. Function objects
' are found by reflection once and kept in a Shared sorted list used by every instance. Variables,
' operators and the cached symbol queue belong to each instance. Identifiers resolve first against
' built-in constants and then against the variable dictionary, and Eval_Operator sends each
' operator symbol to an Op_ method that switches on the variant types of its operands.
Imports Grasshopper.GUI
Imports RMA.OpenNURBS
Imports System.Reflection

Namespace Kernel.Expressions

    ''' <summary>
    ''' Client interface to parsing routines
    ''' </summary>
    ''' <remarks></remarks>
    Public Class EH_ExpressionParser

        '==================================================================================================
        '= Members of the Modular Expression Parser, consisting of a
        ''' <summary>A level-driven recursive descent parser</summary>
        '==================================================================================================

#Region "Recursive Descent Parser"

        '----------------------------------------------------------------------------------------------------
        '\ Member variables
        ''' <summary>Input symbols are accumulated in this queue</summary>
        Protected m_Symbols As Queue(Of EH_ParserSymbol)
        ''' <summary>A weakly typed container to accumulate functions in</summary>
        Protected Shared m_Functions As SortedList(Of String, IEH_ParserFunction)
        ''' <summary>A list of all known operators</summary>
        Protected m_Operators As New List(Of EH_ParserOperator)
        ''' <summary>A dictionary of all available variables</summary>
        Protected m_Variables As New Dictionary(Of String, IEH_ParserVariant)

        '------------------------------------------------------------------------------------------------------------------
        '\ Construction & initialization

        ''' <summary>
        ''' Basic constructor which initializes all available functions and operators
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' Order matters: Init_OperatorLUT reads m_Operators, so it has to come after
            ' Init_Operators. Init_Functions only does work for the first instance ever built,
            ' because m_Functions is Shared and is filled once.
            Init_Functions()
            Init_Operators()
            Init_FSMachine()
            Init_OperatorLUT()
        End Sub

        ''' <summary>
        ''' Constructor which allows you to speficy if evaluation exceptions should be thrown or not
        ''' </summary>
        ''' <param name="bThrowExceptions"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal bThrowExceptions As Boolean)
            ' Me.New() runs the full initialization first, so this assignment overrides the
            ' field's default of True.
            Me.New()
            m_ThrowExceptions = bThrowExceptions
        End Sub

        ''' <summary>
        ''' Clear the variable cache
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ClearVariables()
            ' Only this instance's dictionary is cleared, so built-in constants such as pi, which
            ' live in Resolve_Variable, stay available. Init_FSMachine then rebuilds the same
            ' lexer table.
            m_Variables.Clear()
            Init_FSMachine()
        End Sub

        '=============================================================================================
        '\ Maybe this is a good time to clean some things up?
        ''' <summary>
        ''' Clears all cached tokens
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ClearSymbols()
            ' Evaluate() with no argument reads m_Symbols, so after this call it needs
            ' CacheSymbols or Evaluate(String) first. Otherwise Nothing reaches the Queue copy
            ' constructor in Evaluate_Internal, which throws, or yields VAR_Null when
            ' ThrowExceptions is off.
            m_Symbols = Nothing
        End Sub

        ''' <summary>
        ''' Adds all registered functions to the processing list
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Sub Init_Functions()
            'Only initialize this listing once, and only once!
            If (m_Functions IsNot Nothing) Then Exit Sub

            'Initialize list
            m_Functions = New SortedList(Of String, IEH_ParserFunction)

            'Scan current assembly for Fuction types and initialize objects
            Dim types() As Type = Assembly.GetCallingAssembly.GetTypes()
            ' Because m_Functions is Shared and filled only once, the first instance decides the
            ' function set for all later instances. GetCallingAssembly names the assembly whose
            ' code called Init_Functions; when the base constructor calls it directly, that is the
            ' assembly holding this class.
            For Each t As Type In types
                'Only concrete types will we want
                If t.IsClass = False Then Continue For
                ' IsClass drops interfaces and this check drops abstract classes, because
                ' Activator.CreateInstance cannot build either kind.
                If t.IsAbstract Then Continue For

                'Only interest us in classes that implement the IEH_ParserFunction
                If GetType(IEH_ParserFunction).IsAssignableFrom(t) Then
                    ' CreateInstance with only a type calls the public parameterless constructor,
                    ' so every concrete IEH_ParserFunction class in the scanned assembly needs
                    ' one, or the scan throws.
                    Dim F As IEH_ParserFunction = Activator.CreateInstance(t)
                    ' Keys are upper-cased with the invariant culture so IsFunction and Calc_Func
                    ' can match any casing. Two classes that report the same Name make
                    ' SortedList.Add throw an ArgumentException during construction.
                    m_Functions.Add(F.Name.ToUpperInvariant, F)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Adds all registered operators to the list
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Sub Init_Operators()
            ' Clearing first keeps a repeat call from adding every operator a second time.
            m_Operators.Clear()

            'Level 1: addition and subtraction
            m_Operators.Add(New EH_ParserOperator("Subtract", "-"c, EH_ParserPrecedence.Level1, EH_OperatorType.Binary, "Negate a number or vector"))
            ' Plus and minus are registered twice: here at Level1 as binary, and again at Level4
            ' as prefix operators. IsOperator tells the two apart only by the precedence level the
            ' caller asks for.
            m_Operators.Add(New EH_ParserOperator("Add", "+"c, EH_ParserPrecedence.Level1, EH_OperatorType.Binary, "Enforce a number of vector"))
            m_Operators.Add(New EH_ParserOperator("Distance", "↔"c, EH_ParserPrecedence.Level1, EH_OperatorType.Binary, "Euclidian distance between two values"))
            m_Operators.Add(New EH_ParserOperator("And", "Λ"c, EH_ParserPrecedence.Level1, EH_OperatorType.Binary, "Boolean conjunction"))
            m_Operators.Add(New EH_ParserOperator("Or", "|"c, EH_ParserPrecedence.Level1, EH_OperatorType.Binary, "Boolean disjunction"))
            m_Operators.Add(New EH_ParserOperator("Xor", "¿"c, EH_ParserPrecedence.Level1, EH_OperatorType.Binary, "Boolean exclusive disjunction"))
            ' Concatenation, equality and the comparisons share Level1 with addition, so they bind
            ' as loosely as plus and fold left to right. 1 + 2 = 3 groups as (1 + 2) = 3, but 3 =
            ' 1 + 2 groups as (3 = 1) + 2.
            m_Operators.Add(New EH_ParserOperator("&", "&"c, EH_ParserPrecedence.Level1, EH_OperatorType.Binary, "Concetanation"))
            m_Operators.Add(New EH_ParserOperator("=", "="c, EH_ParserPrecedence.Level1, EH_OperatorType.Binary, "Test for equality"))
            m_Operators.Add(New EH_ParserOperator("≠", "≠"c, EH_ParserPrecedence.Level1, EH_OperatorType.Binary, "Test for inequality"))
            ' ≈ goes to Op_BinaryNearEquality, which uses fixed tolerances rather than exact
            ' comparison.
            m_Operators.Add(New EH_ParserOperator("≈", "≈"c, EH_ParserPrecedence.Level1, EH_OperatorType.Binary, "Test for near equality"))
            m_Operators.Add(New EH_ParserOperator("<", "<"c, EH_ParserPrecedence.Level1, EH_OperatorType.Binary, "Is smaller than"))
            m_Operators.Add(New EH_ParserOperator(">", ">"c, EH_ParserPrecedence.Level1, EH_OperatorType.Binary, "Is larger than"))
            m_Operators.Add(New EH_ParserOperator("≤", "≤"c, EH_ParserPrecedence.Level1, EH_OperatorType.Binary, "Is smaller than or equal to"))
            m_Operators.Add(New EH_ParserOperator("≥", "≥"c, EH_ParserPrecedence.Level1, EH_OperatorType.Binary, "Is larger than or equal to"))

            'Level 2: multiplication and dot/cross products
            m_Operators.Add(New EH_ParserOperator("Vector angle", "Θ"c, EH_ParserPrecedence.Level2, EH_OperatorType.Binary, "Vector angle"))
            m_Operators.Add(New EH_ParserOperator("Cross product", "┴"c, EH_ParserPrecedence.Level2, EH_OperatorType.Binary, "Vector cross (outer) product"))
            ' * multiplies numbers and scales points, but gives the dot product when both sides
            ' are points; see Op_BinaryMultiplication.
            m_Operators.Add(New EH_ParserOperator("Product", "*"c, EH_ParserPrecedence.Level2, EH_OperatorType.Binary, "Numeric, or dot, product"))
            m_Operators.Add(New EH_ParserOperator("Division", "/"c, EH_ParserPrecedence.Level2, EH_OperatorType.Binary, "Division"))
            ' \ rounds both operands to whole numbers before dividing, and % keeps fractions; see
            ' Op_BinaryIntegerDivision and Op_BinaryModulus.
            m_Operators.Add(New EH_ParserOperator("Integer division", "\"c, EH_ParserPrecedence.Level2, EH_OperatorType.Binary, "Integer division"))
            m_Operators.Add(New EH_ParserOperator("Mod", "%"c, EH_ParserPrecedence.Level2, EH_OperatorType.Binary, "Modulus of a number"))

            'Level 3: exponent and attractors
            m_Operators.Add(New EH_ParserOperator("Exponent", "^"c, EH_ParserPrecedence.Level3, EH_OperatorType.Binary, "Raise a number to an exponent"))
            ' Push and pull both take a point on the left and a plane on the right. Pull goes
            ' through VAR_Plane.ClosestPointTo, and push through VAR_Plane.PointAt.
            m_Operators.Add(New EH_ParserOperator("Push", "↑"c, EH_ParserPrecedence.Level3, EH_OperatorType.Binary, "Transform a vector into world coordinates"))
            m_Operators.Add(New EH_ParserOperator("Pull", "↓"c, EH_ParserPrecedence.Level3, EH_OperatorType.Binary, "Transform a vector into plane coordinates"))

            'Level 5: unary left operators
            m_Operators.Add(New EH_ParserOperator("Factorial", "!"c, EH_ParserPrecedence.Level5, EH_OperatorType.UnaryOnLeft, "Factrial of any non-negative integer"))
            ' These suffix operators follow their operand, and Level5_Prime applies a chain of
            ' them left to right, so 3!² is (3!)² = 36.
            m_Operators.Add(New EH_ParserOperator("Square", "²"c, EH_ParserPrecedence.Level5, EH_OperatorType.UnaryOnLeft, "Square a number or vector"))
            m_Operators.Add(New EH_ParserOperator("Cube", "³"c, EH_ParserPrecedence.Level5, EH_OperatorType.UnaryOnLeft, "Cube a number or vector"))
            ' ° converts degrees to radians, so 180° evaluates to π.
            m_Operators.Add(New EH_ParserOperator("Degree", "°"c, EH_ParserPrecedence.Level5, EH_OperatorType.UnaryOnLeft, "Define an angle in degrees"))
            ' α, β and γ give a number for a point but a whole axis, as a point, for a plane; ο
            ' only accepts planes.
            m_Operators.Add(New EH_ParserOperator("XComponent", "α"c, EH_ParserPrecedence.Level5, EH_OperatorType.UnaryOnLeft, "Extract the x-component of a vector or plane"))
            m_Operators.Add(New EH_ParserOperator("YComponent", "β"c, EH_ParserPrecedence.Level5, EH_OperatorType.UnaryOnLeft, "Extract the y-component of a vector or plane"))
            m_Operators.Add(New EH_ParserOperator("ZComponent", "γ"c, EH_ParserPrecedence.Level5, EH_OperatorType.UnaryOnLeft, "Extract the z-component of a vector or plane"))
            m_Operators.Add(New EH_ParserOperator("OComponent", "ο"c, EH_ParserPrecedence.Level5, EH_OperatorType.UnaryOnLeft, "Extract the origin of a  plane"))

            'Level 4: unary right operators
            m_Operators.Add(New EH_ParserOperator("Negative", "-"c, EH_ParserPrecedence.Level4, EH_OperatorType.UnaryOnRight, "Negate a number or vector"))
            ' Level4_Prime applies at most one prefix operator and then calls Level5, so the
            ' operand of a prefix minus includes any suffixes after it: -3² is -(3²) = -9. Two
            ' prefixes in a row, as in --3, do not parse.
            m_Operators.Add(New EH_ParserOperator("Positive", "+"c, EH_ParserPrecedence.Level4, EH_OperatorType.UnaryOnRight, "Enforce a number or vector"))
            ' ¬ takes the same single prefix slot as the signs, so ¬true goes through Op_UnaryNOT.
            m_Operators.Add(New EH_ParserOperator("Not", "¬"c, EH_ParserPrecedence.Level4, EH_OperatorType.UnaryOnRight, "Invert a boolean value"))

            'Level 5: Unknown operators require the highest precedence
            m_Operators.Add(New EH_ParserOperator("(", "("c, EH_ParserPrecedence.Level5, EH_OperatorType.UnaryOnRight, "Precedence block marker"))
            ' Both parentheses are registered so Init_OperatorLUT puts them into the lexer's
            ' lookup string. Level6 and arguments match them by token text. Because ) is a Level5
            ' operator, Level5_Prime checks for it before its IsOperator lookup so it is never
            ' evaluated as a suffix.
            m_Operators.Add(New EH_ParserOperator(")", ")"c, EH_ParserPrecedence.Level5, EH_OperatorType.UnaryOnLeft, "Precedence block marker"))

            'Sort all operators based on their precedence
            m_Operators.Sort()

        End Sub

        ''' <summary>
        ''' Builds the string that the lexer searches with IndexOf, where a character's position
        ''' decides its column. SolveSymbols adds 3: tab gives 3, space 4 and dot 5. ( at position
        ''' 3, ) at 4 and every later operator give 6 or more, which are folded into column 7.
        ''' </summary>
        Protected Overridable Sub Init_OperatorLUT()
            ' The first five characters are fixed, so their positions, and with them their
            ' columns, never depend on the contents of the operator list.
            m_OperatorLUT = vbTab & " " & ".()"

            For Each O As EH_ParserOperator In m_Operators
                ' Symbols shared by two operators, such as + and -, and the parentheses already
                ' present in the fixed prefix, are added only once.
                If Not m_OperatorLUT.Contains(O.m_Symbol) Then
                    m_OperatorLUT += O.m_Symbol
                End If
            Next

        End Sub

        ''' <summary>
        ''' Each input gets translated into an output column
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Sub Init_FSMachine()
            ' New Byte(6, 6) gives indices 0 to 6 in both dimensions, a 7 by 7 table. SolveSymbols
            ' reads it as m_State(state - 1, column - 1), so lexer states and input columns both
            ' run from 1 to 7.
            m_State = New Byte(6, 6) {}

            ' Each row holds, for one current state, the next state for each of the seven input
            ' columns. The Select Case in SolveSymbols decides which resulting states emit a
            ' token.
            m_State(0, 0) = 2
            m_State(0, 1) = 4
            m_State(0, 2) = 1
            m_State(0, 3) = 1
            m_State(0, 4) = 4
            m_State(0, 5) = 6
            m_State(0, 6) = 7

            m_State(1, 0) = 2
            m_State(1, 1) = 3
            m_State(1, 2) = 3
            m_State(1, 3) = 3
            m_State(1, 4) = 3
            m_State(1, 5) = 3
            m_State(1, 6) = 3

            m_State(2, 0) = 1
            m_State(2, 1) = 1
            m_State(2, 2) = 1
            m_State(2, 3) = 1
            m_State(2, 4) = 1
            m_State(2, 5) = 1
            m_State(2, 6) = 1

            m_State(3, 0) = 2
            m_State(3, 1) = 4
            m_State(3, 2) = 5
            m_State(3, 3) = 5
            m_State(3, 4) = 4
            m_State(3, 5) = 5
            m_State(3, 6) = 5

            m_State(4, 0) = 1
            m_State(4, 1) = 1
            m_State(4, 2) = 1
            m_State(4, 3) = 1
            m_State(4, 4) = 1
            m_State(4, 5) = 1
            m_State(4, 6) = 1

            m_State(5, 0) = 1
            m_State(5, 1) = 1
            m_State(5, 2) = 1
            m_State(5, 3) = 1
            m_State(5, 4) = 1
            m_State(5, 5) = 1
            m_State(5, 6) = 1

            m_State(6, 0) = 1
            m_State(6, 1) = 1
            m_State(6, 2) = 1
            m_State(6, 3) = 1
            m_State(6, 4) = 1
            m_State(6, 5) = 1
            m_State(6, 6) = 1

        End Sub

        ''' <summary>
        ''' Shows every function from the Shared list in a modal viewer, so all instances show the
        ''' same set. ShowDialog blocks until the viewer closes, after which it is disposed.
        ''' </summary>
        Public Sub DisplayFunctionList(Optional ByVal wnd As System.Windows.Forms.IWin32Window = Nothing)
            ' With no owner passed, the Rhino main window becomes the dialog's owner.
            If (wnd Is Nothing) Then wnd = RMA.Rhino.RhUtil.RhinoApp().MainWnd()

            Dim FW As New EH_ParserFunctionViewer
            For Each F As IEH_ParserFunction In m_Functions.Values
                FW.RegisterFunction(F)
            Next
            EH_FormPlacementUtil.CenterFormOnScreen(FW, True)
            FW.ShowDialog(wnd)
            FW.Dispose()

        End Sub

        '\ End Construction & initialization
        '------------------------------------------------------------------------------------------------------------------
        '\ Symbol querying, deconstruction, lexing and solving.

#Region "Symbol parameter querying"

        ''' <summary>
        ''' Char.IsDigit accepts any Unicode decimal digit, not only 0 to 9.
        ''' </summary>
        Protected Shared Function IsDigit(ByVal C As Char) As Boolean
            Return Char.IsDigit(C)
        End Function

        ''' <summary>
        ''' Characters that may continue a numeral once one has started. The signs and exponent
        ''' letters are included so that 1e-5 and 2E+3 can stay single tokens;
        ''' SolveNumberContinuation then decides whether a sign really belongs to the number.
        ''' </summary>
        Protected Shared Function IsNumeric(ByVal C As Char) As Boolean
            If (C = "."c) Then Return True
            If (C = "-"c) Then Return True
            If (C = "+"c) Then Return True
            If (C = "e"c) Then Return True
            If (C = "E"c) Then Return True

            Return IsDigit(C)
        End Function

        Protected Shared Function IsAlpha(ByVal C As Char) As Boolean
            ' Only the 26 ASCII letters count, compared after upper-casing, so accented and Greek
            ' letters are not name characters. Greek letters such as α are operator symbols here.
            Static AllLetters As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"

            Return (AllLetters.IndexOf(Char.ToUpperInvariant(C)) >= 0)
        End Function

        ''' <summary>
        ''' Names must start with a letter; digits and underscores may follow, as checked by
        ''' IsValidNameChar.
        ''' </summary>
        Protected Shared Function IsValidNameStartChar(ByVal C As Char) As Boolean
            Return IsAlpha(C)
        End Function

        ''' <summary>
        ''' Used both to validate variable names and by the lexer, where a character missing from
        ''' the operator lookup string joins a name if this function or IsValidConstChar accepts it.
        ''' </summary>
        Protected Shared Function IsValidNameChar(ByVal C As Char) As Boolean
            If ("_"c = C) Then Return True
            If (IsAlpha(C)) Then Return True
            Return IsDigit(C)
        End Function

        Protected Shared Function IsValidConstChar(ByVal C As Char) As Boolean
            ' Single characters that Resolve_Variable turns into constants. The lexer treats them
            ' as name characters, so each one forms an identifier token.
            Static ValidChars As String = "πφ¼½¾⅓⅔∞"
            Return ValidChars.IndexOf(C) >= 0
        End Function

        ''' <summary>
        ''' Checks a name against the identifier rules: x_1 passes, while 1x and _x fail on their
        ''' first character. AddVariable does not call this check.
        ''' </summary>
        Public Shared Function IsValidVariableName(ByVal iName As String) As Boolean
            If iName Is Nothing Then Return False
            If iName.Length = 0 Then Return False
            If Not IsValidNameStartChar(iName.Chars(0)) Then Return False

            ' Starts at 1 because index 0 was already checked by the stricter start rule.
            For i As Integer = 1 To iName.Length - 1
                If Not IsValidNameChar(iName.Chars(i)) Then Return False
            Next

            Return True
        End Function

#End Region

        '------------------------------------------------------------------------------------------------------------------
#Region "Variables and Constants manager"

        ''' <summary>
        ''' Names are lower-cased with the current culture, which matches the ToLower lookup in
        ''' Resolve_Variable. Dictionary.Add throws ArgumentException if the lower-cased name
        ''' exists, so adding X after x fails. A name equal to a built-in constant, such as pi or
        ''' true, is stored but never returned, because Resolve_Variable checks constants first.
        ''' </summary>
        Public Sub AddVariable(ByVal iName As String, ByVal iValue As Boolean)
            Me.m_Variables.Add(iName.ToLower, New VAR_Boolean(iValue))
        End Sub

        ''' <summary>
        ''' Int32 values become VAR_Integer, whereas numeric literals written in the expression
        ''' always become VAR_Double (see Level6).
        ''' </summary>
        Public Sub AddVariable(ByVal iName As String, ByVal iValue As Int32)
            Me.m_Variables.Add(iName.ToLower, New VAR_Integer(iValue))
        End Sub

        Public Sub AddVariable(ByVal iName As String, ByVal iValue As Double)
            Me.m_Variables.Add(iName.ToLower, New VAR_Double(iValue))
        End Sub

        Public Sub AddVariable(ByVal iName As String, ByVal iValue As String)
            Me.m_Variables.Add(iName.ToLower, New VAR_String(iValue))
        End Sub

        ''' <summary>
        ''' Vectors and points both become VAR_Point holding the same three coordinates, so later
        ''' code cannot tell them apart.
        ''' </summary>
        Public Sub AddVariable(ByVal iName As String, ByVal iValue As RMA.OpenNURBS.IOn3dVector)
            Me.m_Variables.Add(iName.ToLower, New VAR_Point(iValue.x, iValue.y, iValue.z))
        End Sub

        Public Sub AddVariable(ByVal iName As String, ByVal iValue As RMA.OpenNURBS.IOn3dPoint)
            Me.m_Variables.Add(iName.ToLower, New VAR_Point(iValue.x, iValue.y, iValue.z))
        End Sub

        Public Sub AddVariable(ByVal iName As String, ByVal iValue As RMA.OpenNURBS.IOnPlane)
            Me.m_Variables.Add(iName.ToLower, New VAR_Plane(iValue))
        End Sub

        ''' <summary>
        ''' Stores the given variant object under the lower-cased name, and Resolve_Variable returns
        ''' that same object when the name is looked up.
        ''' </summary>
        Public Sub AddVariable(ByVal iName As String, ByVal iValue As IEH_ParserVariant)
            Me.m_Variables.Add(iName.ToLower, iValue)
        End Sub

        ''' <summary>
        ''' Returns the live dictionary, so callers can add, remove or replace entries. Keys added
        ''' this way skip the lower-casing done by AddVariable, and a key with capitals is never
        ''' found by Resolve_Variable.
        ''' </summary>
        Public ReadOnly Property Variables() As Dictionary(Of String, IEH_ParserVariant)
            Get
                Return Me.m_Variables
            End Get
        End Property

#End Region
        '------------------------------------------------------------------------------------------------------------------
#Region "Function list accessor"

        ''' <summary>
        ''' Exposes the Shared list itself, so a change made through it affects every parser
        ''' instance.
        ''' </summary>
        Public ReadOnly Property Functions() As SortedList(Of String, IEH_ParserFunction)
            Get
                Return m_Functions
            End Get
        End Property

#End Region
        '------------------------------------------------------------------------------------------------------------------
#Region "Traditional parser calls"

        ''' <summary>
        ''' When False, Evaluate catches every exception and returns VAR_Null. CacheSymbols and the
        ''' lexer still throw either way, including inside Evaluate(String).
        ''' </summary>
        Public Property ThrowExceptions() As Boolean
            Get
                Return m_ThrowExceptions
            End Get
            Set(ByVal value As Boolean)
                m_ThrowExceptions = value
            End Set
        End Property

        ''' <summary>
        ''' Lexes the expression into m_Symbols, replacing the previous queue. SolveSymbols assigns
        ''' the new queue before scanning, so when a helper throws partway through, m_Symbols keeps
        ''' the tokens built up to that point.
        ''' </summary>
        Public Overloads Function CacheSymbols(ByVal Expression As String) As Boolean
            If (SolveSymbols(Expression, m_Symbols) = False) Then
                m_Symbols = Nothing
                Throw New EH_SyntaxException("Expression syntax could not be parsed, unknown error")
            End If
        End Function

        ''' <summary>
        ''' Returns a copy so the caller can dequeue without using up the cache. An empty queue
        ''' yields Nothing, the same as a missing one.
        ''' </summary>
        Public Overloads Function CachedSymbols() As Queue(Of EH_ParserSymbol)
            If (m_Symbols Is Nothing) Then Return Nothing
            If (m_Symbols.Count = 0) Then Return Nothing

            Return New Queue(Of EH_ParserSymbol)(m_Symbols)
        End Function

        ''' <summary>
        ''' Repeated calls reuse the same cached tokens, and identifiers are resolved during
        ''' evaluation. Changing a variable between calls therefore gives a new result without
        ''' lexing again.
        ''' </summary>
        Public Overloads Function Evaluate() As IEH_ParserVariant
            Return Evaluate(m_Symbols)
        End Function

        Public Overloads Function Evaluate(ByVal qHint As Queue(Of EH_ParserSymbol)) As IEH_ParserVariant
            ' With throwing enabled the exception passes straight through. Otherwise any failure,
            ' including a Nothing queue, returns VAR_Null.
            If (m_ThrowExceptions) Then Return Evaluate_Internal(qHint)

            Try
                Return Evaluate_Internal(qHint)
            Catch ex As Exception
                Return New VAR_Null
            End Try
        End Function

        Private Function Evaluate_Internal(ByVal qHint As Queue(Of EH_ParserSymbol)) As IEH_ParserVariant
            ' Works on a copy because the Level functions dequeue as they parse; the caller's
            ' queue, often m_Symbols, stays intact for the next evaluation.
            Dim qTmp As New Queue(Of EH_ParserSymbol)(qHint)
            Dim vRes As IEH_ParserVariant = Level0(qTmp)

            ' Parsing stops at the first token that no level can use, so leftover tokens mean the
            ' tail was never read. For "1 2", Level0 returns 1 and the token 2 is left over,
            ' giving the message {2}.
            If (qTmp.Count > 0) Then
                Dim ts As String = "{"
                ' VB evaluates the loop bound once at the start, so dequeuing inside the loop does
                ' not shorten it.
                For k As Int32 = 1 To qTmp.Count
                    ts += String.Format("{0}, ", qTmp.Dequeue.m_Token)
                Next
                ' TrimEnd removes the comma and space written after the last item.
                ts = ts.TrimEnd(", ".ToCharArray)
                ts += "}"
                Throw New EH_SyntaxException("A number of tokens could not be evaluated: " & ts)
            End If

            Return vRes
        End Function

        ''' <summary>
        ''' Lexes and evaluates in one call and leaves the tokens cached, so a later Evaluate() with
        ''' no argument reuses them.
        ''' </summary>
        Public Overloads Function Evaluate(ByVal Expression As String) As IEH_ParserVariant
            CacheSymbols(Expression)
            Return Evaluate()
        End Function
#End Region

#End Region

#Region "Lexer: Stage 1"

        ''' <summary>
        ''' Characters that the lexer recognises by their position; built by Init_OperatorLUT.
        ''' </summary>
        Protected m_OperatorLUT As String
        ''' <summary>
        ''' Built by Init_FSMachine and only read in SolveSymbols, so it stays the same from one
        ''' expression to the next.
        ''' </summary>
        Protected m_State(,) As Byte

        ''' <summary>
        ''' Mutable cursor that SolveSymbols passes to its four helpers. Because it is a class, each
        ''' helper's ByVal parameter still refers to the same object, so changes to the index, start
        ''' and flags made there are seen by the main loop.
        ''' </summary>
        Protected Class EH_SymbolRange

            ''' <summary>The start of the symbol range</summary>
            Public m_start As Int32
            ''' <summary>The index into the to-be-solved expression</summary>
            Public m_index As Int32
            ''' <summary>literal boolean value</summary>
            Public b_literal As Boolean
            ''' <summary>numeric boolean value</summary>
            Public b_numeric As Boolean
            ''' <summary>baseradix boolean value</summary>
            Public b_isbaseradix As Boolean
            ''' <summary>ispowerradix boolean value</summary>
            Public b_ispowerradix As Boolean
            ''' <summary>isscientific boolean value</summary>
            Public b_isscientific As Boolean
            ''' <summary>Which state the lexer is at when solving the formula string</summary>
            Public m_LexState As Int32
            ''' <summary>The current column</summary>
            Public m_Column As Int32

            Public Sub New()
                Me.m_start = 0
                Me.m_index = 0
                Me.b_literal = False
                Me.b_numeric = False
                Me.b_isbaseradix = False
                Me.b_ispowerradix = False
                Me.b_isscientific = False
                Me.m_LexState = 1 'Once you enter this object, the state is 1
                Me.m_Column = 1 'The first column is reserved for whitespaces and code start
            End Sub

        End Class

        ''' <summary>
        ''' SolveSymbols reacts to each helper's result. Continue lets it try the next helper,
        ''' ContinueDo restarts the loop at the index the helper left, and JumpToTokenizer skips
        ''' straight to the state-transition step.
        ''' </summary>
        Protected Enum EH_SolverContinuation
            [Continue]
            ContinueDo
            JumpToTokenizer
            Abort
        End Enum

        ''' <summary>
        ''' Scans the expression once, left to right. Each character goes first through the literal
        ''' and number helpers, which handle quoted text and numerals themselves. Only characters
        ''' they pass on reach the column lookup and the state table, which produce identifier,
        ''' keyword, numeric, punctuation and operator tokens.
        ''' </summary>
        Protected Function SolveSymbols(ByVal Expression As String, ByRef Symbols As Queue(Of EH_ParserSymbol)) As Boolean
            Symbols = New Queue(Of EH_ParserSymbol)
            ' The appended space gives every expression a final character that ends any open
            ' token, so a trailing name such as abc is emitted on reaching it.
            ' SolveStringContinuation also depends on it when it looks one character past a
            ' closing quote.
            Expression += " "

            Dim tChar As Char
            Dim Sd As New EH_SymbolRange

            '----------------------------------------------------------------------------------------------------------
            '\ Loop control:
            Dim m_CoT As EH_SolverContinuation = EH_SolverContinuation.Continue

            ' The loop ends at the end of the text even if a token is still open. The appended
            ' space normally closes a number, but an unterminated quote takes the rest of the text
            ' and no literal token is emitted.
            Do While (Sd.m_index < Expression.Length())
                tChar = Expression.Chars(Sd.m_index)

                '..................................................................................................
                'First check if we're continueing strings
                m_CoT = SolveStringContinuation(Expression, Sd, Symbols)
                ' The continuation checks come first. Inside a literal, a digit or operator is
                ' therefore taken as text, and inside a number, a dot or e is read as part of the
                ' numeral rather than starting a new token.
                If (m_CoT = EH_SolverContinuation.ContinueDo) Then
                    Continue Do
                ElseIf (m_CoT = EH_SolverContinuation.JumpToTokenizer) Then
                    GoTo DeclareTokenStart
                End If

                '..................................................................................................
                'Then check if we're continueing numerics
                m_CoT = SolveNumberContinuation(Expression, Sd, Symbols)
                If (m_CoT = EH_SolverContinuation.ContinueDo) Then
                    Continue Do
                ElseIf (m_CoT = EH_SolverContinuation.JumpToTokenizer) Then
                    GoTo DeclareTokenStart
                End If

                '..................................................................................................
                'Then check if we're starting or ending a constant string
                m_CoT = SolveStringBeginnings(Expression, Sd, Symbols)
                ' String and number beginnings each return Continue at once while either kind of
                ' token is open, so they only act between tokens.
                If (m_CoT = EH_SolverContinuation.ContinueDo) Then
                    Continue Do
                ElseIf (m_CoT = EH_SolverContinuation.JumpToTokenizer) Then
                    GoTo DeclareTokenStart
                End If

                '..................................................................................................
                'Then check if we're starting or ending a constant numeral
                m_CoT = SolveNumberBeginnings(Expression, Sd, Symbols)
                If (m_CoT = EH_SolverContinuation.ContinueDo) Then
                    Continue Do
                ElseIf (m_CoT = EH_SolverContinuation.JumpToTokenizer) Then
                    GoTo DeclareTokenStart
                End If

                '..................................................................................................
                'Check the current symbol to determine what column to enter

                Sd.m_Column = m_OperatorLUT.IndexOf(tChar) + 3

                ' IndexOf returns -1 for characters not in the lookup string, giving column 2,
                ' which is then split into name characters (1) and others (6). For example, x and
                ' π both become 1 and a comma becomes 6. A digit only reaches this point after a
                ' name character, as in x1, and becomes 1.
                Select Case Sd.m_Column
                    Case 2 'Valid name char
                        If IsValidNameChar(tChar) OrElse IsValidConstChar(tChar) Then
                            Sd.m_Column = 1
                        Else
                            Sd.m_Column = 6
                        End If

                    Case Is > 5 'Unknown operator
                        Sd.m_Column = 7

                End Select
' A helper that returns JumpToTokenizer arrives here without the column lookup above, so it must
' set Sd.m_Column itself. Otherwise the previous character's column is used again.
DeclareTokenStart:
                '..................................................................................................
                'Next state
                Sd.m_LexState = m_State(Sd.m_LexState - 1, Sd.m_Column - 1)

                '==================================================================================================
                'I need to find a better way of doing this, but enums seem to go too well with gotos.
                Select Case Sd.m_LexState
                    ' States 3 and 5 end a token one character late. The text from m_start up to,
                    ' but not including, the current character is emitted. m_index is then stepped
                    ' back so the increment below lands on the same character, which is lexed
                    ' again from state 1.
                    Case 3 'Declare an identifier token
                        Dim T As New EH_ParserSymbol
                        T.m_Token = Expression.Substring(Sd.m_start, Sd.m_index - Sd.m_start)
                        ' A name that matches a registered function, in any casing, becomes a
                        ' Keyword, which Level6 treats as a call and which must be followed by a
                        ' parenthesised argument list. Every other name is an Identifier. A
                        ' variable that shares a function's name can therefore never be read.
                        If Me.IsFunction(T.m_Token) Then
                            T.m_Class = EH_ParserTokenClass.Keyword
                        Else
                            T.m_Class = EH_ParserTokenClass.Identifier
                        End If
                        Symbols.Enqueue(T)
                        Sd.m_LexState = 1
                        Sd.m_index -= 1

                    ' Same shape as state 3, but always Numeric; Level6 later hands the text to
                    ' Double.Parse.
                    Case 5
                        Dim T As New EH_ParserSymbol
                        T.m_Token = Expression.Substring(Sd.m_start, Sd.m_index - Sd.m_start)
                        T.m_Class = EH_ParserTokenClass.Numeric
                        Symbols.Enqueue(T)
                        Sd.m_LexState = 1
                        Sd.m_index -= 1

                    ' Unlike states 3 and 5, this includes the current character (length plus one)
                    ' and does not step back, so the character is used up. When the lexer was
                    ' idle, m_start is that character, so the result is a one-character token such
                    ' as a comma, which arguments() uses to separate values.
                    Case 6
                        Dim T As New EH_ParserSymbol
                        T.m_Token = Expression.Substring(Sd.m_start, Sd.m_index - Sd.m_start + 1)
                        T.m_Class = EH_ParserTokenClass.Punctuation
                        Symbols.Enqueue(T)
                        Sd.m_LexState = 1

                    ' Always takes exactly one character from m_start, so every operator is a
                    ' single character. Writing <= gives the tokens < and =, which does not parse;
                    ' ≤ has to be used. ( and ) also come out here as Operator-class tokens.
                    Case 7
                        Dim T As New EH_ParserSymbol
                        T.m_Token = Expression.Substring(Sd.m_start, 1)
                        T.m_Class = EH_ParserTokenClass.Operator
                        Symbols.Enqueue(T)
                        Sd.m_LexState = 1

                End Select

                '..................................................................................................
                'So go to the next symbol
                Sd.m_index += 1

                ' While a multi-character token is open, the state is not 1 and m_start stays
                ' where it is, so the token grows. Whenever the lexer is idle, the start follows
                ' the index, which also drops whitespace.
                If Sd.m_LexState = 1 Then
                    Sd.m_start = Sd.m_index
                End If

            Loop

            ' Reaching the end returns True. The number helper reports malformed numerals by
            ' throwing instead.
            Return True
        End Function

        ''' <summary>
        ''' Acts only inside a literal. Any character other than a quote, including digits and
        ''' operator symbols, is taken as text by moving the index one step.
        ''' </summary>
        Protected Function SolveStringContinuation(ByRef Expression As String, ByVal Range As EH_SymbolRange, ByVal Symbols As Queue(Of EH_ParserSymbol)) As EH_SolverContinuation
            If (Not Range.b_literal) Then Return EH_SolverContinuation.Continue
            Dim tChar As Char = Expression.Chars(Range.m_index)
            ' A quote inside a literal is either the first half of an escaped pair or the closing
            ' quote.
            If (tChar = """"c) Then
                ' Looking at m_index + 1 stays in range because the appended space means a quote
                ' is never the last character.
                Dim nChar As Char = Expression.Chars(Range.m_index + 1)
                If (nChar = """"c) Then
                    ' Skips both quotes so the second one is not taken as the closing quote. The
                    ' pair is turned back into one quote when the token is built.
                    Range.m_index += 2
                    Return EH_SolverContinuation.ContinueDo
                End If

                Dim T As New EH_ParserSymbol
                ' m_start points at the opening quote, so the text starts at m_start + 1 and stops
                ' before the closing quote. For "ab" opening at 0 and closing at 3, Substring(1,
                ' 2) gives ab.
                T.m_Token = Expression.Substring(Range.m_start + 1, Range.m_index - Range.m_start - 1)
                ' Collapses each doubled quote, so the text a""b inside quotes yields a"b.
                T.m_Token = T.m_Token.Replace("""""", """")
                T.m_Class = EH_ParserTokenClass.Literal

                Symbols.Enqueue(T)
                Range.b_literal = False
                ' Steps past the closing quote and restarts there, so a character right after the
                ' literal begins a new token.
                Range.m_index += 1
                Range.m_start = Range.m_index
                Return EH_SolverContinuation.ContinueDo
            End If

            Range.m_index += 1
            Return EH_SolverContinuation.ContinueDo
        End Function

        ''' <summary>
        ''' Acts only while a numeral is open, deciding for each character whether it extends the
        ''' number, ends it or is malformed.
        ''' </summary>
        Protected Function SolveNumberContinuation(ByRef Expression As String, ByVal Range As EH_SymbolRange, ByVal Symbols As Queue(Of EH_ParserSymbol)) As EH_SolverContinuation
            If (Not Range.b_numeric) Then Return EH_SolverContinuation.Continue
            Dim tChar As Char = Expression.Chars(Range.m_index)

            ' A character outside IsNumeric ends the number without being used. ContinueDo returns
            ' with m_index unchanged, so on the next pass that same character, for example the )
            ' after 12, is lexed again between tokens.
            If (Not IsNumeric(tChar)) Then
                Dim T As New EH_ParserSymbol
                T.m_Token = Expression.Substring(Range.m_start, Range.m_index - Range.m_start)
                T.m_Class = EH_ParserTokenClass.Numeric

                Symbols.Enqueue(T)
                Range.b_numeric = False
                Range.b_isbaseradix = False
                Range.b_ispowerradix = False
                Range.b_isscientific = False
                Range.m_start = Range.m_index
                Return EH_SolverContinuation.ContinueDo
            End If

            If IsDigit(tChar) Then
                Range.m_index += 1
                Return EH_SolverContinuation.ContinueDo
            End If

            ' The first dot marks the decimal point. A second dot is only let through after an
            ' exponent letter has been seen, so 1.2.3 throws at the second dot, while 1.5e2.5
            ' keeps going.
            If (tChar = "."c) Then
                If Not Range.b_isbaseradix Then
                    Range.b_isbaseradix = True
                    Range.m_index += 1
                    Return EH_SolverContinuation.ContinueDo
                Else
                    If (Range.b_isscientific) Then
                        Range.b_ispowerradix = True
                        Range.m_index += 1
                        Return EH_SolverContinuation.ContinueDo
                    End If

                    Throw New EH_SyntaxException("Invalid numeric syntax encountered: " & Expression.Substring(Range.m_start, Range.m_index - Range.m_start))
                End If
            End If

            If (tChar = "e"c OrElse tChar = "E"c) Then
                ' Only one exponent letter is allowed, so 1e2e3 throws at the second e.
                If Not Range.b_isscientific Then
                    Range.b_isscientific = True
                    Range.m_index += 1
                    Return EH_SolverContinuation.ContinueDo
                Else
                    Throw New EH_SyntaxException("Invalid numeric syntax encountered: " & Expression.Substring(Range.m_start, Range.m_index - Range.m_start))
                End If
            End If

            'This character needs to be resolved
            Dim pChar As Char = Expression.Chars(Range.m_index - 1)
            ' Reached only for + or -, the two IsNumeric characters not handled above. When the
            ' sign does not follow an exponent letter, it ends the number and is lexed next as an
            ' operator, so 2-3 becomes the tokens 2, - and 3.
            If (pChar = "e"c OrElse pChar = "E"c) Then
                'A sign directly after the exponent marker belongs to the number
                Range.m_index += 1
                Return EH_SolverContinuation.ContinueDo
            Else
                Dim T As New EH_ParserSymbol
                T.m_Token = Expression.Substring(Range.m_start, Range.m_index - Range.m_start)
                T.m_Class = EH_ParserTokenClass.Numeric

                Symbols.Enqueue(T)
                Range.b_numeric = False
                Range.b_isbaseradix = False
                Range.b_ispowerradix = False
                Range.b_isscientific = False
                Range.m_start = Range.m_index
                Return EH_SolverContinuation.ContinueDo
            End If
        End Function

        ''' <summary>
        ''' Opens a literal at a quote found between tokens. m_start is moved onto the quote, which
        ''' SolveStringContinuation skips when it cuts out the text.
        ''' </summary>
        Protected Function SolveStringBeginnings(ByRef Expression As String, ByVal Range As EH_SymbolRange, ByVal Symbols As Queue(Of EH_ParserSymbol)) As EH_SolverContinuation
            If (Range.b_literal) Then Return EH_SolverContinuation.Continue
            If (Range.b_numeric) Then Return EH_SolverContinuation.Continue

            Dim tChar As Char = Expression.Chars(Range.m_index)
            If (tChar = """"c) Then
                If (Range.m_index > Range.m_start) Then
                End If
                Range.m_start = Range.m_index
                Range.m_index += 1
                Range.b_literal = True
                Return EH_SolverContinuation.ContinueDo
            End If

            Return EH_SolverContinuation.Continue
        End Function

        ''' <summary>
        ''' Starts a numeral at a digit or a leading dot, so .5 lexes as a number. The check on the
        ''' previous character keeps digits inside names, as in x1, part of the identifier.
        ''' </summary>
        Protected Function SolveNumberBeginnings(ByRef Expression As String, ByVal Range As EH_SymbolRange, ByVal Symbols As Queue(Of EH_ParserSymbol)) As EH_SolverContinuation
            If (Range.b_literal) Then Return EH_SolverContinuation.Continue
            If (Range.b_numeric) Then Return EH_SolverContinuation.Continue

            Dim tChar As Char = Expression.Chars(Range.m_index)
            If (tChar = "."c OrElse IsDigit(tChar)) Then
                Dim pChar As Char
                ' At index 0 there is no previous character, so a leading digit or dot always
                ' starts a number.
                If (Range.m_index > 0) Then
                    pChar = Expression.Chars(Range.m_index - 1)
                    'We'll only be looking for constant terms /after/ a numeral context
                    If IsValidNameChar(pChar) Then Return EH_SolverContinuation.Continue
                End If

                If (Range.m_index > Range.m_start) Then
                End If

                Range.m_start = Range.m_index
                Range.m_index += 1
                Range.b_numeric = True
                ' A leading dot already counts as the decimal point, so .5.5 throws at its second
                ' dot.
                Range.b_isbaseradix = tChar = "."c
                Range.b_ispowerradix = False
                Range.b_isscientific = False
                Return EH_SolverContinuation.ContinueDo
            End If

            Return EH_SolverContinuation.Continue
        End Function

        ''' <summary>
        ''' Built-in names are matched after invariant lower-casing and always take precedence over
        ''' user variables of the same name. Only when none matches is the variable dictionary
        ''' checked, with current-culture lower-casing to match AddVariable. PI, Pi and π all give
        ''' Math.PI.
        ''' </summary>
        Protected Function Resolve_Variable(ByVal token As String) As IEH_ParserVariant
            Dim Tok As String = token.ToLowerInvariant
            ' The lone name e is Euler's number. An e written directly after digits never reaches
            ' here, because the number lexer takes it as an exponent letter.
            If Tok = "e" Then
                Return New VAR_Double(Math.E)
            ElseIf (Tok = "pi" OrElse Tok = "π") Then
                Return New VAR_Double(Math.PI)
            ElseIf (Tok = "phi" OrElse Tok = "φ") Then
                ' The golden ratio, (1 + √5) / 2, about 1.618.
                Return New VAR_Double(0.5 * (1 + Math.Sqrt(5)))
            ElseIf Tok = "nan" Then
                Return New VAR_Double(Double.NaN)
            ElseIf Tok = "inf" OrElse Tok = "infinity" OrElse Tok = "∞" Then
                Return New VAR_Double(Double.PositiveInfinity)
            ElseIf Tok = "eps" OrElse Tok = "epsilon" Then
                ' Double.Epsilon is the smallest positive double, about 4.9E-324, not the machine
                ' epsilon of about 2.2E-16.
                Return New VAR_Double(Double.Epsilon)
            ElseIf Tok = "¼" Then
                ' VB's / always divides in floating point, so 1 / 4 is 0.25 rather than integer
                ' zero.
                Return New VAR_Double(1 / 4)
            ElseIf Tok = "½" Then
                Return New VAR_Double(1 / 2)
            ElseIf Tok = "¾" Then
                Return New VAR_Double(3 / 4)
            ElseIf Tok = "⅓" Then
                Return New VAR_Double(1 / 3)
            ElseIf Tok = "⅔" Then
                Return New VAR_Double(2 / 3)
            ElseIf Tok = "true" Then
                Return New VAR_Boolean(True)
            ElseIf Tok = "false" Then
                Return New VAR_Boolean(False)
            ElseIf Tok = "unitx" Then
                ' Unit vectors come back as VAR_Point, the one type the parser uses for both
                ' points and vectors.
                Return New VAR_Point(1.0, 0.0, 0.0)
            ElseIf Tok = "unity" Then
                Return New VAR_Point(0.0, 1.0, 0.0)
            ElseIf Tok = "unitz" Then
                Return New VAR_Point(0.0, 0.0, 1.0)
            ElseIf Tok = "worldxy" Then
                ' Each world plane is built from an origin and two axes: worldxz uses X and Z, and
                ' worldyz uses Y and Z.
                Return New VAR_Plane(New OnPlane(New On3dPoint(0.0, 0.0, 0.0), New On3dVector(1.0, 0.0, 0.0), New On3dVector(0.0, 1.0, 0.0)))
            ElseIf Tok = "worldxz" Then
                Return New VAR_Plane(New OnPlane(New On3dPoint(0.0, 0.0, 0.0), New On3dVector(1.0, 0.0, 0.0), New On3dVector(0.0, 0.0, 1.0)))
            ElseIf Tok = "worldyz" Then
                Return New VAR_Plane(New OnPlane(New On3dPoint(0.0, 0.0, 0.0), New On3dVector(0.0, 1.0, 0.0), New On3dVector(0.0, 0.0, 1.0)))
            Else

                ' User variables are looked up with ToLower, the same casing AddVariable stores
                ' them under.
                If (Me.m_Variables.ContainsKey(token.ToLower)) Then
                    Return Me.m_Variables(token.ToLower)
                End If

                ' Any other name throws, including a misspelt constant. With ThrowExceptions off,
                ' Evaluate turns this into VAR_Null.
                Throw New EH_SyntaxException("Unknown variable encountered: " & token)
            End If
        End Function

#End Region
#Region "Lexer: Stage 2"

        ''' <summary>
        ''' Defaults to True, so evaluation errors propagate unless the Boolean constructor or the
        ''' ThrowExceptions property turns them off.
        ''' </summary>
        Protected m_ThrowExceptions As Boolean = True

        ''' <summary>
        ''' Returns the first operator in the sorted m_Operators list with the given symbol and,
        ''' unless Level is Invalid, the given precedence. The level is what separates binary from
        ''' prefix signs: asking for - at Level1 finds Subtract, and at Level4 finds Negative.
        ''' </summary>
        Protected Function IsOperator(ByVal Token As Char, Optional ByVal Level As EH_ParserPrecedence = EH_ParserPrecedence.Invalid, Optional ByRef [Operator] As EH_ParserOperator = Nothing) As Boolean
            For Each O As EH_ParserOperator In Me.m_Operators
                If (O.m_Symbol <> Token) Then Continue For
                If Level = EH_ParserPrecedence.Invalid OrElse O.m_Precedence = Level Then
                    [Operator] = O
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Applies one operator. Unary operators get their single operand in opLeft, prefix minus
        ''' included, and binary ones get both operands. The first Select handles unary symbols and
        ''' returns, while binary symbols fall through to the right-operand check and the second
        ''' Select.
        ''' </summary>
        Protected Function Eval_Operator(ByVal op As EH_ParserOperator, ByVal opLeft As IEH_ParserVariant, Optional ByVal opRight As IEH_ParserVariant = Nothing) As IEH_ParserVariant
            ' A missing or Null left operand is rejected before dispatch, so the Op_ methods below
            ' receive a non-Null first operand.
            If (opLeft Is Nothing OrElse opLeft.VariantType = EH_VariantType.Null) Then
                Throw New EH_SyntaxException(String.Format("Left hand value of operator {0} is Null", op.m_Symbol))
            End If

            Select Case op.m_Symbol
                Case "+"c
                    ' + and - are handled as unary only when the operator object came from the
                    ' Level4 entries. The Level1 entries fall through to the binary section.
                    If op.m_Precedence = EH_ParserPrecedence.Level4 Then Return Op_UnaryPlus(opLeft)

                Case "-"c
                    If op.m_Precedence = EH_ParserPrecedence.Level4 Then Return Op_UnaryMinus(opLeft)
                    'No need to return any operators here
                    'Unary plus and minus are the only unary left type operators so here

                'Unary right operators

                Case "!"c
                    Return Op_UnaryBang(opLeft)
                Case ChrW(&HB2) '²
                    Return Op_UnarySquare(opLeft)
                Case ChrW(&HB3) '³
                    Return Op_UnaryCube(opLeft)
                Case ChrW(&HB0) '°
                    Return Op_UnaryDeg2Rad(opLeft)
                Case ChrW(&H3B1) 'α
                    Return Op_UnaryXComponent(opLeft)
                Case ChrW(&H3B2) 'β
                    Return Op_UnaryYComponent(opLeft)
                Case ChrW(&H3B3) 'γ
                    Return Op_UnaryZComponent(opLeft)
                Case ChrW(&H3BF) 'ο
                    Return Op_UnaryOComponent(opLeft)
                Case ChrW(&HAC) '¬
                    Return Op_UnaryNOT(opLeft)
                Case Else
                    'Ignore and try right... for unknown operators this may be an error...
            End Select

            ' Unary symbols never get this far. A symbol that has no unary case and no right
            ' operand, such as ( met by Level5_Prime in 2(3), throws here.
            If (opRight Is Nothing OrElse opRight.VariantType = EH_VariantType.Null) Then
                Throw New EH_SyntaxException(String.Format("Right hand value of operator {0} is Null", op.m_Symbol))
            End If

            'Binary operators
            Select Case op.m_Symbol
                'Numerical & collection variants
                Case "+"c : Return Op_BinaryAddition(opLeft, opRight)
                Case "-"c : Return Op_BinarySubtraction(opLeft, opRight)
                Case "*"c : Return Op_BinaryMultiplication(opLeft, opRight)
                Case "/"c : Return Op_BinaryDivision(opLeft, opRight)
                Case "\"c : Return Op_BinaryIntegerDivision(opLeft, opRight)
                Case "^"c : Return Op_BinaryCircumflex(opLeft, opRight)
                Case "%"c : Return Op_BinaryModulus(opLeft, opRight)
                ' × and ┴ both lead to the same cross product.
                Case ChrW(&HD7), ChrW(&H2534) '×, ┴
                    Return Op_BinaryCrossProduct(opLeft, opRight)

                'Text variants
                Case "&"c : Return Op_BinaryAmpersand(opLeft, opRight)

                'Spatial variants
                Case ChrW(&H2193) '↓
                    Return Op_BinaryPull(opLeft, opRight)
                Case ChrW(&H2191) '↑
                    Return Op_BinaryPush(opLeft, opRight)
                Case ChrW(&H2194) '↔
                    Return Op_BinaryDistance(opLeft, opRight)
                Case ChrW(&H398) 'Θ
                    Return Op_BinaryAngle(opLeft, opRight)

                'Algebraic variants
                Case ChrW(&H39B) 'Λ
                    Return Op_BinaryAND(opLeft, opRight)
                Case "|"c
                    Return Op_BinaryOR(opLeft, opRight)
                Case ChrW(&HBF) '¿
                    Return Op_BinaryXOR(opLeft, opRight)
                Case "="c
                    Return Op_BinaryEquality(opLeft, opRight)
                Case ChrW(&H2260)
                    ' ≠ reuses equality and negates the result in place. Op_BinaryEquality builds
                    ' a new VAR_Boolean on every call, so the negation changes nothing else.
                    Dim vb As VAR_Boolean = Op_BinaryEquality(opLeft, opRight)
                    vb.Value = Not vb.Value
                    Return vb
                Case "<"c
                    Return Op_BinarySmallerThan(opLeft, opRight)
                Case ">"c
                    Return Op_BinaryLargerThan(opLeft, opRight)
                Case ChrW(&H2264)
                    Return Op_BinarySmallerThanOrEqual(opLeft, opRight)
                Case ChrW(&H2265)
                    Return Op_BinaryLargerThanOrEqual(opLeft, opRight)
                Case ChrW(&H2248)
                    Return Op_BinaryNearEquality(opLeft, opRight)
                Case Else
                    'Throw an exception for unknown operators!!
            End Select

            ' Reached by any symbol that has a right operand but no case in either Select.
            Throw New EH_SyntaxException(String.Format("Unknown operator: {0} encountered", op.m_Symbol))

        End Function

        ''' <summary>
        ''' Case-insensitive because the stored keys and the token are both upper-cased with the
        ''' invariant culture. The lexer calls it to mark Keyword tokens.
        ''' </summary>
        Protected Function IsFunction(ByVal Token As String) As Boolean
            Return m_Functions.Keys.Contains(Token.ToUpperInvariant)
        End Function

        ''' <summary>
        ''' Runs the function named by a Keyword token. The arguments have already been evaluated
        ''' left to right by arguments(), and the function object is the one shared by every parser
        ''' instance.
        ''' </summary>
        Protected Function Calc_Func(ByVal func As String, ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant

            ' A Nothing list is replaced by an empty one, so F.Run always receives a list.
            If (args Is Nothing) Then args = New List(Of IEH_ParserVariant)
            Dim F As IEH_ParserFunction = m_Functions(func.ToUpperInvariant)

            If (F Is Nothing) Then
                ' Whether a missing function throws depends on the static
                ' EH_ParserFunction.ThrowSyntaxExceptions flag, not on this instance's
                ' ThrowExceptions.
                If EH_ParserFunction.ThrowSyntaxExceptions Then
                    Throw New EH_SyntaxException(String.Format("Function {0} not defined", func))
                Else
                    Return New VAR_Null
                End If
            End If

            Return F.Run(args)
        End Function

#End Region

#Region "Recursive Descent Parser"

#Region "BNF"
        '=================================================================
        '= Recursive Descent Parser - GREAT succes!
        '= 
        '= Grammar:
        '= 
        '=   A level-driven recursive descent parser
        '= 
        '= call chain:
        '= 
        '=      0. Level0					{Prefix logic}
        '=      1. Level1					{+,-} Implicit left-associative
        '=      1.1. Level1_Prime			{recurse...}
        '=      2. Level2					{*,/,\,Mod} Implicit left-associative
        '=      2.1. Level2_Prime			{recurse...}
        '=      3. Level3					{^} Explicit right-associative
        '=      3.1. Level3_Prime			{recurse...}
        '=      4. Level4					Special cases (unary right side only minus and plus), then {Suffix Logic, Right-Associative}
        '=      4.1. Level4_Prime			Unknown operators get added to postfix queue
        '=      5. Level5					{Suffix logic, left-associative}
        '=      5.1. Level5_Prime			{process queue for unknown operators}
        '=      6. Level6					{parenthesis & variables & constants & numerals};
        '=
        '=================================================================
#End Region

#Region "Level 0,1,2 - Binary/Addition and Multiplication"

        ''' <summary>
        ''' Top of the descent. Each level parses its own operators and calls the next level for its
        ''' operands, and all of them dequeue from one shared queue. Level0 adds nothing, so
        ''' parenthesised groups and function arguments restart the whole chain here.
        ''' </summary>
        Private Function Level0(ByRef tokens As Queue(Of EH_ParserSymbol)) As IEH_ParserVariant
            Return Level1(tokens)
        End Function

        Private Function Level1(ByRef tokens As Queue(Of EH_ParserSymbol)) As IEH_ParserVariant
            ' Level2 parses the left operand first, then Level1_Prime folds in any following
            ' Level1 operators from the left: 8 - 3 - 2 is (8 - 3) - 2 = 3.
            Return Level1_Prime(tokens, Level2(tokens))
        End Function

        Private Function Level2(ByRef tokens As Queue(Of EH_ParserSymbol)) As IEH_ParserVariant
            ' Same pattern one level tighter. In 2 + 3 * 4, Level1 receives 2, and the Level2 call
            ' for its right side evaluates 3 * 4 = 12 before the addition, giving 14.
            Return Level2_Prime(tokens, Level3(tokens))
        End Function

#End Region

#Region "Level 3,4,5 - Powers, Unary Right Operators and Unary Left Operators"

        ''' <summary>
        ''' Implementation of the Powers operator "^"
        ''' </summary>
        ''' <param name="tokens"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function Level3(ByRef tokens As Queue(Of EH_ParserSymbol)) As IEH_ParserVariant
            ' Level3_Prime folds left like the lower levels, so 2 ^ 3 ^ 2 evaluates as (2 ^ 3) ^ 2
            ' = 64.
            Return Level3_Prime(tokens, Level4(tokens))
        End Function

        Private Function Level4(ByRef tokens As Queue(Of EH_ParserSymbol)) As IEH_ParserVariant
            ' Prefix signs are handled inside Level4, below ^, so they bind tighter than the
            ' power: -2 ^ 2 is (-2) ^ 2 = 4.
            Return Level4_Prime(tokens)
        End Function

        Private Function Level5(ByVal tokens As Queue(Of EH_ParserSymbol)) As IEH_ParserVariant
            ' Level6 supplies the primary value and Level5_Prime applies any suffixes to it. The
            ' queue is passed ByVal here, but Queue is a reference type, so dequeues still reach
            ' the caller's queue.
            Return Level5_Prime(tokens, Level6(tokens))
        End Function

#End Region

#Region "Level 6 - Parenthesis, alphanumeric characters and constants"

        ''' <summary>
        ''' Parses one primary: a parenthesised group, a variable or constant, a function call, a
        ''' number or a string. It peeks first so each case dequeues only once the token's kind is
        ''' known.
        ''' </summary>
        Private Function Level6(ByRef tokens As Queue(Of EH_ParserSymbol)) As IEH_ParserVariant
            Dim v As EH_ParserSymbol = Nothing

            If (tokens.Count > 0) Then
                v = tokens.Peek()
            Else
                ' An empty queue here means an operand was expected after a prefix operator, as in
                ' 2 * - at the end of the text.
                Throw New EH_SyntaxException("Invalid expression. (1351)")
            End If

            ' The test is on token text, so the ( produced by the operator lexer is recognised
            ' whatever its token class.
            If (v.m_Token = "(") Then
                'Get rid of the front parenthesis
                tokens.Dequeue()

                'Do the search bit, force the parenthesis to be handled upon return
                Dim solve As IEH_ParserVariant = Level0(tokens)

                ' After the inner Level0 returns, the next token must be ); the Prime functions
                ' stop at it without taking it. If the text ends before ), Dequeue throws
                ' InvalidOperationException on the empty queue instead of the syntax error below.
                v = tokens.Dequeue()
                If (v.m_Token <> ")") Then
                    Throw New EH_SyntaxException("Invalid expression. (1364)")
                End If

                Return solve
            End If

            Select Case v.m_Class

                ' Identifiers are resolved during evaluation, so cached symbols pick up a
                ' variable's current value on every Evaluate.
                Case EH_ParserTokenClass.Identifier
                    tokens.Dequeue()
                    Return Resolve_Variable(v.m_Token)

                Case EH_ParserTokenClass.Keyword
                    tokens.Dequeue()
                    ' The name is dequeued first so arguments() sees the ( next; all arguments are
                    ' evaluated before the function runs.
                    Return Calc_Func(v.m_Token, arguments(tokens))

                Case EH_ParserTokenClass.Numeric
                    ' The number lexer also accepts text such as a lone dot or 1e-, and
                    ' Double.Parse throws FormatException on those.
                    tokens.Dequeue()
                    ' Numeric text is only converted here, with the invariant culture. Every numeric literal becomes
                    ' a VAR_Double; VAR_Integer values come only from variables and functions such
                    ' as !.
                    Return New VAR_Double(Double.Parse(v.m_Token, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture))

                Case EH_ParserTokenClass.Literal
                    tokens.Dequeue()
                    ' The lexer has already removed the quotes and collapsed doubled quotes.
                    Return New VAR_String(v.m_Token)

            End Select

            ' Reached by any token that cannot start an operand: a binary operator, a second
            ' prefix operator, or a comma or ) in the wrong place. In --3 the second - ends up
            ' here.
            Throw New EH_SyntaxException(String.Format("Invalid expression: Unexpected symbol encountered ({0})", v.m_Token))

        End Function

#End Region

#Region "Level1_Prime"

        ''' <summary>
        ''' Implementation of the Add & Subtract operators "+" / "-"
        ''' </summary>
        ''' <param name="tokens"></param>
        ''' <param name="result"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function Level1_Prime(ByRef tokens As Queue(Of EH_ParserSymbol), ByVal result As IEH_ParserVariant) As IEH_ParserVariant
            Dim v As EH_ParserSymbol = Nothing
            Dim op As EH_ParserOperator = Nothing

            If (tokens.Count > 0) Then
                v = tokens.Peek()
            Else
                ' Running out of tokens simply ends the chain, and the value built so far is the
                ' result.
                Return result
            End If

            ' Handles one Level1 operator and then recurses for the next, so a chain of n
            ' operators nests n calls deep. Evaluation is still left to right, because each call
            ' folds its result before recursing.
            If (IsOperator(v.m_Token(0), EH_ParserPrecedence.Level1, op)) Then
                tokens.Dequeue()
                ' The right operand is parsed at Level2, so tighter operators on the right side
                ' are evaluated before this one is applied.
                result = Eval_Operator(op, result, Level2(tokens))
                'Here result isn't being overwritten, it's being passed along
                result = Level1_Prime(tokens, result)
            End If

            Return result
        End Function

#End Region

#Region "Level2_Prime"

        ''' <summary>
        ''' Implementation of the Multiply & Divide operator "*" / "/" / "\"
        ''' </summary>
        ''' <param name="tokens"></param>
        ''' <param name="result"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function Level2_Prime(ByRef tokens As Queue(Of EH_ParserSymbol), ByVal result As IEH_ParserVariant) As IEH_ParserVariant
            Dim v As EH_ParserSymbol = Nothing
            Dim op As EH_ParserOperator = Nothing

            If (tokens.Count > 0) Then
                v = tokens.Peek()
            Else
                Return result
            End If

            ' Same shape as Level1_Prime, with Level3 for the right operand: 12 / 2 / 3 is (12 /
            ' 2) / 3 = 2.
            If (IsOperator(v.m_Token(0), EH_ParserPrecedence.Level2, op)) Then
                tokens.Dequeue()
                result = Eval_Operator(op, result, Level3(tokens))
                'Here result isn't being overwritten, it's being passed along
                result = Level2_Prime(tokens, result)
            End If

            Return result
        End Function

#End Region

#Region "Level3_Prime"

        ''' <summary>
        ''' Implementation of the Exponent operator "^"
        ''' </summary>
        ''' <param name="tokens"></param>
        ''' <param name="result"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function Level3_Prime(ByRef tokens As Queue(Of EH_ParserSymbol), ByVal result As IEH_ParserVariant) As IEH_ParserVariant
            Dim v As EH_ParserSymbol = Nothing
            Dim op As EH_ParserOperator = Nothing

            If (tokens.Count > 0) Then
                v = tokens.Peek()
            Else
                Return result
            End If

            ' The right operand comes from Level4, so it may carry its own prefix and suffix
            ' operators: 2 ^ -1 is 0.5, and 2 ^ 3! is 2 ^ 6 = 64.
            If (IsOperator(v.m_Token(0), EH_ParserPrecedence.Level3, op)) Then
                tokens.Dequeue()
                result = Eval_Operator(op, result, Level4(tokens))
                'Here result isn't being overwritten, it's being passed along
                result = Level3_Prime(tokens, result)
            End If

            Return result
        End Function

#End Region

#Region "Level4_Prime"

        ''' <summary>
        ''' Implementation of the Unary minus and plus "+" / "-".
        ''' Unknown operators are treated as postfix operators
        ''' </summary>
        ''' <param name="tokens"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function Level4_Prime(ByRef tokens As Queue(Of EH_ParserSymbol)) As IEH_ParserVariant
            Dim v As EH_ParserSymbol = Nothing
            Dim op As EH_ParserOperator = Nothing

            If (tokens.Count > 0) Then
                v = tokens.Peek()
            Else
                ' A trailing binary operator with nothing after it, as in 2 *, ends here.
                Throw New EH_SyntaxException(String.Format("Invalid expression: Premature end of expression"))
            End If

            ' The Operator-class check keeps a string literal whose text starts with - or + from
            ' being taken as a sign.
            If (v.m_Class = EH_ParserTokenClass.Operator AndAlso IsOperator(v.m_Token(0), EH_ParserPrecedence.Level4, op)) Then
                tokens.Dequeue()
                ' The prefix operator applies to the whole Level5 result, suffixes included, which
                ' is passed as the only operand: -3! is -(3!) = -6.
                Return Eval_Operator(op, Level5(tokens))
            End If

            Return Level5(tokens)
        End Function

#End Region

#Region "Level5_Prime"

        ''' <summary>
        ''' Implementation of leftside unary operator "!", "²", "°" and all unknown operators which act like postfix operators
        ''' </summary>
        ''' <param name="tokens"></param>
        ''' <param name="result"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function Level5_Prime(ByVal tokens As Queue(Of EH_ParserSymbol), ByVal result As IEH_ParserVariant) As IEH_ParserVariant
            Dim v As EH_ParserSymbol = Nothing
            Dim op As EH_ParserOperator = Nothing

            If (tokens.Count > 0) Then
                v = tokens.Peek()
            Else
                Return result
            End If

            ' A closing parenthesis ends the suffix chain before the operator lookup, because ) is
            ' registered as a Level5 operator and would otherwise be sent to Eval_Operator.
            If (v.m_Token(0) = ")"c) Then
                Return result
            End If

            ' ( is also a Level5 operator, so a value followed directly by (, as in 2(3), reaches
            ' Eval_Operator with no right operand and throws.
            If (IsOperator(v.m_Token(0), EH_ParserPrecedence.Level5, op)) Then
                tokens.Dequeue()
                Dim solve As IEH_ParserVariant = Eval_Operator(op, result, Nothing)
                ' Recursing lets suffixes stack: 2²³ is (2²)³ = 64.
                Return Level5_Prime(tokens, solve)
            End If

            Return result
        End Function

#End Region

#Region "Function parameters / Arguments"

        ''' <summary>
        ''' Parses the parenthesised, comma-separated list after a function name and returns the
        ''' values in order. At least one argument is required: for F(), Level0 meets ) where an
        ''' operand should be and Level6 throws.
        ''' </summary>
        Private Function arguments(ByVal tokens As Queue(Of EH_ParserSymbol)) As List(Of IEH_ParserVariant)
            Dim v As EH_ParserSymbol = Nothing
            Dim args As New List(Of IEH_ParserVariant)

            If (tokens.Count > 0) Then
                v = tokens.Peek()
            Else
                ' A function name at the very end of the text, with no list after it, fails here.
                Throw New EH_SyntaxException("Invalid expression. ( expected")
            End If

            ' Each argument is a whole Level0 expression, so commas inside nested parentheses or
            ' calls belong to the inner list: F(1, G(2, 3)) gives F two arguments.
            If (v.m_Token = "(") Then

                'Get rid of the front parenthesis
                tokens.Dequeue()

                'Do the search bit
                args.Add(Level0(tokens))

                'And close with the parenthesis
                v = tokens.Dequeue()

                ' After each argument the next token must be a comma, which introduces another
                ' argument, or ), which ends the list. Anything else throws, and running out of
                ' tokens makes Dequeue throw InvalidOperationException.
                While (v.m_Token <> ")")
                    If (v.m_Token = ",") Then
                        args.Add(Level0(tokens))
                    Else
                        Throw New EH_SyntaxException("Invalid expression. (1519)")
                    End If

                    v = tokens.Dequeue()
                End While

                Return args
            End If

            Throw New EH_SyntaxException("Invalid expression. Expected ( instead of " + v.m_Token)
        End Function

#End Region

#Region "Unary Plus & Minus"

        ''' <summary>
        ''' Eval_Operator already rejects Null operands, so this check only matters when the method
        ''' is called directly.
        ''' </summary>
        Protected Function Op_UnaryPlus(ByVal V As IEH_ParserVariant) As IEH_ParserVariant
            If V.VariantType = EH_VariantType.Null Then
                Throw New EH_SyntaxException("Operator + not defined for Null")
            End If
            Return V.DuplicateVariant
        End Function

        ''' <summary>
        ''' Unary minus also acts as logical not for Booleans, negates every coordinate of a point,
        ''' and flips a plane; strings and other types throw.
        ''' </summary>
        Protected Function Op_UnaryMinus(ByVal V As IEH_ParserVariant) As IEH_ParserVariant

            Select Case V.VariantType
                Case EH_VariantType.Boolean
                    Dim VT As VAR_Boolean = V
                    Return New VAR_Boolean(Not VT.Value)

                Case EH_VariantType.Double
                    Dim VT As VAR_Double = V
                    Return New VAR_Double(-1 * VT.Value)

                Case EH_VariantType.Integer
                    Dim VT As VAR_Integer = V
                    Return New VAR_Integer(-1 * VT.Value)

                Case EH_VariantType.Point
                    Dim VT As VAR_Point = V
                    Return New VAR_Point(-1 * VT.X, -1 * VT.Y, -1 * VT.Z)

                Case EH_VariantType.Plane
                    ' Flip is called on the new VAR_Plane built from the operand, not on the
                    ' operand itself.
                    Dim VT As New VAR_Plane(DirectCast(V, VAR_Plane))
                    VT.Flip()
                    Return VT

                Case Else
                    Throw New EH_SyntaxException(String.Format("Operator - not defined for {0}", V.VariantType))
            End Select

        End Function

        '------------------------------------------------------------------------------------------------------
        'Alphabetical listing by operator
        'Binary addition & subtraction of numeric, vector and plane variants

#End Region

#Region "Left-side unary operators"

        ''' <summary>
        ''' Factorial. Doubles are rounded to the nearest integer by Convert.ToInt64, with halves
        ''' going to the even neighbour, so 4.5! is 4! = 24. Negatives throw.
        ''' </summary>
        Protected Function Op_UnaryBang(ByVal V As IEH_ParserVariant) As IEH_ParserVariant
            Dim A As Int64 = 0

            Select Case V.VariantType
                Case EH_VariantType.Double
                    Dim Va As VAR_Double = V
                    A = Convert.ToInt64(Va.Value)

                Case EH_VariantType.Integer
                    Dim Va As VAR_Integer = V
                    A = Va.Value

                Case Else
                    Throw New EH_SyntaxException(String.Format("Operator ! not defined for {0}", V.VariantType))
            End Select

            ' Checked after rounding, so -0.4 rounds to 0 and gives 0! = 1 rather than throwing.
            If (A < 0) Then
                Throw New EH_SolverException("Operator ! only defined for non-negative numbers")
            End If

            Dim B As Double = 1
            ' 0! and 1! skip the loop and return 1.
            If A > 1 Then
                ' Stepping down from A to 1 multiplies every integer in between: 4! = 4 × 3 × 2 ×
                ' 1 = 24.
                For k As Int64 = A To 1 Step -1
                    B *= k
                Next
            End If

            ' The product is kept in a Double, so it never wraps. 12! = 479001600 fits in an
            ' Integer and comes back as VAR_Integer, while 13! = 6227020800 does not and comes
            ' back as VAR_Double. Beyond 170! the Double becomes infinity.
            If B > Integer.MaxValue OrElse Double.IsNaN(B) Then Return New VAR_Double(B)
            Return New VAR_Integer(Convert.ToInt32(B))
        End Function

        ''' <summary>
        ''' Integers are squared through their double value and come back as VAR_Double. Points are
        ''' squared per coordinate, not as a dot product.
        ''' </summary>
        Protected Function Op_UnarySquare(ByVal V As IEH_ParserVariant) As IEH_ParserVariant
            Select Case V.VariantType
                Case EH_VariantType.Double
                    Dim A As VAR_Double = V
                    Return New VAR_Double(A.Value * A.Value)
                Case EH_VariantType.Integer
                    Dim A As VAR_Integer = V
                    Return New VAR_Double(A.VariantToDouble * A.VariantToDouble)
                Case EH_VariantType.Point
                    Dim A As VAR_Point = V
                    ' (1, 2, 3)² gives (1, 4, 9), whereas point * point would give the dot product
                    ' 14.
                    Return New VAR_Point(A.X ^ 2, A.Y ^ 2, A.Z ^ 2)

            End Select

            Throw New EH_SyntaxException(String.Format("Operator ² not defined for {0}", V.VariantType))
        End Function

        ''' <summary>
        ''' Same rules as Op_UnarySquare with a third power: (1, -2, 3)³ gives (1, -8, 27).
        ''' </summary>
        Protected Function Op_UnaryCube(ByVal V As IEH_ParserVariant) As IEH_ParserVariant
            Select Case V.VariantType
                Case EH_VariantType.Double
                    Dim A As VAR_Double = V
                    Return New VAR_Double(A.Value * A.Value * A.Value)
                Case EH_VariantType.Integer
                    Dim A As VAR_Integer = V
                    Return New VAR_Double(A.VariantToDouble * A.VariantToDouble * A.VariantToDouble)
                Case EH_VariantType.Point
                    Dim A As VAR_Point = V
                    Return New VAR_Point(A.X ^ 3, A.Y ^ 3, A.Z ^ 3)

            End Select

            Throw New EH_SyntaxException(String.Format("Operator ³ not defined for {0}", V.VariantType))
        End Function

        ''' <summary>
        ''' Accepts any variant whose IsNumeric is true: 90° gives π / 2, about 1.5708.
        ''' </summary>
        Protected Function Op_UnaryDeg2Rad(ByVal V As IEH_ParserVariant) As IEH_ParserVariant
            If V.IsNumeric Then
                Dim X As Double = V.VariantToDouble()
                Return New VAR_Double(Math.PI * X / 180)
            End If
            Throw New EH_SyntaxException(String.Format("Operator ° not defined for {0}", V.VariantType))
        End Function

        ''' <summary>
        ''' A plane's origin comes back as a point; every other type, points included, throws.
        ''' </summary>
        Protected Function Op_UnaryOComponent(ByVal V As IEH_ParserVariant) As IEH_ParserVariant
            Select Case V.VariantType
                Case EH_VariantType.Plane
                    Dim P As VAR_Plane = V
                    Return New VAR_Point(P.origin.x, P.origin.y, P.origin.z)
            End Select
            Throw New EH_SyntaxException(String.Format("Operator [.o] not defined for {0}", V.VariantType))
        End Function

        ''' <summary>
        ''' For a point this gives the X coordinate as a number. For a plane it gives the whole x
        ''' axis as a point, so a second α then gives that axis's X coordinate.
        ''' </summary>
        Protected Function Op_UnaryXComponent(ByVal V As IEH_ParserVariant) As IEH_ParserVariant
            Select Case V.VariantType
                Case EH_VariantType.Point
                    Dim P As VAR_Point = V
                    Return New VAR_Double(P.X)
                Case EH_VariantType.Plane
                    Dim P As VAR_Plane = V
                    Return New VAR_Point(P.xaxis.x, P.xaxis.y, P.xaxis.z)
            End Select
            Throw New EH_SyntaxException(String.Format("Operator [.x] not defined for {0}", V.VariantType))
        End Function

        ''' <summary>
        ''' Same pattern as the x component, using the Y coordinate or the plane's y axis.
        ''' </summary>
        Protected Function Op_UnaryYComponent(ByVal V As IEH_ParserVariant) As IEH_ParserVariant
            Select Case V.VariantType
                Case EH_VariantType.Point
                    Dim P As VAR_Point = V
                    Return New VAR_Double(P.Y)
                Case EH_VariantType.Plane
                    Dim P As VAR_Plane = V
                    Return New VAR_Point(P.yaxis.x, P.yaxis.y, P.yaxis.z)
            End Select
            Throw New EH_SyntaxException(String.Format("Operator [.y] not defined for {0}", V.VariantType))
        End Function

        ''' <summary>
        ''' Same pattern as the x component, using the Z coordinate or the plane's z axis.
        ''' </summary>
        Protected Function Op_UnaryZComponent(ByVal V As IEH_ParserVariant) As IEH_ParserVariant
            Select Case V.VariantType
                Case EH_VariantType.Point
                    Dim P As VAR_Point = V
                    Return New VAR_Double(P.Z)
                Case EH_VariantType.Plane
                    Dim P As VAR_Plane = V
                    Return New VAR_Point(P.zaxis.x, P.zaxis.y, P.zaxis.z)
            End Select
            Throw New EH_SyntaxException(String.Format("Operator [.z] not defined for {0}", V.VariantType))
        End Function

        ''' <summary>
        ''' Accepts only Booleans; unary minus also negates Booleans, so ¬true and -true both give
        ''' false.
        ''' </summary>
        Protected Function Op_UnaryNOT(ByVal V As IEH_ParserVariant) As IEH_ParserVariant
            Select Case V.VariantType
                Case EH_VariantType.Boolean
                    Dim A As VAR_Boolean = V
                    Return New VAR_Boolean(Not A.Value)
            End Select

            Throw New EH_SyntaxException(String.Format("Operator Not not defined for {0}", V.VariantType))
        End Function

#End Region

#Region "Algebraic Binary Operators"

        ''' <summary>
        ''' Number ^ number uses VB's ^, which always works in Double: 2 ^ 0.5 is about 1.414, and a
        ''' negative base with a fractional exponent gives NaN rather than an error. A point raised
        ''' to a number raises each coordinate; number ^ point throws.
        ''' </summary>
        Protected Function Op_BinaryCircumflex(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As IEH_ParserVariant
            If A.IsNumeric AndAlso B.IsNumeric Then
                Return New VAR_Double(A.VariantToDouble() ^ B.VariantToDouble())
            ElseIf A.VariantType = EH_VariantType.Point AndAlso B.IsNumeric Then
                Dim VA As VAR_Point = A
                Dim VB As Double = B.VariantToDouble
                Return New VAR_Point(VA.X ^ VB, VA.Y ^ VB, VA.Z ^ VB)
            End If

            Throw New EH_SyntaxException(String.Format("Operator ^ not defined for {0} and {1}", A.VariantType, B.VariantType))
        End Function

        ''' <summary>
        ''' Numbers add as doubles even when both are integers, so two integer variables holding 2
        ''' and 3 give VAR_Double 5. A point added to a plane on either side translates a new
        ''' VAR_Plane by that vector. Strings are not handled here; &amp; joins them.
        ''' </summary>
        Protected Function Op_BinaryAddition(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As IEH_ParserVariant

            If A.IsNumeric AndAlso B.IsNumeric Then
                Return New VAR_Double(A.VariantToDouble() + B.VariantToDouble())
            ElseIf A.VariantType = EH_VariantType.Point AndAlso B.VariantType = EH_VariantType.Point Then
                Dim VA As VAR_Point = A
                Dim VB As VAR_Point = B
                Return New VAR_Point(VA.X + VB.X, VA.Y + VB.Y, VA.Z + VB.Z)
            ElseIf A.VariantType = EH_VariantType.Plane AndAlso B.VariantType = EH_VariantType.Point Then
                Dim VA As VAR_Plane = A
                Dim VB As VAR_Point = B
                Dim VT As New VAR_Plane(VA)
                VT.Translate(New On3dVector(VB.X, VB.Y, VB.Z))
                Return VT
            ElseIf A.VariantType = EH_VariantType.Point AndAlso B.VariantType = EH_VariantType.Plane Then
                Dim VA As VAR_Point = A
                Dim VB As VAR_Plane = B
                Dim VT As New VAR_Plane(VB)
                VT.Translate(New On3dVector(VA.X, VA.Y, VA.Z))
                Return VT
            End If

            Throw New EH_SyntaxException(String.Format("Operator + not defined for {0} and {1}", A.VariantType, B.VariantType))
        End Function

        ''' <summary>
        ''' Plane - point and point - plane both translate the plane by the negated point, so
        ''' swapping the operands gives the same plane.
        ''' </summary>
        Protected Function Op_BinarySubtraction(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As IEH_ParserVariant
            'Numerical & collection variants
            If A.IsNumeric AndAlso B.IsNumeric Then
                Return New VAR_Double(A.VariantToDouble() - B.VariantToDouble())
            ElseIf A.VariantType = EH_VariantType.Point AndAlso B.VariantType = EH_VariantType.Point Then
                Dim VA As VAR_Point = A
                Dim VB As VAR_Point = B
                Return New VAR_Point(VA.X - VB.X, VA.Y - VB.Y, VA.Z - VB.Z)
                'Spatial variants
            ElseIf A.VariantType = EH_VariantType.Plane AndAlso B.VariantType = EH_VariantType.Point Then
                Dim VA As VAR_Plane = A
                Dim VB As VAR_Point = B
                Dim VT As New VAR_Plane(VA)
                VT.Translate(New On3dVector(-VB.X, -VB.Y, -VB.Z))
                Return VT
            ElseIf A.VariantType = EH_VariantType.Point AndAlso B.VariantType = EH_VariantType.Plane Then
                Dim VA As VAR_Point = A
                Dim VB As VAR_Plane = B
                Dim VT As New VAR_Plane(VB)
                VT.Translate(New On3dVector(-VA.X, -VA.Y, -VA.Z))
                Return VT
            End If

            Throw New EH_SyntaxException(String.Format("Operator - not defined for {0} and {1}", A.VariantType, B.VariantType))
        End Function

        ''' <summary>
        ''' A number times a point scales it, on either side. Point times point is the dot product
        ''' and returns a number: (1, 2, 3) * (4, 5, 6) = 4 + 10 + 18 = 32.
        ''' </summary>
        Protected Function Op_BinaryMultiplication(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As IEH_ParserVariant
            If A.IsNumeric AndAlso B.IsNumeric Then
                Return New VAR_Double(A.VariantToDouble() * B.VariantToDouble())
            ElseIf A.IsNumeric AndAlso B.VariantType = EH_VariantType.Point Then
                Dim V As Double = A.VariantToDouble()
                Dim VA As VAR_Point = B
                Return New VAR_Point(V * VA.X, V * VA.Y, V * VA.Z)
            ElseIf A.VariantType = EH_VariantType.Point AndAlso B.IsNumeric Then
                Dim V As Double = B.VariantToDouble()
                Dim VA As VAR_Point = A
                Return New VAR_Point(VA.X * V, VA.Y * V, VA.Z * V)
            ElseIf A.VariantType = EH_VariantType.Point AndAlso B.VariantType = EH_VariantType.Point Then
                Dim VA As VAR_Point = A
                Dim VB As VAR_Point = B
                Return New VAR_Double(VA.X * VB.X + VA.Y * VB.Y + VA.Z * VB.Z)
            End If

            Throw New EH_SyntaxException(String.Format("Operator * not defined for {0} and {1}", A.VariantType, B.VariantType))
        End Function

        ''' <summary>
        ''' Both operands must be points, and the result follows the right-hand rule: unitx ┴ unity
        ''' gives (0, 0, 1).
        ''' </summary>
        Protected Function Op_BinaryCrossProduct(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As IEH_ParserVariant
            If A.VariantType <> EH_VariantType.Point Then
                Throw New EH_SyntaxException(String.Format("Operator × (vector crossproduct) not defined for {0}", A.VariantType))
            End If
            If B.VariantType <> EH_VariantType.Point Then
                Throw New EH_SyntaxException(String.Format("Operator × (vector crossproduct) not defined for {0}", B.VariantType))
            End If

            Dim VA As VAR_Point = A
            Dim VB As VAR_Point = B

            Return New VAR_Point(VA.Y * VB.Z - VB.Y * VA.Z, _
                                 VA.Z * VB.X - VB.Z * VA.X, _
                                 VA.X * VB.Y - VB.X * VA.Y)

        End Function

        ''' <summary>
        ''' Division by an exact zero throws EH_SolverException instead of giving infinity; a tiny
        ''' non-zero divisor still divides normally.
        ''' </summary>
        Protected Function Op_BinaryDivision(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As IEH_ParserVariant
            If A.IsNumeric AndAlso B.IsNumeric Then
                If B.VariantToDouble = 0.0 Then Throw New EH_SolverException("Division by zero")
                Return New VAR_Double(A.VariantToDouble() / B.VariantToDouble())
            ElseIf A.IsNumeric AndAlso B.VariantType = EH_VariantType.Point Then
                Dim V As Double = A.VariantToDouble()
                Dim VA As VAR_Point = B

                ' Number / point divides the number by each coordinate, so any zero coordinate
                ' throws: 6 / (1, 2, 3) gives (6, 3, 2).
                If VA.X = 0.0 Or VA.Y = 0.0 Or VA.Z = 0.0 Then Throw New EH_SolverException("Division by zero")
                Return New VAR_Point(V / VA.X, V / VA.Y, V / VA.Z)
            ElseIf A.VariantType = EH_VariantType.Point AndAlso B.IsNumeric Then
                Dim VA As VAR_Point = A
                Dim VB As Double = B.VariantToDouble()
                If VB = 0.0 Then Throw New EH_SolverException("Division by zero")
                Return New VAR_Point(VA.X / VB, VA.Y / VB, VA.Z / VB)
            End If
            Throw New EH_SyntaxException(String.Format("Operator / not defined for {0} and {1}", A.VariantType, B.VariantType))
        End Function

        ''' <summary>
        ''' Both operands are rounded with Convert.ToInt64, halves to even, and the quotient then
        ''' truncates toward zero: 7.6 \ 2 is 8 \ 2 = 4, and -7 \ 2 is -3. A divisor of 0.4 rounds
        ''' to 0 and throws. The result is still a VAR_Double.
        ''' </summary>
        Protected Function Op_BinaryIntegerDivision(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As IEH_ParserVariant
            If A.IsNumeric AndAlso B.IsNumeric Then
                Dim X As Long = Convert.ToInt64(A.VariantToDouble())
                Dim Y As Long = Convert.ToInt64(B.VariantToDouble())

                If Y = 0 Then Throw New EH_SolverException("Division by zero")
                Return New VAR_Double(X \ Y)
            End If

            Throw New EH_SyntaxException(String.Format("Operator \ not defined for {0} and {1}", A.VariantType, B.VariantType))
        End Function

        ''' <summary>
        ''' VB's Mod on doubles keeps the sign of the dividend and allows fractions: 7.5 % 2 is 1.5
        ''' and -7 % 3 is -1. A zero divisor gives NaN rather than an error.
        ''' </summary>
        Protected Function Op_BinaryModulus(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As IEH_ParserVariant
            If A.IsNumeric AndAlso B.IsNumeric Then
                Return New VAR_Double(A.VariantToDouble() Mod B.VariantToDouble())
            End If
            Throw New EH_SyntaxException(String.Format("Operator Mod (%) not defined for {0} and {1}", A.VariantType, B.VariantType))
        End Function

        ''' <summary>
        ''' Accepts any two variants and joins the text that each one's VariantToString returns.
        ''' </summary>
        Protected Function Op_BinaryAmpersand(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As IEH_ParserVariant
            Return New VAR_String(String.Format("{0}{1}", A.VariantToString(), B.VariantToString()))
        End Function

        ''' <summary>
        ''' The left side must be a point and the right a plane. The result is
        ''' VAR_Plane.ClosestPointTo for that point, returned as a new point.
        ''' </summary>
        Protected Function Op_BinaryPull(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As IEH_ParserVariant
            If (A.VariantType <> EH_VariantType.Point OrElse B.VariantType <> EH_VariantType.Plane) Then
                Throw New EH_SyntaxException(String.Format("Operator " & ChrW(&H2193) & " not defined for {0} and {1}", A.VariantType, B.VariantType))
            End If

            Dim VA As VAR_Point = A
            Dim VB As VAR_Plane = B
            Dim V As On3dPoint = New On3dPoint(VA.X, VA.Y, VA.Z)
            V = VB.ClosestPointTo(V)
            Return New VAR_Point(V.x, V.y, V.z)
        End Function

        ''' <summary>
        ''' The point's X, Y and Z are passed as the three arguments of VAR_Plane.PointAt, and the
        ''' returned location is wrapped as a new point.
        ''' </summary>
        Protected Function Op_BinaryPush(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As IEH_ParserVariant
            If (A.VariantType <> EH_VariantType.Point OrElse B.VariantType <> EH_VariantType.Plane) Then
                Throw New EH_SyntaxException(String.Format("Operator " & ChrW(&H2191) & " not defined for {0} and {1}", A.VariantType, B.VariantType))
            End If

            Dim VA As VAR_Point = A
            Dim VB As VAR_Plane = B
            Dim V As On3dPoint = VB.PointAt(VA.X, VA.Y, VA.Z)
            Return New VAR_Point(V.x, V.y, V.z)
        End Function

        ''' <summary>
        ''' Points give the straight-line distance and numbers the absolute difference. A point with
        ''' a plane measures to the plane's origin, not to its surface, so (3, 0, 0) ↔ worldxy is 3.
        ''' </summary>
        Protected Function Op_BinaryDistance(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As IEH_ParserVariant
            If A.VariantType = EH_VariantType.Point AndAlso B.VariantType = EH_VariantType.Point Then
                Dim VA As VAR_Point = A
                Dim VB As VAR_Point = B
                Dim V As Double = (VA.X - VB.X) ^ 2 + (VA.Y - VB.Y) ^ 2 + (VA.Z - VB.Z) ^ 2
                Return New VAR_Double(Math.Sqrt(V))
            ElseIf A.IsNumeric AndAlso B.IsNumeric Then
                Dim VA As Double = A.VariantToDouble
                Dim VB As Double = B.VariantToDouble
                Return New VAR_Double(Math.Abs(VA - VB))
            ElseIf A.VariantType = EH_VariantType.Point AndAlso B.VariantType = EH_VariantType.Plane Then
                Dim VA As VAR_Point = A
                Dim VB As VAR_Plane = B
                Dim V As Double = (VA.X - VB.origin.x) ^ 2 + (VA.Y - VB.origin.y) ^ 2 + (VA.Z - VB.origin.z) ^ 2
                Return New VAR_Double(Math.Sqrt(V))
            ElseIf A.VariantType = EH_VariantType.Plane AndAlso B.VariantType = EH_VariantType.Point Then
                Dim VA As VAR_Plane = A
                Dim VB As VAR_Point = B
                Dim V As Double = (VB.X - VA.origin.x) ^ 2 + (VB.Y - VA.origin.y) ^ 2 + (VB.Z - VA.origin.z) ^ 2
                Return New VAR_Double(Math.Sqrt(V))
            End If
            Throw New EH_SyntaxException(String.Format("Operator " & ChrW(&H2194) & " not defined for {0} and {1}", A.VariantType, B.VariantType))
        End Function

        ''' <summary>
        ''' Uses the chord between the two unit vectors: for an angle θ the chord is c = 2 sin(θ /
        ''' 2), so θ = 2 asin(c / 2). For unitx and unity, c = √2, c / 2 is about 0.7071, asin gives
        ''' π / 4 and the result is π / 2.
        ''' </summary>
        Protected Function Op_BinaryAngle(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As IEH_ParserVariant
            If A.VariantType = EH_VariantType.Point AndAlso B.VariantType = EH_VariantType.Point Then
                Dim VA As VAR_Point = A
                Dim VB As VAR_Point = B
                Dim S As On3dVector = New On3dVector(VA.X, VA.Y, VA.Z)
                Dim T As On3dVector = New On3dVector(VB.X, VB.Y, VB.Z)

                ' A zero-length vector cannot be unitized, so it throws before any normalisation.
                If (S.IsZero) Then
                    Throw New EH_SolverException("Operator " & ChrW(&H398) & " not defined for zero-length vectors")
                ElseIf (T.IsZero) Then
                    Throw New EH_SolverException("Operator " & ChrW(&H398) & " not defined for zero-length vectors")
                End If

                S.Unitize()
                T.Unitize()
                Dim V As Double = (S.x - T.x) ^ 2 + (S.y - T.y) ^ 2 + (S.z - T.z) ^ 2
                V = Math.Sqrt(V)
                V *= 1 / 2
                ' The clamp keeps Asin inside its domain: opposite unit vectors give c / 2 = 1,
                ' and a rounding error just above 1 would otherwise turn into NaN.
                V = Math.Max(V, -1)
                V = Math.Min(V, 1)
                Return New VAR_Double(2 * Math.Asin(V))
            End If
            Throw New EH_SyntaxException(String.Format("Operator " & ChrW(&H398) & " not defined for {0} and {1}", A.VariantType, B.VariantType))
        End Function
#End Region

#Region "Algebraic Logic Operators"

        ''' <summary>
        ''' Both sides have already been evaluated by the parser before this runs, so there is no
        ''' short-circuit; only two Booleans are accepted.
        ''' </summary>
        Protected Function Op_BinaryAND(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As IEH_ParserVariant
            If A.VariantType = EH_VariantType.Boolean AndAlso B.VariantType = EH_VariantType.Boolean Then
                Dim VA As VAR_Boolean = A
                Dim VB As VAR_Boolean = B
                Return New VAR_Boolean(VA.Value And VB.Value)
            End If

            Throw New EH_SyntaxException(String.Format("Operator And not defined for {0} and {1}", A.VariantType, B.VariantType))
        End Function

        ''' <summary>
        ''' Same rules as Op_BinaryAND, with inclusive or.
        ''' </summary>
        Protected Function Op_BinaryOR(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As IEH_ParserVariant
            If A.VariantType = EH_VariantType.Boolean AndAlso B.VariantType = EH_VariantType.Boolean Then
                Dim VA As VAR_Boolean = A
                Dim VB As VAR_Boolean = B
                Return New VAR_Boolean(VA.Value Or VB.Value)
            End If

            Throw New EH_SyntaxException(String.Format("Operator Or not defined for {0} and {1}", A.VariantType, B.VariantType))
        End Function

        ''' <summary>
        ''' Same rules as Op_BinaryAND, true when exactly one side is true.
        ''' </summary>
        Protected Function Op_BinaryXOR(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As IEH_ParserVariant
            If A.VariantType = EH_VariantType.Boolean AndAlso B.VariantType = EH_VariantType.Boolean Then
                Dim VA As VAR_Boolean = A
                Dim VB As VAR_Boolean = B
                Return New VAR_Boolean(VA.Value Xor VB.Value)
            End If

            Throw New EH_SyntaxException(String.Format("Operator Xor not defined for {0} and {1}", A.VariantType, B.VariantType))
        End Function

        ''' <summary>
        ''' Values of the same type are compared exactly, and a Double against an Integer is
        ''' compared through their double values, so 2 = 2.0 holds across types. Any other mix, such
        ''' as a string against a number, gives False rather than an error.
        ''' </summary>
        Protected Function Op_BinaryEquality(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As VAR_Boolean
            If A.VariantType = B.VariantType Then
                Select Case A.VariantType
                    Case EH_VariantType.Null : Return New VAR_Boolean(True) 'Both variables are null, they are equal by default.

                    Case EH_VariantType.Boolean
                        Dim VA As VAR_Boolean = A
                        Dim VB As VAR_Boolean = B
                        Return New VAR_Boolean(VA.Value = VB.Value)

                    Case EH_VariantType.Double
                        Dim VA As VAR_Double = A
                        Dim VB As VAR_Double = B
                        Return New VAR_Boolean(VA.Value = VB.Value)

                    Case EH_VariantType.Integer
                        Dim VA As VAR_Integer = A
                        Dim VB As VAR_Integer = B
                        Return New VAR_Boolean(VA.Value = VB.Value)

                    Case EH_VariantType.String
                        Dim VA As VAR_String = A
                        Dim VB As VAR_String = B
                        Return New VAR_Boolean(VA.Value = VB.Value)

                    Case EH_VariantType.Point
                        Dim VA As VAR_Point = A
                        Dim VB As VAR_Point = B
                        ' Points must match exactly in all three coordinates; ≈ allows a
                        ' tolerance.
                        Return New VAR_Boolean(VA.X = VB.X AndAlso VA.Y = VB.Y AndAlso VA.Z = VB.Z)

                    Case EH_VariantType.Plane
                        Dim VA As VAR_Plane = A
                        Dim VB As VAR_Plane = B
                        ' Planes compare origin and all three axes with the OpenNURBS inequality
                        ' operators, so any difference makes them unequal.
                        If (VA.origin <> VB.origin) Then Return New VAR_Boolean(False)
                        If (VA.xaxis <> VB.xaxis) Then Return New VAR_Boolean(False)
                        If (VA.yaxis <> VB.yaxis) Then Return New VAR_Boolean(False)
                        If (VA.zaxis <> VB.zaxis) Then Return New VAR_Boolean(False)
                        Return New VAR_Boolean(True)

                End Select
            ElseIf (A.VariantType = EH_VariantType.Double Or A.VariantType = EH_VariantType.Integer) AndAlso (B.VariantType = EH_VariantType.Double Or B.VariantType = EH_VariantType.Integer) Then
                Return New VAR_Boolean(A.VariantToDouble = B.VariantToDouble)
            End If

            Return New VAR_Boolean(False)
        End Function

        ''' <summary>
        ''' Doubles, and mixed Double and Integer values, must differ by less than 1e-10. Planes
        ''' need origins within 1e-10 and each pair of axes parallel within the vector tolerance,
        ''' and strings match ignoring case. Types without a case here, two Integers or two Booleans
        ''' included, fall back to exact equality.
        ''' </summary>
        Protected Function Op_BinaryNearEquality(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As VAR_Boolean
            Const NUM_TOL As Double = 0.0000000001 '1e-10
            Const VEC_TOL As Double = 0.00000001 '1e-8

            If A.VariantType = B.VariantType Then
                Select Case A.VariantType
                    Case EH_VariantType.Double
                        Dim VA As VAR_Double = A
                        Dim VB As VAR_Double = B
                        Return New VAR_Boolean(Math.Abs(VA.Value - VB.Value) < NUM_TOL)
                    Case EH_VariantType.String
                        Dim VA As VAR_String = A
                        Dim VB As VAR_String = B
                        Return New VAR_Boolean(VA.Value.ToUpperInvariant = VB.Value.ToUpperInvariant)
                    Case EH_VariantType.Point
                        Dim VA As VAR_Point = A
                        Dim VB As VAR_Point = B

                        'Quick bbox overlap first, prevents vector creation...
                        Dim dx As Double = Math.Abs(VA.X - VB.X)
                        Dim dy As Double = Math.Abs(VA.Y - VB.Y)
                        Dim dz As Double = Math.Abs(VA.Z - VB.Z)

                        ' Each coordinate is checked on its own, a box rather than a sphere: (0,
                        ' 0, 0) ≈ (5e-11, 0, 0) is true, while a difference of 2e-10 in any
                        ' coordinate is false.
                        Return New VAR_Boolean(dx < NUM_TOL AndAlso dy < NUM_TOL AndAlso dz < NUM_TOL)

                    Case EH_VariantType.Plane
                        Dim VA As VAR_Plane = A
                        Dim VB As VAR_Plane = B
                        If VA.origin.DistanceTo(VB.origin) > NUM_TOL Then Return New VAR_Boolean(False)
                        ' IsParallelTo must return 1, the OpenNURBS result for vectors that point
                        ' the same way; anti-parallel axes count as different.
                        If VA.xaxis.IsParallelTo(VB.xaxis, VEC_TOL) <> 1 Then Return New VAR_Boolean(False)
                        If VA.yaxis.IsParallelTo(VB.yaxis, VEC_TOL) <> 1 Then Return New VAR_Boolean(False)
                        If VA.zaxis.IsParallelTo(VB.zaxis, VEC_TOL) <> 1 Then Return New VAR_Boolean(False)
                        Return New VAR_Boolean(True)
                End Select
            ElseIf (A.VariantType = EH_VariantType.Double Or A.VariantType = EH_VariantType.Integer) AndAlso (B.VariantType = EH_VariantType.Double Or B.VariantType = EH_VariantType.Integer) Then
                Dim VA As Double = A.VariantToDouble
                Dim VB As Double = B.VariantToDouble
                Return New VAR_Boolean(Math.Abs(VA - VB) < NUM_TOL)
            End If

            Return Me.Op_BinaryEquality(A, B)
        End Function


        ''' <summary>
        ''' Orders numbers, Booleans and strings, with Double against Integer compared as doubles.
        ''' Points, planes and mixed types throw, whereas = returns False for them.
        ''' </summary>
        Protected Function Op_BinarySmallerThan(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As VAR_Boolean
            If A.VariantType = B.VariantType Then
                Select Case A.VariantType
                    ' Eval_Operator rejects Null operands first, so this case only matters for
                    ' direct calls; it gives False even though = treats two Nulls as equal.
                    Case EH_VariantType.Null : Return New VAR_Boolean(False)

                    Case EH_VariantType.Boolean
                        Dim VA As VAR_Boolean = A
                        Dim VB As VAR_Boolean = B
                        Return New VAR_Boolean(VA.Value < VB.Value)

                    Case EH_VariantType.Double
                        Dim VA As VAR_Double = A
                        Dim VB As VAR_Double = B
                        Return New VAR_Boolean(VA.Value < VB.Value)

                    Case EH_VariantType.Integer
                        Dim VA As VAR_Integer = A
                        Dim VB As VAR_Integer = B
                        Return New VAR_Boolean(VA.Value < VB.Value)

                    Case EH_VariantType.String
                        Dim VA As VAR_String = A
                        Dim VB As VAR_String = B
                        Return New VAR_Boolean(VA.Value < VB.Value)

                End Select
            ElseIf (A.VariantType = EH_VariantType.Double Or A.VariantType = EH_VariantType.Integer) AndAlso (B.VariantType = EH_VariantType.Double Or B.VariantType = EH_VariantType.Integer) Then

                Dim VA As Double = A.VariantToDouble
                Dim VB As Double = B.VariantToDouble
                Return New VAR_Boolean(VA < VB)

            End If

            Throw New EH_SyntaxException(String.Format("Operator < not defined for {0} and {1}", A.VariantType, B.VariantType))
        End Function

        ''' <summary>
        ''' Same type rules as Op_BinarySmallerThan, with the comparison reversed.
        ''' </summary>
        Protected Function Op_BinaryLargerThan(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As VAR_Boolean
            If A.VariantType = B.VariantType Then
                Select Case A.VariantType
                    Case EH_VariantType.Null : Return New VAR_Boolean(False)

                    Case EH_VariantType.Boolean
                        Dim VA As VAR_Boolean = A
                        Dim VB As VAR_Boolean = B
                        Return New VAR_Boolean(VA.Value > VB.Value)

                    Case EH_VariantType.Double
                        Dim VA As VAR_Double = A
                        Dim VB As VAR_Double = B
                        Return New VAR_Boolean(VA.Value > VB.Value)

                    Case EH_VariantType.Integer
                        Dim VA As VAR_Integer = A
                        Dim VB As VAR_Integer = B
                        Return New VAR_Boolean(VA.Value > VB.Value)

                    Case EH_VariantType.String
                        Dim VA As VAR_String = A
                        Dim VB As VAR_String = B
                        Return New VAR_Boolean(VA.Value > VB.Value)

                End Select
            ElseIf (A.VariantType = EH_VariantType.Double Or A.VariantType = EH_VariantType.Integer) AndAlso (B.VariantType = EH_VariantType.Double Or B.VariantType = EH_VariantType.Integer) Then

                Dim VA As Double = A.VariantToDouble
                Dim VB As Double = B.VariantToDouble
                Return New VAR_Boolean(VA > VB)

            End If

            Throw New EH_SyntaxException(String.Format("Operator > not defined for {0} and {1}", A.VariantType, B.VariantType))
        End Function

        ''' <summary>
        ''' Same type rules as Op_BinarySmallerThan. Null against Null gives False here, while
        ''' Op_BinaryEquality gives True for it.
        ''' </summary>
        Protected Function Op_BinarySmallerThanOrEqual(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As VAR_Boolean
            If A.VariantType = B.VariantType Then
                Select Case A.VariantType
                    Case EH_VariantType.Null : Return New VAR_Boolean(False)

                    Case EH_VariantType.Boolean
                        Dim VA As VAR_Boolean = A
                        Dim VB As VAR_Boolean = B
                        Return New VAR_Boolean(VA.Value <= VB.Value)

                    Case EH_VariantType.Double
                        Dim VA As VAR_Double = A
                        Dim VB As VAR_Double = B
                        Return New VAR_Boolean(VA.Value <= VB.Value)

                    Case EH_VariantType.Integer
                        Dim VA As VAR_Integer = A
                        Dim VB As VAR_Integer = B
                        Return New VAR_Boolean(VA.Value <= VB.Value)

                    Case EH_VariantType.String
                        Dim VA As VAR_String = A
                        Dim VB As VAR_String = B
                        Return New VAR_Boolean(VA.Value <= VB.Value)

                End Select
            ElseIf (A.VariantType = EH_VariantType.Double Or A.VariantType = EH_VariantType.Integer) AndAlso (B.VariantType = EH_VariantType.Double Or B.VariantType = EH_VariantType.Integer) Then

                Dim VA As Double = A.VariantToDouble
                Dim VB As Double = B.VariantToDouble
                Return New VAR_Boolean(VA <= VB)

            End If

            Throw New EH_SyntaxException(String.Format("Operator " & ChrW(&H2264) & " not defined for {0} and {1}", A.VariantType, B.VariantType))
        End Function

        ''' <summary>
        ''' Same type rules as Op_BinarySmallerThan, testing larger than or equal.
        ''' </summary>
        Protected Function Op_BinaryLargerThanOrEqual(ByVal A As IEH_ParserVariant, ByVal B As IEH_ParserVariant) As VAR_Boolean
            If A.VariantType = B.VariantType Then
                Select Case A.VariantType
                    Case EH_VariantType.Null : Return New VAR_Boolean(False)

                    Case EH_VariantType.Boolean
                        Dim VA As VAR_Boolean = A
                        Dim VB As VAR_Boolean = B
                        Return New VAR_Boolean(VA.Value >= VB.Value)

                    Case EH_VariantType.Double
                        Dim VA As VAR_Double = A
                        Dim VB As VAR_Double = B
                        Return New VAR_Boolean(VA.Value >= VB.Value)

                    Case EH_VariantType.Integer
                        Dim VA As VAR_Integer = A
                        Dim VB As VAR_Integer = B
                        Return New VAR_Boolean(VA.Value >= VB.Value)

                    Case EH_VariantType.String
                        Dim VA As VAR_String = A
                        Dim VB As VAR_String = B
                        Return New VAR_Boolean(VA.Value >= VB.Value)

                End Select
            ElseIf (A.VariantType = EH_VariantType.Double Or A.VariantType = EH_VariantType.Integer) AndAlso (B.VariantType = EH_VariantType.Double Or B.VariantType = EH_VariantType.Integer) Then

                Dim VA As Double = A.VariantToDouble
                Dim VB As Double = B.VariantToDouble
                Return New VAR_Boolean(VA >= VB)

            End If

            Throw New EH_SyntaxException(String.Format("Operator " & ChrW(&H2265) & " not defined for {0} and {1}", A.VariantType, B.VariantType))
        End Function

#End Region

#End Region

    End Class

End Namespace
