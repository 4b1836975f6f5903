Namespace Kernel.Specialized

  Partial Public Class EH_BarGraphAttributes

    ''' <summary>
    ''' Owner kept with its concrete type, so its members need no cast.
    ''' </summary>
    Protected m_Owner As EH_BarGraph

  End Class

End Namespace
