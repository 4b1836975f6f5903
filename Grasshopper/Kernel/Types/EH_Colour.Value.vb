Imports System.Drawing

Namespace Kernel.Types

  Partial Public Class EH_Colour

    ''' <summary>The colour value; Color.Empty until one is set.</summary>
    Protected m_col As Color

  End Class

End Namespace
