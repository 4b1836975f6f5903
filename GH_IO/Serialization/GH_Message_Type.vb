Namespace GH_IO.Serialization

  ''' <summary>
  ''' Level of an archive message. GH_Archive.MessageCount groups info and remark as information;
  ''' advisory, warning and repair as warnings; error on its own.
  ''' </summary>
  Public Enum GH_Message_Type
    info = 0
    remark = 1
    advisory = 2
    warning = 3
    repair = 4
    [error] = 5
  End Enum

End Namespace
