Namespace Plugin

  ''' <summary>Result of comparing two EH_Version values, seen from the first one.</summary>
  Public Enum EH_VersionComparison
    IAmOlder = -1
    Identical = 0
    IAmNewer = 1
  End Enum

  ''' <summary>Value type tag of an EH_SingleSetting.</summary>
  Public Enum EH_SettingsType
    _null = 0
    _boolean = 1
    _byte = 2
    _char = 3
    _integer = 4
    _double = 5
    _string = 6
    _date = 7
    _color = 8
    _point = 9
    _size = 10
    _rectangle = 11
    _unknown = 12
  End Enum

End Namespace
