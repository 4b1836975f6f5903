' Steps every particle in lockstep. SolveFrame resets each particle's force and adds its anchor
' pull, then adds pairwise repulsion across the whole list, then moves all particles. ApplyFrame
' copies the positions to the item boxes.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types

Namespace GUI.DataStructure

  Public Class EH_DataItemUniverse
    Inherits List(Of EH_DataItemParticle)

    Protected m_abort As Boolean = False

    Public Sub Abort()
      m_abort = True
    End Sub

    Public Sub SolveFrame()

      If (m_abort) Then Return
      ' Lists with fewer than three particles are left unmoved. Abort can end a frame between
      ' phases, after forces are computed but before any particle moves.
      If (Me.Count < 3) Then Return
      For Each node As EH_DataItemParticle In Me
        node.BeginNewFrame()
      Next

      For N As Integer = 0 To Me.Count - 1
        If (m_abort) Then Return
        Me(N).ComputeForces(Me)
      Next

      If (m_abort) Then Return
      For Each node As EH_DataItemParticle In Me
        node.CompleteFrame()
      Next
    End Sub

    Public Sub ApplyFrame()
      For Each node As EH_DataItemParticle In Me
        node.ApplyFrame()
      Next
    End Sub


  End Class


End Namespace
