Namespace Kernel.Gradient

  ''' <summary>Side of a parameter on which EH_Gradient.NearestGrip looks for a grip.</summary>
  Public Enum EH_GradientGripSide
    either = 0
    left = 1
    right = 2
  End Enum

End Namespace
