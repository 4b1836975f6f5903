Namespace Kernel

  ''' <summary>
  ''' Severity of the runtime messages of an active object. Levels are compared by their numbers
  ''' (EH_Component.RuntimeMessageLevel takes the maximum), so a more severe level has a higher value.
  ''' </summary>
  Public Enum EH_RuntimeMessageLevel As Byte
    Blank = 0
    Remark = 1
    Warning = 2
    [Error] = 3
  End Enum

  ''' <summary>Kind of a message in the log (EH_RuntimeMessage, EH_LogServer).</summary>
  Public Enum EH_RuntimeMessageType
    Unset = 0
    Info = 1
    Warning = 2
    [Error] = 3
  End Enum

  ''' <summary>Hot-wire exposure of a parameter; written to archives as 0, 1, 2, 3 (EH_Param).</summary>
  Public Enum EH_ParamExposure
    None = 0
    Hotwire_Input = 1
    Hotwire_Output = 2
    Hotwire_Both = 3
  End Enum

  ''' <summary>Progress of an active object in the current solution.</summary>
  Public Enum EH_SolutionPhase
    Blank = 0
    Collect = 1
    Compute = 2
    Completed = 3
    Failed = 4
  End Enum

  ''' <summary>Role of a parameter: input or output of a component, or free floating.</summary>
  Public Enum EH_ParamKind
    Unknown = 0
    Input = 1
    Output = 2
    Floating = 3
  End Enum

  ''' <summary>What started a new solution.</summary>
  Public Enum EH_SolutionCause
    ForceUpdate = 0
    CanvasEvent = 1
    RhinoEvent = 2
  End Enum

  ''' <summary>How a component matches up the lists of its inputs; saved as a byte (EH_Component).</summary>
  Public Enum EH_DataComparison As Byte
    ShortestList = 0
    LongestList = 1
    CrossReference = 2
  End Enum

  ''' <summary>Filter condition of the EH_Definition object filters.</summary>
  Public Enum EH_FilterTristate
    DontCare = 0
    Include = 1
    Exclude = 2
  End Enum

  ''' <summary>Source of an IEH_DefinitionObject.ObjectChanged notification.</summary>
  Public Enum EH_ObjectEventType
    unknown = 0
    user_interface = 1
    user_solution = 2
  End Enum

  ''' <summary>Steps of the solution loop of EH_Definition.</summary>
  Public Enum EH_ProcessStep
    PartiallyExpired = 0
    PreProcess = 1
    Process = 2
    PostProcess = 3
  End Enum

  ''' <summary>Whether a structural edit of a definition changed anything.</summary>
  Public Enum EH_StructureResult
    Unchanged = 0
    Changed = 1
  End Enum

  ''' <summary>Kind of a node in an IEH_DataStructure.</summary>
  Public Enum EH_DataStructureKind
    Empty = 0
    Leaf = 1
    Twig = 2
  End Enum

  ''' <summary>Draw-order change of objects in a definition.</summary>
  Public Enum EH_ArrangeMotion
    BringToFront = 0
    BringForwards = 1
    SendBackwards = 2
    PutToBack = 3
  End Enum

End Namespace
