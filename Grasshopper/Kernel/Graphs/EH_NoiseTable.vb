Namespace Kernel.Graphs

  ''' <summary>
  ''' Fixed lattice of noise values in [0, 1) for EH_PerlinGraph. The table repeats every 256
  ''' lattice points and is the same in every session, so a saved graph draws the same curve.
  ''' </summary>
  Public NotInheritable Class EH_NoiseTable

    Private Shared ReadOnly m_table As Double() = CreateTable()

    Private Sub New()
    End Sub

    Private Shared Function CreateTable() As Double()
      Dim table(255) As Double
      For i As Integer = 0 To 255
        ' Integer hash of the lattice index, reduced to 31 bits and scaled to [0, 1).
        Dim n As Long = i
        n = ((n << 13) Xor n) And &HFFFFFFFFL
        Dim h As Long = (n * ((n * n * 15731L + 789221L) And &H7FFFFFFFL) + 1376312589L) And &H7FFFFFFFL
        table(i) = h / 2147483648.0
      Next
      Return table
    End Function

    ''' <summary>
    ''' Noise value at lattice point i; any integer is valid, negative ones included.
    ''' </summary>
    Public Shared Function Sample(ByVal i As Integer) As Double
      Return m_table(i And 255)
    End Function

  End Class

End Namespace
