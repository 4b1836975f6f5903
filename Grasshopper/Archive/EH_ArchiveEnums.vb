Namespace Archive

  ''' <summary>Level of an EH_ArchiveMessage.</summary>
  Public Enum EH_ArchiveMessageLevel
    none = 0
    Message = 1
    Warning = 2
    [Error] = 3
  End Enum

  ''' <summary>Result of reading or writing an archive file.</summary>
  Public Enum EH_ArchiveFileIOResult
    Success = 0
    FileNotFound = 1
    FileAccessFailure = 2
    StreamFailure = 3
  End Enum

  ''' <summary>How the version of an archive relates to the running version.</summary>
  Public Enum EH_VersionDatingInfo
    Current = 0
    DifferentMajor = 1
    DifferentMinor = 2
    DifferentRevision = 3
  End Enum

End Namespace
