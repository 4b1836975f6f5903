' Turns a list of boxes into a display bucket. Each box's mesh is stored for drawing, and all of
' the boxes' bounding boxes are merged into one cached box. Drawing depends on the conduit
' channel: wireframes go on the wires channel, and shaded faces go on the faces channel only while
' the conduit is in shaded mode.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace Display

#Region "Bounding Box Enhanced Display"
  Public Class EH_BoxBucket
    Inherits EH_AbstractBucket(Of RMA.OpenNURBS.OnMesh)


    Public Sub New(ByVal nOwner As IEH_ActiveObject, _
    ByVal List As List(Of EH_Box))
      MyBase.New(nOwner)

      If Not List Is Nothing Then
        If List.Count > 0 Then

          ' Seeding the cache from the first box lets the loop union into a real box. For a null
          ' or empty list, the cache is left untouched.
          m_BBoxCache = New RMA.OpenNURBS.OnBoundingBox(List(0).Boundingbox)

          For Each box As EH_Box In List

            m_BBoxCache.Union(box.Boundingbox)

            Dim b As RMA.OpenNURBS.OnMesh = box.Mesh()
            ' A box without a mesh still widens the bounding box but is not drawn.
            If (b Is Nothing) Then
              Continue For
            End If

            m_Data.Add(b)

          Next

        End If
      End If

    End Sub

    Public Overrides Sub Draw( _
    ByVal Conduit As EH_Conduit, _
    ByVal channel As EH_ConduitChannel)

      If channel = EH_ConduitChannel.wires Then
        If m_Data.Count() = 0 Then Return
        Draw_SetupDefaultWireColour(Conduit)
        For Each b As RMA.OpenNURBS.OnMesh In m_Data
          Conduit.DrawMeshWires(b)
        Next
      ElseIf channel = EH_ConduitChannel.faces Then
        If Conduit.Mode <> EH_ConduitMode.shaded Then Return
        If m_Data.Count() = 0 Then Return
        Draw_SetupDefaultMaterial(Conduit)
        For Each b As RMA.OpenNURBS.OnMesh In m_Data
          Conduit.DrawMeshShaded(b)
        Next
      End If


    End Sub

  End Class

#End Region

End Namespace
