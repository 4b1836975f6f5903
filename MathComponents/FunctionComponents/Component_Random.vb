' Generates N pseudo-random numbers spread uniformly over a numeric domain, optionally rounded to
' whole numbers. SolveInstance reads the domain, count, seed and integer flag in registration
' order. It turns a decreasing domain into an increasing copy, then draws one value per iteration
' from a System.Random seeded with the input, so the same seed gives the same sequence.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Namespace FunctionComponents
Public Class Component_Random

    Inherits EH_Component

    Public Sub New()
        MyBase.New("Random", "Random", _
                   "Generate a list of pseudo random numbers.", _
                   "Logic", "Sets")
    End Sub
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_IntervalParam("Range", "R", "Domain of random numeric range", New OnInterval(0.0, 1.0), False)
        pManager.Register_IntegerParam("Number", "N", "Number of random values", 1, False)
        pManager.Register_IntegerParam("Seed", "S", "Seed of random engine", 2, False)
        pManager.Register_BooleanParam("Integers", "I", "Limit to integers only", False, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_DoubleParam("Range", "R", "Range of random numbers")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim Domain As EH_Interval = Nothing
        Dim Integers As EH_Boolean = Nothing
        Dim Count As EH_Integer = Nothing
        Dim Seed As EH_Integer = Nothing

        If Not iData.GetData(0, Domain) Then Return
        If Not iData.GetData(1, Count) Then Return
        If Not iData.GetData(2, Seed) Then Return
        If Not iData.GetData(3, Integers) Then Return

        If Not Domain.IsValid Then Return
        ' A count of zero or below ends the solve silently, with no warning.
        If Count.Value <= 0 Then Return
        ' A reversed domain is flipped on a duplicate rather than on the interval read from input.
        If Not Domain.Value.IsIncreasing Then
            Domain = Domain.DuplicateInterval
            Domain.Value.MakeIncreasing()
        End If

        Dim rnd As New Random(Seed.Value)

        For i As Integer = 1 To Count.Value
            ' NextDouble lies in [0, 1), so values run from the domain start up to, but not
            ' including, its end. A domain from 2 to 5 with a draw of 0.5 gives 2 + 0.5 × 3 = 3.5.
            Dim fRandom As Double = Domain.Value.m_t(0) + rnd.NextDouble * Domain.Value.Length
            ' Convert.ToInt32 rounds to the nearest integer and sends ties to the even neighbour,
            ' so the result can equal the domain end. For example, 4.6 becomes 5 and 2.5 becomes
            ' 2.
            If Integers.Value = True Then fRandom = Convert.ToInt32(fRandom)
            iData.SetData(0, New EH_Number(fRandom))
        Next


    End Sub

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Resources.Default_24x24_RandomEngine
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{B7E4E0EF-A01D-48c4-93BE-2A12D4417E22}")
        End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription() As String
        Get
            Return Description & _
            " The number sequence is unique but stable for each seed value." & _
            " If you do not like a random distribution, try different seed values."
        End Get
    End Property
End Class
End Namespace
