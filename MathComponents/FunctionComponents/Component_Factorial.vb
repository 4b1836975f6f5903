' Computes the factorial of an integer input with 64-bit arithmetic and reports overflow as a
' runtime error instead of producing a value. Negative inputs are multiplied up toward -1, which
' gives a signed product.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Data

Imports Grasshopper.Kernel.Types

Namespace FunctionComponents
    Public Class Component_Factorial
        Inherits Grasshopper.Kernel.EH_Component

#Region " Component Info "
        Public Sub New()
            MyBase.New("Factorial", "Fac", _
                       "Returns the factorial of an integer.", _
                       "Scalar", "Polynomials")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_Factorial
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{80DA90E3-3EA9-4cfe-B7CC-2B6019F850E3}")
            End Get
        End Property
#End Region

#Region " Input and Output "

        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
            pManager.Register_IntegerParam("Number", "N", "Input integer", False)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
            pManager.Register_IntegerParam("Factorial", "F", "Factorial of {N}")
        End Sub
#End Region

#Region " Solution "
        Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)

            Dim eh_N As EH_Integer = Nothing
            If Not iData.GetData(Of EH_Integer)(0, eh_N) Then Return
            If Not eh_N.IsValid Then Return

            ' Widening to Long lets results up to 20! = 2432902008176640000 fit; 21! exceeds the
            ' Long range.
            Dim Ni As Long = eh_N.Value  '--> Perform all operations with 64-bit integer
            Try
                ' 0! is 1 by definition; inputs 1 and -1 skip their loops and are returned
                ' unchanged.
                If Ni = 0 Then
                    iData.SetData(0, 1%)
                    Return
                ElseIf Ni > 0 Then
                    ' Multiplies downward in place: N = 4 gives 4*3*2*1 = 24.
                    For n As Long = Ni - 1 To 1 Step -1
                        Ni = Ni * n
                    Next n
                ElseIf Ni < 0 Then
                    ' Multiplies upward to -1: N = -3 gives -3*-2*-1 = -6 and N = -4 gives 24, so
                    ' the sign follows the parity of N.
                    For n As Long = Ni + 1 To -1
                        Ni = Ni * n
                    Next n
                End If
            Catch ex As Exception
                AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Factorial resulted in mathematical overflow (" & eh_N.Value & "!)")
                Return
            End Try
            iData.SetData(0, Ni)
        End Sub
#End Region

    End Class
End Namespace
