Namespace Archive
''' <summary>
''' Result codes for clipboard archive operations, with Success as zero.
''' </summary>
Public Enum EH_ArchiveClipboardIOResult
  Success = 0
  ClipboardAccessFailure = 1
  StreamFailure = 2
End Enum

''' <summary>
''' Determines access modes that can be used to read or write an Archive.
''' </summary>
Public Enum EH_ArchiveAccess
  Read = 0
  Write = 1
  Closed = 2
End Enum
End Namespace
