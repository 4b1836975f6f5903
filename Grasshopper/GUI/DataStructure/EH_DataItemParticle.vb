' Lays out data items with a small force simulation in which each particle starts at the centre of
' its item's box. A particle is pulled toward its anchors once they are more than 40 units away,
' and pushed from other particles closer than 100 units. Each frame needs BeginNewFrame, then
' ComputeForces, then CompleteFrame. ApplyFrame writes the position back as a 40 by 40 box centred
' on the particle.
Imports System.Drawing

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports Grasshopper.GUI.Gradients

Namespace GUI.DataStructure

  Public Class EH_DataItemParticle

    Protected m_target As EH_DataItem
    Protected m_anchors As New List(Of EH_DataItemParticle)

    Protected px As Single
    Protected py As Single
    Protected vx As Single = 0.0F
    Protected vy As Single = 0.0F
    Protected fx As Single = 0.0F
    Protected fy As Single = 0.0F

    Public Sub New(ByVal t_item As EH_DataItem)
      m_target = t_item
      px = 0.5F * (t_item.Box.Left + t_item.Box.Right)
      py = 0.5F * (t_item.Box.Top + t_item.Box.Bottom)
    End Sub
    Public Sub New(ByVal t_item As EH_DataItem, ByVal t_anchor As IEnumerable(Of EH_DataItemParticle))
      Me.New(t_item)
      m_anchors.AddRange(t_anchor)
    End Sub
    Public Sub AddAnchor(ByVal anchor As EH_DataItemParticle)
      m_anchors.Add(anchor)
    End Sub


    ''' <summary>
    ''' Squared lengths up to 0.0001 return 0.0001, so callers can divide by the result without
    ''' dividing by zero.
    ''' </summary>
    Protected Function VectorLength(ByRef x As Single, ByRef y As Single) As Single
      Dim val As Single = x * x + y * y
      If (val <= 0.0001F) Then Return 0.0001F Else Return CSng(Math.Sqrt(val))
    End Function

    Public Sub BeginNewFrame()

      ' CompleteFrame stores vx and vy as the old position minus the new one, so this quarter
      ' share pushes against the last step and damps motion.
      fx = 0.25F * vx
      fy = 0.25F * vy

      Dim T_x As Single
      Dim T_y As Single
      Dim T_m As Single
      For Each T As EH_DataItemParticle In m_anchors
        T_x = T.px - px
        T_y = T.py - py
        T_m = VectorLength(T_x, T_y)
        If (T_m <= 40) Then Continue For

        T_x /= T_m
        T_y /= T_m
        ' The pull grows with the cube of the stretch past 40, measured in steps of 20: a distance
        ' of 80 gives ((80-40)/20)^3 = 8.
        T_m -= 40
        T_m /= 20
        T_x *= (T_m * T_m * T_m)
        T_y *= (T_m * T_m * T_m)

        fx += T_x
        fy += T_y
      Next

    End Sub
    Public Sub ComputeForces(ByVal universe As IList(Of EH_DataItemParticle))


      Dim T_x As Single
      Dim T_y As Single
      Dim T_m As Single

      For I As Integer = 0 To universe.Count - 1
        Dim T As EH_DataItemParticle = universe(I)
        If (T Is Me) Then Continue For

        T_x = px - T.px
        T_y = py - T.py
        T_m = VectorLength(T_x, T_y)
        If (T_m < 3) Then Continue For
        If (T_m > 100) Then Continue For

        T_x /= T_m
        T_y /= T_m

        ' The push is (40/d)^2, capped at 40: d=80 gives 0.25, and d=40 gives 1.
        T_m /= 40
        T_m = 1 / (T_m * T_m)
        T_m = Math.Min(T_m, 40.0F)

        fx += (T_x * T_m)
        fy += (T_y * T_m)
      Next

    End Sub

    Public Sub CompleteFrame()
      Dim TX As Single = px
      Dim TY As Single = py

      ' Clamping limits each move to 40 units per axis per frame.
      If (fx > 40) Then fx = 40
      If (fx < -40) Then fx = -40
      If (fy > 40) Then fy = 40
      If (fy < -40) Then fy = -40

      px += fx
      py += fy

      vx = TX - px
      vy = TY - py
    End Sub

    Public Sub ApplyFrame()
      m_target.Box = New Rectangle(CInt(px - 20), CInt(py - 20), 40, 40)
    End Sub

  End Class

End Namespace
