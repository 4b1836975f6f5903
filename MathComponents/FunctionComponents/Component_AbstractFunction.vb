' Provides a template for one-in, one-out numeric components: it registers a Double input x and a
' Double output y, reads the number, and passes it to the subclass's PerformOperation. Missing or
' invalid input ends the solve with no output.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace FunctionComponents
    Public MustInherit Class Component_AbstractFunction
        Inherits Grasshopper.Kernel.EH_Component

#Region " Component Info "
        Public Sub New(ByVal iName As String, ByVal iAbbreviation As String, ByVal iDescription As String, ByVal sCategory As String, ByVal sSubCategory As String)
            MyBase.New(iName, iAbbreviation, iDescription, sCategory, sSubCategory)
        End Sub
        Public MustOverride Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Public MustOverride Overrides ReadOnly Property ComponentGuid() As System.Guid
#End Region

#Region " Input and Output "
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
            pManager.Register_DoubleParam("Input", "x", "Input value", False)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
            pManager.Register_DoubleParam("Output", "y", "Output value")
        End Sub
#End Region

#Region " Solution "
        ''' <summary>
        ''' Subclasses return the mapped value; returning Double.NaN means no output is produced for
        ''' that input.
        ''' </summary>
        Protected MustOverride Function PerformOperation(ByVal x As Double) As Double

        Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
            Dim eh_X As EH_Number = Nothing
            If Not iData.GetData(Of EH_Number)(0, eh_X) Then Return
            If Not eh_X.IsValid Then Return

            Dim Y As Double = PerformOperation(eh_X.Value)
            ' NaN results are dropped without a message, but infinities are not NaN and still
            ' reach the output.
            If Not Double.IsNaN(Y) Then
                iData.SetData(0, New EH_Number(Y))
                Return
            End If
        End Sub
#End Region

    End Class
End Namespace
