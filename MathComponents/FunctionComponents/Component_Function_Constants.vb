Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Data

Imports Grasshopper.Kernel.Types

Namespace FunctionComponents
    ''' <summary>
    ''' The constant components replace the base input with a "Factor" input that defaults to 1.0,
    ''' so an unconnected component outputs the constant itself.
    ''' </summary>
    Public Class Component_Pi
        Inherits Component_AbstractFunction

        ''' <summary>
        ''' The constructor passes name, nickname and description, then "Scalar" and "Constants" as
        ''' its last two arguments; Phi, E and Epsilon pass the same pair, so all four constant
        ''' components are grouped together.
        ''' </summary>
        Public Sub New()
            MyBase.New("Pi", "Pi", "Returns a factor of Pi.", "Scalar", "Constants")
        End Sub

        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_Pi
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                ' The Guid is a fixed literal, so every call returns the same identity, and each
                ' class in this file returns a different one.
                Return New System.Guid("{0D2CCFB3-9D41-4759-9452-DA6A522C3EAA}")
            End Get
        End Property

        ''' <summary>
        ''' The Factor input is registered here, and MyBase.RegisterInputParams is not called, so it
        ''' is the only input this component registers.
        ''' </summary>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
            pManager.Register_DoubleParam("Factor", "N", "Factor to be multiplied by Pi", 1.0, False)
        End Sub

#Region " Operations "
        ''' <summary>
        ''' Multiplies the factor by Math.PI. A factor of 2 gives about 6.283185, -1 gives about
        ''' -3.141593, and 0 gives 0.
        ''' </summary>
        Protected Overrides Function PerformOperation(ByVal x As Double) As Double
            Dim D As Double = 0.0
            D = (x * Math.PI)
            ' Only a factor above about Double.MaxValue / pi in size reaches infinity here. It is
            ' then clamped to the finite extreme of the same sign.
            If Double.IsPositiveInfinity(D) Then Return Double.MaxValue
            If Double.IsNegativeInfinity(D) Then Return Double.MinValue
            ' A NaN factor gives a NaN product, which fails both infinity tests and is returned
            ' unchanged.
            Return D
        End Function
#End Region
    End Class
    Public Class Component_Phi
        Inherits Component_AbstractFunction

        Public Sub New()
            MyBase.New("Golden Ratio", "Phi", "Returns a factor of the golden ratio (Phi).", "Scalar", "Constants")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_GoldenRatioPhi
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{CB22D3ED-93D8-4629-BDF2-C0C7C25AFD2C}")
            End Get
        End Property

        ''' <summary>
        ''' Registration follows the same pattern as Pi, with a default of 1.0, so an unconnected
        ''' component returns about 1.618034.
        ''' </summary>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
            pManager.Register_DoubleParam("Factor", "N", "Factor to be multiplied by Phi", 1.0, False)
        End Sub

#Region " Operations "
        Protected Overrides Function PerformOperation(ByVal x As Double) As Double
            Dim D As Double = 0.0
            ' Phi is computed as 0.5 * (1 + sqrt 5), about 1.618034, so a factor of 2 gives
            ' 3.236068.
            D = (x * 0.5 * (1.0 + Math.Sqrt(5.0)))
            ' A factor of -1 gives about -1.618034. Only a factor larger in size than about
            ' Double.MaxValue / 1.618 overflows, and it is then clamped to the finite extreme of
            ' the same sign.
            If Double.IsPositiveInfinity(D) Then Return Double.MaxValue
            If Double.IsNegativeInfinity(D) Then Return Double.MinValue
            Return D
        End Function
#End Region
    End Class
    Public Class Component_E
        Inherits Component_AbstractFunction

        Public Sub New()
            MyBase.New("Natural logarithm", "E", "Returns a factor of the natural number (e).", "Scalar", "Constants")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_e
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{B6CAC37C-21B9-46c6-BD0D-17FF67796578}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
            pManager.Register_DoubleParam("Factor", "N", "Factor to be multiplied by e", 1.0, False)
        End Sub

#Region " Operations "
        ''' <summary>
        ''' Because x is passed ByVal, scaling it in place leaves the caller's value untouched, and
        ''' the method needs no local.
        ''' </summary>
        Protected Overrides Function PerformOperation(ByVal x As Double) As Double
            ' A factor of 2 gives about 5.436564.
            x *= Math.E
            ' A factor of -1 gives about -2.718282, and a NaN factor falls through both tests and
            ' is returned as NaN.
            If Double.IsPositiveInfinity(x) Then Return Double.MaxValue
            If Double.IsNegativeInfinity(x) Then Return Double.MinValue
            Return x
        End Function
#End Region
    End Class
    Public Class Component_Epsilon
        Inherits Component_AbstractFunction

        Public Sub New()
            MyBase.New("Epsilon", "Eps", "Returns a factor of double precision floating point epsilon.", "Scalar", "Constants")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_Epsilon
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{DEADF87D-99A6-4980-90C3-F98350AA6F0F}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
            pManager.Register_DoubleParam("Factor", "N", "Factor to be multiplied by epsilon", 1.0, False)
        End Sub

#Region " Operations "
        ''' <summary>
        ''' The largest finite factor, Double.MaxValue, gives only about 8.88e-16 (2^1024 times
        ''' 2^-1074 is 2^-50), so no finite factor moves the result far from zero. A negative factor
        ''' gives a negative multiple.
        ''' </summary>
        Protected Overrides Function PerformOperation(ByVal x As Double) As Double
            ' Double.Epsilon is the smallest positive subnormal double, about 4.94e-324, not the
            ' 2.22e-16 machine epsilon. Products round to multiples of it: a factor of 0.4 gives 0
            ' and 0.6 gives 4.94e-324. Only an infinite factor can reach the clamps below.
            x *= Double.Epsilon
            If Double.IsPositiveInfinity(x) Then Return Double.MaxValue
            If Double.IsNegativeInfinity(x) Then Return Double.MinValue
            Return x
        End Function
#End Region
    End Class
End Namespace
