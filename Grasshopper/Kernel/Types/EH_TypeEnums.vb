Namespace Kernel.Types

  ''' <summary>How a point refers to host geometry (EH_Point, EH_PointRefData).</summary>
  Public Enum EH_PointRefType
    unset = 0
    coordinate = 1
    point_object = 2
    curve_ratio = 3
    curve_dist_start = 4
    curve_dist_end = 5
    srf_param = 6
  End Enum

  ''' <summary>Result of picking geometry in the host document.</summary>
  Public Enum EH_RhinoGetterResult
    [Nothing] = 0
    Cancel = 1
    PickedOne = 2
    PickedMore = 3
    Preselected = 4
  End Enum

  ''' <summary>Where the data of a parameter comes from (IEH_Param.DataType).</summary>
  Public Enum EH_ParamData
    Void = 0
    Local = 1
    Remote = 2
  End Enum

End Namespace
