Namespace Kernel.Types

  Partial Public Class EH_Guid

    ''' <summary>The id value; Guid.Empty means no id.</summary>
    Protected m_guid As Guid

  End Class

End Namespace
