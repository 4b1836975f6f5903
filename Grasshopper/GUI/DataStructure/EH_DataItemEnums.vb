Namespace GUI.DataStructure

  ''' <summary>
  ''' Direction in which a data item hangs from its parent (Left, Top, Right, Bottom).
  ''' </summary>
  Public Enum EH_DataItemDirection
    Unset = 0
    L = 1
    T = 2
    R = 3
    B = 4
  End Enum

  Public Enum EH_DataItemGripType
    Expand = 0
    CollapseNear = 1
    CollapseFar = 2
  End Enum

  Public Enum EH_DataItemSelection
    Unselected = 0
    SelectionImplied = 1
    Selected = 2
  End Enum

  ''' <summary>
  ''' Layers of a data item drawing, painted back to front.
  ''' </summary>
  Public Enum EH_DataDrawLayer
    Ribbons = 0
    UnselectedBackbones = 1
    SelectedBackbones = 2
    UnselectedItems = 3
    SelectedItems = 4
    ItemBox = 5
  End Enum

  Public Enum EH_DataDrawMode
    Normal = 0
  End Enum

End Namespace
