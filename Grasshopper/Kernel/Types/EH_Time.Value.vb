Namespace Kernel.Types

  Partial Public Class EH_Time

    ''' <summary>The date and time value.</summary>
    Protected m_time As DateTime

  End Class

End Namespace
