Option Strict On

Namespace Kernel

  Public NotInheritable Class EH_MathUtil

#Region "Cstor"
    ''' <summary>
    ''' This is a utility class. 
    ''' Only static methods are available from this class.
    ''' </summary>
    Private Sub New()

    End Sub

#End Region

#Region "Integer Functions"
    ''' <summary>
    ''' Wraps the given index X to the range [0..upper).
    ''' Modular arithmatic is performed so that -1 maps to Upper-1
    ''' </summary>
    ''' <param name="X">Integer index to be wrapped.</param>
    ''' <param name="upper">Non inclusive upper bounds. This is the modulo of the range.</param>
    ''' <returns>[0..upper)</returns>
    ''' <remarks>For any X, the relation EH_Math.WrapIndex(X+Upper, Upper)=EH_Math.WrapIndex(X, Upper) holds.</remarks>
    Public Shared Function WrapInteger(ByVal X As Integer, ByVal upper As Integer) As Integer
      Return WrapInteger(X, 0, upper)
    End Function
    ''' <summary>
    ''' Wraps the given index X to the range [L..U)
    ''' </summary>
    ''' <param name="X">Integer parameter to be wrapped.</param>
    ''' <param name="lower">Inclusive lower bounds. This is the arithmatic origin.</param>
    ''' <param name="upper">Non inclusive upper bounds. This is the modulo of the range.</param>
    ''' <returns>[lower..upper)</returns>
    ''' <remarks></remarks>
    Public Shared Function WrapInteger(ByVal X As Integer, ByVal lower As Integer, ByVal upper As Integer) As Integer
      ' Values already in range return unchanged without floating-point work.
      If X >= lower AndAlso X < upper Then Return X

      Dim m As Integer = upper - lower
      ' An empty range maps every input to lower.
      If m = 0 Then Return lower

      ' Wraps via the fractional part of (X-lower)/m. Example: range [0,5), X=-1: test -0.2,
      ' result 5 - 1 = 4; X=7: test 1.4, result 2.
      Dim test As Double = (X - lower) / m
      Dim frac As Double = Math.Abs(test - Fix(test))
      If test < 0 Then
        ' Exact negative multiples map to lower, not upper.
        If frac = 0.0 Then Return lower
        ' Convert.ToInt32 rounds to nearest, absorbing floating-point error in m*frac.
        Return Convert.ToInt32(upper - m * frac)
      Else
        Return Convert.ToInt32(lower + m * frac)
      End If
    End Function

#End Region

  End Class

End Namespace
