' Exposes the name, description and validity of a graph object as read-only properties. Their
' Category and Description attributes group and label them in a property grid. The non-generic
' class holds any IEH_Graph, while the generic one keeps the concrete type T and hands it to
' subclasses through Owner. Every property reads straight through to the wrapped graph, so the
' values always reflect its current state.
Imports Grasshopper.Kernel.Proxy
Imports System.ComponentModel

Namespace Kernel.Graphs
    ''' <summary>
    ''' EH_GraphProxyObject serves as a minimal proxy implementation for arbitrary IEH_Graph classes.
    ''' </summary>
    Public Class EH_GraphProxyObject
        Implements IEH_GraphProxyObject

        ''' <summary>
        ''' Graph being described; the constructor asserts it is not null, because every property
        ''' dereferences it.
        ''' </summary>
        Private m_owner As IEH_Graph

        ''' <summary>
        ''' No reason to expose this constructor. It should only be called internally by grasshopper itself.
        ''' </summary>
        Public Sub New(ByVal n_owner As IEH_Graph)
            ASSERT_Util.ASSERT(Not n_owner Is Nothing, "EH_GraphProxyObject cannot be constructed with a null reference")
            Me.m_owner = n_owner
        End Sub

        <Category("Class"), _
        Description("Name of graph class")> _
        Public ReadOnly Property Name() As String
            Get
                Return Me.m_owner.Name
            End Get
        End Property

        <Category("Class"), _
        Description("Description of graph class")> _
        Public ReadOnly Property Description() As String
            Get
                Return Me.m_owner.Description
            End Get
        End Property

        <Category("Graph"), _
        Description("True if graph definition is valid")> _
        Public ReadOnly Property IsValid() As Boolean
            Get
                Return Me.m_owner.IsValid
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Typed counterpart, through which subclasses can reach members of T beyond IEH_Graph via
    ''' Owner and add their own grid properties.
    ''' </summary>
    Public Class EH_GraphProxyObject(Of T As {IEH_Graph})
        Implements IEH_GraphProxyObject

        Private m_owner As T

        ''' <summary>
        ''' No reason to expose this constructor. It should only be called internally by grasshopper itself.
        ''' </summary>
        Public Sub New(ByVal n_owner As T)
            ASSERT_Util.ASSERT(Not n_owner Is Nothing, "EH_GraphProxyObject cannot be constructed with a null reference")
            Me.m_owner = n_owner
        End Sub

        ''' <summary>
        ''' Protected, so only derived proxies see the strongly typed graph.
        ''' </summary>
        Protected ReadOnly Property Owner() As T
            Get
                Return Me.m_owner
            End Get
        End Property

        <Category("Class"), _
        Description("Name of graph class")> _
        Public ReadOnly Property Name() As String
            Get
                Return Me.m_owner.Name
            End Get
        End Property

        <Category("Class"), _
        Description("Description of graph class")> _
        Public ReadOnly Property Description() As String
            Get
                Return Me.m_owner.Description
            End Get
        End Property

        <Category("Graph"), _
        Description("True if graph definition is valid")> _
        Public ReadOnly Property IsValid() As Boolean
            Get
                Return Me.m_owner.IsValid
            End Get
        End Property
    End Class


End Namespace
