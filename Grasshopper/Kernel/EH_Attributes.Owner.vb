Namespace Kernel

  Partial Public MustInherit Class EH_Attributes

    ''' <summary>
    ''' The object these attributes belong to. Each attributes class keeps its owner in its own
    ''' typed m_Owner field and checks the type when it is set.
    ''' </summary>
    Public MustOverride Property Owner() As IEH_DefinitionObject Implements IEH_Attributes.Owner

  End Class

End Namespace
