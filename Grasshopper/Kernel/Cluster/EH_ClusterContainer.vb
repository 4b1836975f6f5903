' Defines a component type that holds a cluster definition. It has no inputs or outputs, does no
' solving and is hidden from the UI. Its main job is to pass modification from the inner
' definition up to the definition that contains the component.
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Canvas

Namespace Kernel.Cluster

    Public Class EH_ClusterContainer
        Inherits EH_Component


        Public Sub New()
            MyBase.New("Cluster", "Cluster", "A container for a cluster of objects", "Params", "Special")
        End Sub

        Public Overrides Function CreateStandAloneAttributes() As Boolean
            Return MyBase.CreateStandAloneAttributes
        End Function

        Public Overrides ReadOnly Property ExposeInUI() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                ' A fixed Guid, so every instance reports the same component identity.
                Return New Guid("{6ED27217-C799-47a8-9300-3EEBDF009466}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return Nothing
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
            'Do Nothing
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
            'Do Nothing
        End Sub

        Protected m_cluster As EH_Definition
        ''' <summary>
        ''' The setter detaches the handler from the old definition before attaching it to the new
        ''' one. Assigning the same instance returns early, so the handler is never attached twice.
        ''' </summary>
        Public Property Cluster() As EH_Definition
            Get
                Return m_cluster
            End Get
            Set(ByVal value As EH_Definition)
                If m_cluster Is value Then Return
                If Not (m_cluster Is Nothing) Then RemoveHandler m_cluster.ModifiedChanged, AddressOf ClusterModifiedChanged
                m_cluster = value
                If Not (m_cluster Is Nothing) Then AddHandler m_cluster.ModifiedChanged, AddressOf ClusterModifiedChanged
            End Set
        End Property

        ''' <summary>
        ''' Only changes to the modified state propagate: the containing Definition is marked
        ''' modified, if there is one. Clearing the inner flag does not affect the outer one.
        ''' </summary>
        Private Sub ClusterModifiedChanged(ByVal sender As EH_Definition, ByVal bModified As Boolean)
            If bModified AndAlso Not (Definition Is Nothing) Then
                Definition.Modified()
            End If
        End Sub

        Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
            'Do Nothing
        End Sub
    End Class

End Namespace
