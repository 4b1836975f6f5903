' Emits an arithmetic series of Count numbers that starts at Start and grows by Step each time.
' SolveInstance reads the three inputs in registration order and stops on missing or invalid
' values. It then writes each number to output 0 in sequence.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Namespace FunctionComponents
Public Class Component_Series
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Series", "Series", _
                   "Create a series of numbers.", _
                   "Logic", "Sets")
    End Sub
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_DoubleParam("Start", "S", "First number in the series", 0.0, False)
        pManager.Register_DoubleParam("Step", "N", "Step size for each successive number", 1.0, False)
        pManager.Register_IntegerParam("Count", "C", "Number of values in the series", 10, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_DoubleParam("Series", "S", "Series of numbers")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim StartNumber As EH_Number = Nothing
        Dim StepSize As EH_Number = Nothing
        Dim Count As EH_Integer = Nothing

        If Not iData.GetData(0, StartNumber) Then Return
        If Not iData.GetData(1, StepSize) Then Return
        If Not iData.GetData(2, Count) Then Return

        If Not StartNumber.IsValid Then
            Return
        ElseIf Not StepSize.IsValid Then
            Return
        End If

        ' A negative count raises a warning, while a count of zero simply produces no output.
        If Count.Value < 0 Then
            AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Series with negative count ignored.")
            Return
        ElseIf Count.Value = 0 Then
            Return
        End If

        ' Each value is the previous value plus Step rather than Start + i × Step, so
        ' floating-point rounding in Step builds up along the series. Start 0, Step 0.5 and Count
        ' 4 give 0, 0.5, 1, 1.5. The value computed after the last output is never used.
        Dim fNumber As Double = StartNumber.Value
        For i As Integer = 1 To Count.Value
            iData.SetData(0, fNumber)
            fNumber += StepSize.Value
        Next


    End Sub

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Resources.Default_24x24_Series
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{E64C5FB1-845C-4ab1-8911-5F338516BA67}")
        End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription() As String
        Get
            Return Description & _
            " The numbers are spaced according to the {Step} value. If you need to distribute numbers inside a fixed numeric range, consider using the [Range] component instead."
        End Get
    End Property
End Class
End Namespace
