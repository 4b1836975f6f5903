Namespace GUI

  ''' <summary>
  ''' Result of EH_DoubleBuffer.Create.
  ''' </summary>
  Public Enum EH_DoubleBufferResult
    Success = 0
    InvalidClientArea = 1
  End Enum

  ''' <summary>
  ''' What the component server does when two loaded components share a Guid.
  ''' </summary>
  Public Enum EH_GuidConflictSolution
    Unset = 0
    Skip = 1
    SkipAll = 2
    Replace = 3
    ReplaceAll = 4
  End Enum

End Namespace
