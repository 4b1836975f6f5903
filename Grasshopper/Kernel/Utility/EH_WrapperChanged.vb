Namespace Kernel.Utility

  ''' <summary>
  ''' Called by a property-sheet wrapper after one of its values changed; gets the wrapper itself.
  ''' </summary>
  Public Delegate Sub EH_WrapperChanged(ByVal sender As EH_WrapperBase)

End Namespace
