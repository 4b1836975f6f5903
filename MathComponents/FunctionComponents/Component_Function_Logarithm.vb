' Defines five one-input numeric functions on top of Component_AbstractFunction: base-10 and
' natural logarithms, and powers of e, 2 and 10. Each class supplies only naming, icon, GUID and a
' PerformOperation body. Reading the input and writing the output happen in the base class,
' including the rule that NaN results are dropped.
Namespace FunctionComponents
    Public Class Component_Log
        Inherits Component_AbstractFunction

        Public Sub New()
            ' All five components share the Scalar > Polynomials category, passed explicitly
            ' because this base class does not fix one.
            MyBase.New("Logarithm", "Log", "Compute the Base-10 logarithm of a number.", "Scalar", "Polynomials")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_Log
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{D0787F37-D976-48c9-A4B0-29D6C4059CF3}")
            End Get
        End Property

        Protected Overrides Function PerformOperation(ByVal x As Double) As Double
            ' 100 gives 2 and 0.001 gives -3; 0 gives negative infinity, which is passed on, while
            ' a negative input gives NaN and so produces no output.
            Return Math.Log10(x)
        End Function
    End Class
    Public Class Component_Ln
        Inherits Component_AbstractFunction

        Public Sub New()
            MyBase.New("Natural logarithm", "Ln", "Compute the natural logarithm of a number.", "Scalar", "Polynomials")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_Ln
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{8B62751F-6FB4-4d03-A238-11AD6DB7483E}")
            End Get
        End Property

        Protected Overrides Function PerformOperation(ByVal x As Double) As Double
            ' Math.E gives 1 and 1 gives 0; as with Log10, 0 gives negative infinity and negative
            ' inputs give NaN, which the base class drops.
            Return Math.Log(x)
        End Function
    End Class

    Public Class Component_EPower
        Inherits Component_AbstractFunction

        Public Sub New()
            MyBase.New("Power of E", "Eº", "Raise e to the power of N.", "Scalar", "Polynomials")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_Emacht
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{5F212B16-82A0-4699-BE4C-11529A9810AE}")
            End Get
        End Property

        Protected Overrides Function PerformOperation(ByVal x As Double) As Double
            ' 1 gives about 2.71828 and 0 gives 1; very large inputs overflow to positive infinity
            ' rather than NaN, so they still reach the output.
            Return Math.Pow(Math.E, x)
        End Function
    End Class
    Public Class Component_2Power
        Inherits Component_AbstractFunction

        Public Sub New()
            MyBase.New("Power of 2", "2º", "Raise 2 to the power of N.", "Scalar", "Polynomials")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_TweeMacht
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{A8BC9C24-1BCE-4b92-B7BA-ABCED2457C22}")
            End Get
        End Property

        Protected Overrides Function PerformOperation(ByVal x As Double) As Double
            ' 10 gives 1024 and -1 gives 0.5; fractional exponents work too, so 0.5 gives about
            ' 1.41421.
            Return Math.Pow(2, x)
        End Function
    End Class


    Public Class Component_10Power
        Inherits Component_AbstractFunction

        Public Sub New()
            MyBase.New("Power of 10", "10º", "Raise 10 to the power of N.", "Scalar", "Polynomials")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_TienMacht
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{ED766861-662D-4462-90F6-29F87F8529CF}")
            End Get
        End Property

        Protected Overrides Function PerformOperation(ByVal x As Double) As Double
            ' 3 gives 1000 and -2 gives 0.01; results are never negative, and very negative
            ' exponents underflow toward 0.
            Return Math.Pow(10, x)
        End Function
    End Class
End Namespace
