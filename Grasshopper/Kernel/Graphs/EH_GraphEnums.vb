Namespace Kernel.Graphs

  ''' <summary>Direction in which an EH_GraphGrip may be dragged.</summary>
  Public Enum EH_GripConstraint
    none = 0
    horizontal = 1
    vertical = 2
  End Enum

  ''' <summary>Answer of the IEH_Graph.Draw_Pre* methods: skip tells the container not to draw its default.</summary>
  Public Enum EH_GraphDrawInstruction
    none = 0
    skip = 1
  End Enum

End Namespace
