' Produces a Fibonacci-style series of N numbers from two seeds chosen by the user, where each
' value after the second is the sum of the two before it. The constructor names the component and
' files it under Logic > Sets. The two register methods declare three inputs (seed A, seed B,
' count) and one output. SolveInstance reads the inputs by index in that same order and then hands
' the values one by one to output 0. The remaining properties supply the icon, a fixed identifier
' and the help text.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace FunctionComponents
Public Class Component_Fibonacci
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Fibonacci", "Fib", _
                   "Creates a Fibonacci sequence.", _
                   "Logic", "Sets")
    End Sub
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_DoubleParam("Seed A", "A", "First seed number of the sequence", 0.0, False)
        pManager.Register_DoubleParam("Seed B", "B", "Second seed number of the sequence", 1.0, False)
        pManager.Register_IntegerParam("Number", "N", "Number of values in the sequence", 10, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_DoubleParam("Series", "S", "First N numbers in this Fibonacci sequence")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim SeedA As EH_Number = Nothing
        Dim SeedB As EH_Number = Nothing
        Dim Count As EH_Integer = Nothing

        ' Inputs are read by the index they were registered at. If any fetch fails or any value is
        ' invalid, the method returns without producing output.
        If Not iData.GetData(0, SeedA) Then Return
        If Not iData.GetData(1, SeedB) Then Return
        If Not iData.GetData(2, Count) Then Return

        If Not SeedA.IsValid Then Return
        If Not SeedB.IsValid Then Return
        If Not Count.IsValid Then Return

        ' A negative count raises a warning, while a count of zero returns silently with nothing
        ' written.
        If Count.Value < 0 Then
            AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Sequence cannot have a negative length.")
            Return
        ElseIf Count.Value = 0 Then
            Return
        End If

        Dim fCurrent As Double = SeedA.Value
        Dim fNext As Double = SeedB.Value

        ' A count of 1 emits only seed A. A count of 2 emits both seeds, and the loop below does
        ' not run because it starts at 3.
        iData.SetData(0, fCurrent)
        If Count.Value > 1 Then iData.SetData(0, fNext)

        ' The pair shifts forward without a temporary variable: after fNext += fCurrent, the
        ' expression fNext - fCurrent equals the old fNext. With seeds 0 and 1 the pair goes (0,1)
        ' → (1,1) → (1,2) → (2,3), so N = 5 gives 0, 1, 1, 2, 3.
        For i As Integer = 3 To Count.Value
            fNext += fCurrent
            fCurrent = fNext - fCurrent
            iData.SetData(0, fNext)
        Next

    End Sub


    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Resources.Default_24x24_Fibonacci
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{FE99F302-3D0D-4389-8494-BD53F7935A02}")
        End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription() As String
        Get
            Return Description & _
            " A <A href=""http://en.wikipedia.org/wiki/Fibonacci_number"" title=""Fibonacci on Wikipedia"" target=""_blank"">Fibonacci sequence</A> is a series of " & _
            "numbers where each value is the sum of the previous two. Since the first two values do not have " & _
            "sufficient predecessors, they are set manually. The default series uses either {0, 1} or {1, 1} as the Seed values."
        End Get
    End Property
End Class
End Namespace
