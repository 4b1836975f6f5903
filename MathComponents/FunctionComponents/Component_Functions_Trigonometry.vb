Namespace FunctionComponents
    ''' <summary>
    ''' All trigonometry inputs and outputs are in radians. Infinite input to Sin, Cos or Tan gives
    ''' NaN, so no output.
    ''' </summary>
    Public Class Component_Sin
        Inherits Component_AbstractFunction

        Public Sub New()
            ' Every component in this file passes "Scalar" and "Trig" as its last two constructor
            ' arguments, so they are grouped together.
            MyBase.New("Sine", "Sin", _
                       "Compute the sine of an angle.", _
                       "Scalar", "Trig")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_Sin
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{ECEE923B-1B93-4cf2-ACD6-680835503437}")
            End Get
        End Property

        ''' <summary>
        ''' The result lies in -1 to 1. Math.Sin(Math.PI) gives about 1.22e-16 rather than exactly
        ''' 0, because Math.PI only approximates pi.
        ''' </summary>
        Protected Overrides Function PerformOperation(ByVal x As Double) As Double
            Return Math.Sin(x)
        End Function
    End Class
    Public Class Component_Cos
        Inherits Component_AbstractFunction

#Region " Component Info "
        Public Sub New()
            MyBase.New("Cosine", "Cos", _
                       "Compute the cosine of an angle.", _
                       "Scalar", "Trig")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_Cos
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{12278A4B-C131-4735-A3EE-BCB783083856}")
            End Get
        End Property
#End Region
#Region " Override "
        ''' <summary>
        ''' Math.Cos(Math.PI / 2) gives about 6.12e-17, not 0, for the same reason that pi/2 is not
        ''' exactly representable.
        ''' </summary>
        Protected Overrides Function PerformOperation(ByVal x As Double) As Double
            Return Math.Cos(x)
        End Function
#End Region

    End Class
    Public Class Component_Tan
        Inherits Component_AbstractFunction

#Region " Component Info "
        Public Sub New()
            MyBase.New("Tangent", "Tan", _
                       "Compute the tangent of an angle.", _
                       "Scalar", "Trig")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_Tan
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{002B2FEB-5D1B-41ea-913F-9F203C615792}")
            End Get
        End Property
#End Region
#Region " Override "
        ''' <summary>
        ''' Math.Tan(Math.PI / 2) returns about 1.633e16, a large finite value, so the infinity
        ''' clamps below seldom change the result. Tan(pi/4) gives about 1 and tan(-pi/4) about -1.
        ''' </summary>
        Protected Overrides Function PerformOperation(ByVal x As Double) As Double
            Dim D As Double = 0.0
            Try
                D = Math.Tan(x)
                ' Infinities are clamped to finite extremes. Double.MinValue is the most negative
                ' finite double, not the smallest positive one.
                If Double.IsPositiveInfinity(D) Then Return Double.MaxValue
                If Double.IsNegativeInfinity(D) Then Return Double.MinValue
                Return D
            Catch ex As Exception
                ' Any exception raised by the call becomes NaN instead of leaving the method.
                Return Double.NaN
            End Try
        End Function
#End Region

    End Class
    Public Class Component_ASin
        Inherits Component_AbstractFunction

#Region " Component Info "
        Public Sub New()
            MyBase.New("ArcSine", "ASin", _
                       "Compute the angle whose sine is the specified number.", _
                       "Scalar", "Trig")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_ASin
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{22BBA82D-32E8-448c-A59C-F054C8843EE3}")
            End Get
        End Property
#End Region
#Region " Override "
        ''' <summary>
        ''' The result lies in -pi/2 to pi/2. Inside -1 to 1 both snap tests fail and Math.Asin runs
        ''' on the value as given, and a NaN input fails every comparison and yields NaN.
        ''' </summary>
        Protected Overrides Function PerformOperation(ByVal x As Double) As Double
            ' Values past -1 or 1 by less than 0.001 are snapped to the bound, so rounding noise
            ' like 1.0000000002 gives pi/2. A value of 1.002 still gives NaN and no output.
            If x < -1 AndAlso Math.Abs(-1 - x) < 1E-3 Then Return Math.Asin(-1)
            If x > 1 AndAlso Math.Abs(x - 1) < 1E-3 Then Return Math.Asin(1)
            ' An input of 0.5 gives about 0.523599, which is pi/6.
            Return Math.Asin(x)
        End Function
#End Region

    End Class
    Public Class Component_ACos
        Inherits Component_AbstractFunction

#Region " Component Info "
        Public Sub New()
            MyBase.New("ArcCosine", "ACos", _
                       "Compute the angle whose cosine is the specified number.", _
                       "Scalar", "Trig")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_ACos
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{CFC280BB-332A-4828-BB4E-ACA6D88859AA}")
            End Get
        End Property
#End Region
#Region " Override "
        ''' <summary>
        ''' The result lies in 0 to pi, and it decreases as x rises. An input of 0 gives about
        ''' 1.570796, which is pi/2.
        ''' </summary>
        Protected Overrides Function PerformOperation(ByVal x As Double) As Double
            ' Same snapping as ArcSine: -1.0005 gives pi and 1.0005 gives 0. Anything farther out
            ' gives NaN and no output.
            If x < -1 AndAlso Math.Abs(-1 - x) < 1E-3 Then Return Math.Acos(-1)
            If x > 1 AndAlso Math.Abs(x - 1) < 1E-3 Then Return Math.Acos(1)
            ' An input of 0.5 gives about 1.047198, which is pi/3. A NaN input skips both snap
            ' tests and returns NaN.
            Return Math.Acos(x)
        End Function
#End Region

    End Class
    Public Class Component_ATan
        Inherits Component_AbstractFunction
#Region " Component Info "
        Public Sub New()
            MyBase.New("ArcTangent", "ATan", _
                       "Compute the angle whose tangent is the specified number.", _
                       "Scalar", "Trig")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_ATan
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{7B312903-4782-438f-AA37-BA43F5083460}")
            End Get
        End Property
#End Region
#Region " Override "
        ''' <summary>
        ''' An input of 1 gives about 0.785398, which is pi/4. Infinite inputs give exactly pi/2 or
        ''' -pi/2 from Math.Atan, and NaN gives NaN.
        ''' </summary>
        Protected Overrides Function PerformOperation(ByVal x As Double) As Double
            ' Accepts any finite number; the result lies strictly between -pi/2 and pi/2.
            Return Math.Atan(x)
        End Function
#End Region

    End Class
End Namespace
