Namespace Kernel.Specialized

    Partial Public Class EH_ClusterAttributes

        ''' <summary>
        ''' Attributes of a cluster; they start expanded and are laid out once the owner's
        ''' parameter caches are built.
        ''' </summary>
        Public Sub New(ByVal owner As EH_ClusterObject)
            MyBase.New()
            ASSERT(Not (owner Is Nothing), "EH_ClusterAttributes cannot be constructed with a null owner")
            m_Owner = owner
        End Sub

    End Class

End Namespace
