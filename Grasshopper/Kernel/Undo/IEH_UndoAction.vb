Namespace Kernel.Undo

  ''' <summary>One step in the undo history of a definition.</summary>
  Public Interface IEH_UndoAction
    Property Name() As String
    ReadOnly Property SolutionExpired() As Boolean
    Function PerformUndo(ByVal doc As EH_Definition) As Boolean
    Function PerformRedo(ByVal doc As EH_Definition) As Boolean
  End Interface

End Namespace
