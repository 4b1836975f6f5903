Namespace Kernel.Specialized

  ''' <summary>Display state of an EH_ClusterObject.</summary>
  Public Enum EH_ClusterState
    Compacted = 0
  End Enum

End Namespace
