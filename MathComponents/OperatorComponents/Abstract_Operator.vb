' Defines a family of scalar components: a shared base class for operators that take two numbers
' and return one, several operator subclasses, and three stand-alone components that work on whole
' lists. In the base class, SolveInstance reads inputs 0 and 1, skips the solve if either is
' missing or invalid, and passes the two Double values to the subclass's PerformOperation. It
' writes whatever that returns to output 0. Subclasses supply only the operation, an icon and a
' fixed GUID, and a few replace the input registration but keep the same two-input order. The list
' components (sum, trimmed set, means) derive directly from EH_Component and do their own reading
' and writing.
Imports System
Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports System.Drawing
Imports System.Windows.Forms
Imports System.Linq

Namespace OperatorComponents

    ''' <summary>
    ''' Template base for two-input operators. Every concrete subclass must supply PerformOperation,
    ''' Icon_24x24 and ComponentGuid, and inherits the reading, validation and output writing done
    ''' in SolveInstance.
    ''' </summary>
    Public MustInherit Class Component_AbstractOperator : Inherits EH_Component


        ''' <summary>
        ''' Called at most once per SolveInstance, and only after both inputs were read and passed
        ''' IsValid. The returned Double is wrapped and sent to output 0 unchanged, so special
        ''' returns such as NaN or Double.MaxValue reach the output as they are.
        ''' </summary>
        Protected MustOverride Function PerformOperation(ByVal A As Double, ByVal B As Double) As Double

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Public Sub New(ByVal iName As String, ByVal iAbbreviation As String, ByVal iDescription As String, ByVal sCategory As String, ByVal sSubCategory As String)

            ' Each subclass hard-codes these five strings; the last two decide the category and
            ' subcategory the component is listed under.
            MyBase.New(iName, iAbbreviation, iDescription, sCategory, sSubCategory)

        End Sub

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)

            ' The order here fixes the input indices 0 and 1 that SolveInstance reads, so any
            ' override of this method must keep two inputs in the same order. The last argument is
            ' False here, where inputs are read with GetData, and True in the list components
            ' below, which read with GetDataList.
            pManager.Register_DoubleParam("First number", "A", "First number", False)
            pManager.Register_DoubleParam("Second number", "B", "Second number", False)

        End Sub

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)

            ' The single output at index 0 is the one SolveInstance writes with SetData(0, ...).
            pManager.Register_DoubleParam("Result", "R", "Result")

        End Sub

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

            ' Starts as Nothing and is filled by GetData. The IsValid call below is only reached
            ' after GetData reported success.
            Dim iA As EH_Number : iA = Nothing
            Dim iB As EH_Number : iB = Nothing

            ' A missing input ends the solve early, so output 0 gets no value for this call and
            ' PerformOperation is never run.
            If Not iData.GetData(Of EH_Number)(0, iA) Then Return
            If Not iData.GetData(Of EH_Number)(1, iB) Then Return

            ' An invalid number also skips the operation silently; no runtime message is added
            ' here, unlike the warnings some subclasses raise themselves.
            If Not iA.IsValid Then Return
            If Not iB.IsValid Then Return

            ' Inputs registered as integers by a subclass still arrive here as the Double Value of
            ' an EH_Number.
            Dim dResult As Double : dResult = PerformOperation(iA.Value, iB.Value)

            iData.SetData(0, New EH_Number(dResult))

        End Sub

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Public MustOverride Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        ''' <summary>
        ''' Each subclass returns a literal GUID, so all instances of one subclass report the same
        ''' id, and every class in this file uses a different literal.
        ''' </summary>
        Public MustOverride Overrides ReadOnly Property ComponentGuid() As System.Guid

    End Class

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Public Class Component_Summation : Inherits Component_AbstractOperator

        ''' <summary>
        ''' Registered under Scalar / Operators like most operators here; Max and Min go under Util
        ''' instead.
        ''' </summary>
        Public Sub New()

            MyBase.New("Addition", "Add", "Add two numbers.", "Scalar", "Operators")

        End Sub

        Protected Overrides Function PerformOperation(A As Double, B As Double) As Double

            ' Plain Double addition, e.g. A = 2.5 and B = 4 give 6.5; sums beyond the Double range
            ' become infinity rather than throwing.
            Return A + B

        End Function

        Public Overrides ReadOnly Property Icon_24x24 As Bitmap
            Get

                Return My.Resources.Default_24x24_Summation

            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get

                Return New System.Guid("{CAE37D1C-8146-4e0b-9CF1-14CB3E337B94}")

            End Get
        End Property
    End Class

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Public Class Component_Subtraction : Inherits Component_AbstractOperator

        Public Sub New()

            ' The abbreviation shown on the component is "Minus".
            MyBase.New("Subtraction", "Minus", "Subtract two numbers.", "Scalar", "Operators")

        End Sub

        Protected Overrides Function PerformOperation(A As Double, B As Double) As Double

            ' Order matters: input A minus input B, so A = 7 and B = 2 give 5, while swapping the
            ' wires gives -5.
            Return A - B

        End Function


        Public Overrides ReadOnly Property Icon_24x24 As Bitmap
            Get

                Return My.Resources.Default_24x24_Subtraction

            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get

                Return New System.Guid("{F4A20A34-97E6-4ff5-9B26-7F7ED7A1E333}")

            End Get
        End Property


    End Class

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Public Class Component_Multiplication : Inherits Component_AbstractOperator

        Public Sub New()

            MyBase.New("Multiplication", "Mult", "Multiply two numbers.", "Scalar", "Operators")

        End Sub


        Protected Overrides Function PerformOperation(A As Double, B As Double) As Double

            ' Double product, e.g. 3 × -1.5 = -4.5.
            Return A * B

        End Function


        Public Overrides ReadOnly Property Icon_24x24 As Bitmap
            Get

                Return My.Resources.Default_24x24_Multiplication

            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get

                Return New System.Guid("{3E6383E9-AF39-427b-801A-19CA916160FA}")

            End Get
        End Property
    End Class

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Public Class Component_Division : Inherits Component_AbstractOperator

        Public Sub New()

            MyBase.New("Division", "Div", "Divide two numbers.", "Scalar", "Operators")

        End Sub


        ''' <summary>
        ''' A zero divisor is handled before the division so the result is a finite number instead
        ''' of NaN or infinity.
        ''' </summary>
        Protected Overrides Function PerformOperation(A As Double, B As Double) As Double

            ' 0 / 0 returns 0, where plain Double division would give NaN.
            If A = 0 And B = 0 Then Return 0

            ' A negative number over zero returns Double.MinValue, the most negative finite
            ' Double, not negative infinity; e.g. -5 / 0 gives about -1.797E+308.
            If A < 0 And B = 0 Then Return Double.MinValue
            ' A positive number over zero returns the largest finite Double instead of positive
            ' infinity.
            If A > 0 And B = 0 Then Return Double.MaxValue

            ' Reached when B is not zero, e.g. 7 / 2 = 3.5. Both operands of each And above are
            ' plain comparisons, so evaluating both sides has no side effects.
            Return A / B

        End Function


        Public Overrides ReadOnly Property Icon_24x24 As Bitmap
            Get

                Return My.Resources.Default_24x24_Division

            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get

                Return New System.Guid("{EC875825-61E4-4c1c-A343-0E0CEE0B321B}")

            End Get
        End Property
    End Class

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Public Class Component_Max : Inherits Component_AbstractOperator

        Public Sub New()

            ' Unlike the arithmetic operators, Max and Min are listed under the Util subcategory.
            MyBase.New("Maximum", "Max", "Find the larger of two numbers.", "Scalar", "Util")

        End Sub


        Protected Overrides Function PerformOperation(A As Double, B As Double) As Double

            ' Math.Max returns NaN if either argument is NaN, so one NaN input gives a NaN result.
            Return Math.Max(A, B)

        End Function


        Public Overrides ReadOnly Property Icon_24x24 As Bitmap
            Get

                Return My.Resources.Default_24x24_Max

            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get

                Return New System.Guid("{E9B807A3-DD48-4c2c-BADA-E4F8E0EDBBDB}")

            End Get
        End Property
    End Class

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Public Class Component_Min : Inherits Component_AbstractOperator

        Public Sub New()

            MyBase.New("Minimum", "Min", "Find the lower of two numbers", "Scalar", "Util")

        End Sub


        Protected Overrides Function PerformOperation(A As Double, B As Double) As Double

            ' Same NaN behaviour as Max: Math.Min gives NaN when either argument is NaN.
            Return Math.Min(A, B)

        End Function

        Public Overrides ReadOnly Property Icon_24x24 As Bitmap
            Get

                Return My.Resources.Default_24x24_Min

            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get

                Return New System.Guid("{532B722D-9368-42ee-B99D-64A4732EE99A}")

            End Get
        End Property
    End Class

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Public Class Component_Power : Inherits Component_AbstractOperator

        Public Sub New()

            MyBase.New("Power", "Pow", "Raise a number to a power.", "Scalar", "Operators")

        End Sub


        ''' <summary>
        ''' Only names and descriptions change; both inputs remain Doubles at indices 0 and 1, so
        ''' the inherited SolveInstance still reads base from 0 and exponent from 1.
        ''' </summary>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)

            pManager.Register_DoubleParam("Base number", "A", "The base number to raise to a power", False)
            pManager.Register_DoubleParam("Exponent", "B", "The exponent of the operation", False)

        End Sub

        Protected Overrides Function PerformOperation(A As Double, B As Double) As Double

            ' E.g. A = 2 and B = 10 give 1024. A negative base with a fractional exponent, such as
            ' (-8)^(1/3), gives NaN rather than throwing.
            Return Math.Pow(A, B)

        End Function

        Public Overrides ReadOnly Property Icon_24x24 As Bitmap
            Get

                Return My.Resources.Default_24x24_MachtsVerheffen

            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get

                Return New System.Guid("{96C8C5F2-5F8E-4bb3-B19F-EB61D9CEFA46}")

            End Get
        End Property
    End Class

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Public Class Component_Modulus : Inherits Component_AbstractOperator

        Public Sub New()

            MyBase.New("Modulus", "Mod", "Divide two numbers and return only the remainder.", "Scalar", "Operators")

        End Sub


        ''' <summary>
        ''' Both inputs are registered as integers, but PerformOperation still receives Doubles and
        ''' rounds them itself below.
        ''' </summary>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)

            pManager.Register_IntegerParam("Base number", "A", "The base number", False)
            pManager.Register_IntegerParam("Modulus", "B", "The modulus", False)

        End Sub

        Protected Overrides Function PerformOperation(A As Double, B As Double) As Double

            ' Convert.ToInt32 rounds to the nearest integer with ties to even, so B = 0.4 or B =
            ' 0.5 both become 0 and take this branch, while B = 1.5 becomes 2. Without this check,
            ' integer Mod by zero would throw.
            If Convert.ToInt32(B) = 0 Then
                AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Modulus cannot be solved for a modulus that rounds to zero.")
                ' The warning is attached to the component, and NaN still flows to output 0
                ' through the base SolveInstance.
                Return Double.NaN
            End If
            ' Both values are rounded first, e.g. 7.6 Mod 3 becomes 8 Mod 3 = 2. The sign follows
            ' the dividend, so -7 Mod 3 = -1. Values outside the Int32 range make Convert.ToInt32
            ' throw an OverflowException.
            Return Convert.ToInt32(A) Mod Convert.ToInt32(B)

        End Function

        Public Overrides ReadOnly Property Icon_24x24 As Bitmap
            Get

                Return My.Resources.Default_24x24_Modulus

            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get

                Return New System.Guid("{481E1F0D-A945-4662-809D-F49D1A8F40BD}")

            End Get
        End Property
    End Class

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Public Class Component_NBaseLogarithm : Inherits Component_AbstractOperator

        Public Sub New()

            ' Listed under the Polynomials subcategory, unlike the other operators.
            MyBase.New("Log N", "LogN", "Return the N-base logarithm of a number.", "Scalar", "Polynomials")

        End Sub


        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)

            ' The value comes first (index 0, passed as A) and the base second (index 1, passed as
            ' B), even though this input's nickname is V.
            pManager.Register_DoubleParam("Number", "V", "Value", False)
            pManager.Register_DoubleParam("Base", "B", "Logarithm base", False)

        End Sub

        Protected Overrides Function PerformOperation(A As Double, B As Double) As Double

            ' Math.Log(value, base), e.g. Log(8, 2) = 3. Invalid pairs such as a negative value or
            ' a base of 1 return NaN rather than throwing, and that NaN is sent to the output.
            Return Math.Log(A, B)

        End Function

        Public Overrides ReadOnly Property Icon_24x24 As Bitmap
            Get

                Return My.Resources.Default_24x24_LogN

            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get

                Return New System.Guid("{7AB8D289-26A2-4dd4-B4AD-DF5B477999D8}")

            End Get
        End Property
    End Class


    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Public Class Component_MassAddition : Inherits EH_Component

        ''' <summary>
        ''' Stand-alone list component: it sums every item of one list input into a single number.
        ''' </summary>
        Public Sub New()

            MyBase.New("Mass Addition", "MA", "Perform mass addition of a list of numbers", "Scalar", "Util")

        End Sub

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)

            ' True here marks the input that SolveInstance reads as a whole list with GetDataList.
            pManager.Register_DoubleParam("Input", "I", "Input values for mass addition", True)

        End Sub

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)

            pManager.Register_DoubleParam("Result", "R", "Resulting of mass addition")

        End Sub

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

            ' Created empty and filled by GetDataList; if the read fails the solve ends with no
            ' output.
            Dim lNumbers As New List(Of EH_Number)
            If Not iData.GetDataList(Of EH_Number)(0, lNumbers) Then Return

            ' Starting at 0 means an empty but successfully read list outputs 0 instead of
            ' nothing.
            Dim dSumm As Double : dSumm = 0

            For Each iObject As EH_Number In lNumbers
                ' Unlike the operator base, no IsValid check is made, so every item's Value is
                ' added as it is.
                dSumm = dSumm + iObject.Value
            Next

            iData.SetData(0, New EH_Number(dSumm))

        End Sub

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get

                Return New System.Guid("{BB64B2FB-F87A-432f-86F8-393F4EE21310}")

            End Get
        End Property
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get

                Return My.Resources.Default_24x24_MassAddition

            End Get

        End Property
    End Class


    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Public Class Component_Truncate : Inherits EH_Component

        ''' <summary>
        ''' Removes a share of the smallest and largest values from a list and outputs the remaining
        ''' middle items in sorted order.
        ''' </summary>
        Public Sub New()

            MyBase.New("Truncate", "Trunc", "Perform truncation of numerical extremes", "Scalar", "Util")

        End Sub

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)

            pManager.Register_DoubleParam("Input", "I", "Input values for mass addition", True)
            ' The description gives the expected range 0.0 to 1.0; SolveInstance clamps values
            ' outside it rather than rejecting them.
            pManager.Register_DoubleParam("Truncation factor", "t", "Truncation factor. Must be between 0.0 (no trucation) and 1.0 (full truncation)", 0.0, False)

        End Sub

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)

            pManager.Register_DoubleParam("Result", "T", "Truncated set")

        End Sub

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

            Dim lNumbers As New List(Of EH_Number)
            Dim iTrunc As EH_Number : iTrunc = Nothing

            ' Both reads must succeed, or nothing is output.
            If Not iData.GetDataList(Of EH_Number)(0, lNumbers) Then Return
            If Not iData.GetData(Of EH_Number)(1, iTrunc) Then Return

            ' An empty list produces no output.
            If lNumbers.Count = 0 Then Return

            ' Sorting a copy leaves lNumbers, the list GetDataList filled, in its original order.
            Dim lSorted As New List(Of EH_Number)(lNumbers.Count)
            lSorted.AddRange(lNumbers)

            Dim dFact As Double : dFact = iTrunc.Value
            ' These two steps clamp the factor to 0 through 1, e.g. -0.2 becomes 0 and 1.7 becomes
            ' 1.
            dFact = Math.Max(dFact, 0)
            dFact = Math.Min(dFact, 1)

            ' Full truncation removes everything, so the method returns without setting any
            ' output.
            If dFact = 1.0 Then Return

            ' The number of items dropped from each end is half the factor times the count,
            ' rounded to nearest with ties to even. E.g. 10 items and t = 0.3 give 1.5, which
            ' rounds to 2, so indices 2 to 7 remain; t = 0.1 gives 0.5, which rounds to 0, so
            ' nothing is dropped.
            Dim iCap As Integer = Convert.ToInt32(dFact * 0.5 * lSorted.Count)
            ' Sorting uses the default ordering of EH_Number, which decides which items count as
            ' the extremes.
            lSorted.Sort()

            ' SetData is called once for each kept item, always at index 0. If 2 × iCap reaches
            ' the count, the loop never runs; e.g. 3 items and t = 0.99 give iCap = 1, keeping
            ' only the middle item.
            For I As Integer = iCap To lSorted.Count - 1 - iCap
                iData.SetData(0, lSorted(I))
            Next

        End Sub

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get

                Return New System.Guid("{A8DE2000-073D-412d-A0B2-3A4894BA71F8}")

            End Get
        End Property
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get

                Return My.Resources.Default_24x24_BoxPlot

            End Get

        End Property
    End Class

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Public Class Component_Average : Inherits EH_Component

        Public Sub New()

            ' Outputs three means of one list, each of which can be skipped on its own when the
            ' data does not allow it.
            MyBase.New("Mean", "Mean", "Solves statistical means and averages for a set of numbers", "Scalar", "Util")

        End Sub

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)

            pManager.Register_DoubleParam("Input", "I", "Input values for mean calculation", True)

        End Sub

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)

            pManager.Register_DoubleParam("Arithmetic mean", "AM", "Arithmetic mean (average) of all input values")
            pManager.Register_DoubleParam("Geometric mean", "GM", "Geometric mean of all input values")
            pManager.Register_DoubleParam("Harmonic mean", "HM", "Harmonic mean of all input values")

        End Sub

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

            Dim lNumbers As New List(Of EH_Number)
            If Not iData.GetDataList(Of EH_Number)(0, lNumbers) Then Return
            ' Returning on an empty list avoids dividing by a zero count in all three means.
            If lNumbers.Count = 0 Then Return

            Dim dArS As Double : dArS = 0
            For Each iObject As EH_Number In lNumbers
                dArS += iObject.Value
            Next
            ' Arithmetic mean: sum over count, e.g. {1, 2, 4} gives 7 / 3 ≈ 2.333.
            iData.SetData(0, dArS / lNumbers.Count)


            ' The geometric mean is built from a sum of logarithms and one Exp at the end rather
            ' than a running product, which avoids overflow on long lists. For {1, 2, 4} the sum
            ' is ln 8, and exp(ln 8 / 3) = 2.
            Dim dGeS As Double : dGeS = 0
            For Each iObject As EH_Number In lNumbers
                ' A single zero or negative value skips the geometric output (index 1 stays unset)
                ' and jumps straight to the harmonic mean.
                If iObject.Value <= 0 Then
                    AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Geometric mean cannot be solved for sets containing zeroes or negatives.")
                    GoTo Lbl_HarMean
                End If
                dGeS += Math.Log(iObject.Value)
            Next
            iData.SetData(1, Math.Exp(dGeS / lNumbers.Count))

' Target of the GoTo above; the harmonic mean is computed whether or not the geometric mean
' succeeded.
Lbl_HarMean:    Dim dHaS As Double : dHaS = 0

            For Each iObject As EH_Number In lNumbers
                ' Any value below this threshold, including zero and all negatives, ends the
                ' method. At that point only outputs that were already set keep their values, and
                ' index 2 stays unset.
                If iObject.Value < 4.94E-321 Then
                    AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Harmonic mean cannot be solved for sets containing zeroes or negatives.")
                    Return
                End If
                dHaS += 1 / iObject.Value
            Next
            ' Harmonic mean as count over the sum of reciprocals: {1, 2, 4} gives 1 + 0.5 + 0.25 =
            ' 1.75, and 3 / 1.75 ≈ 1.714.
            iData.SetData(2, lNumbers.Count / dHaS)

        End Sub


        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get

                Return New System.Guid("{0BB7682F-333C-4bb7-B6FE-91ED2C886100}")

            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get

                Return My.Resources.Default_24x24_Average

            End Get
        End Property

    End Class


End Namespace
