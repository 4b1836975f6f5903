Imports RMA.OpenNURBS

Namespace Kernel.Types

  Partial Public Class EH_Surface

    ''' <summary>The surface, held as a one-face brep so trimmed surfaces fit too.</summary>
    Protected m_Surface As OnBrep
    ''' <summary>True when the face is trimmed, i.e. the brep is not a plain surface.</summary>
    Protected m_Trimmed As Boolean

  End Class

End Namespace
