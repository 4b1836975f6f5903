' Runs steps of a force-directed layout: CreateNodeList wraps the objects to move, CreateContext
' supplies the objects that repel them, and each Sort call moves every node once.
Imports System.Drawing

Namespace Kernel.Sorting

  Public Class EH_Network

    #Region "members"

    Protected m_nodes As List(Of EH_NetworkNode)
    Protected m_context As List(Of IEH_DefinitionObject)

    #End Region

    #Region "constructors"

    Public Sub New()
      m_nodes = New List(Of EH_NetworkNode)
    End Sub

    #End Region

    #Region "methods"

    Public Sub CreateNodeList(ByVal objs As List(Of IEH_DefinitionObject))
      m_nodes.Clear()
      ' Count is zero after Clear, so presizing to the object count cannot fall below it.
      m_nodes.Capacity = objs.Count
      For Each obj As IEH_DefinitionObject In objs
        m_nodes.Add(New EH_NetworkNode(obj))
      Next
    End Sub
    Public Sub CreateContext(ByVal objs As List(Of IEH_DefinitionObject))
      m_context = objs
    End Sub
    ''' <summary>
    ''' All forces are computed before any node moves, so every node in a step reacts to the same
    ''' positions.
    ''' </summary>
    Public Sub Sort(Optional ByVal bDamp As Single = 1.0F, Optional ByVal bLimit As Single = 100.0F)

      'Invalid
      If (m_context Is Nothing) Then
        Throw New Exception("Context hasn't been constructed")
      End If

      'Abort
      If (m_nodes.Count = 0) Then Return

      'Evaluate forces
      For Each n As EH_NetworkNode In m_nodes
        n.ConstructLinkForces()
        n.ConstructNodeForces(m_context)
      Next

      'Adjust targets
      For Each n As EH_NetworkNode In m_nodes
        n.AdjustTarget(bDamp, bLimit)
      Next

    End Sub

    #End Region

  End Class

End Namespace
