Imports Grasshopper.Display
Imports RMA.Rhino

Namespace Kernel

  ''' <summary>An object that does something for the input it depends on; used as a base of IEH_ActiveObject and IEH_Param.</summary>
  Public Interface IEH_InputDependant
    Function DependsOn(ByVal PotentialSource As IEH_ActiveObject) As Boolean
  End Interface

  ''' <summary>A definition object that takes part in solutions, keeps runtime messages and previews/bakes geometry.</summary>
  Public Interface IEH_ActiveObject
    Inherits IEH_DefinitionObject, IEH_InputDependant

    ReadOnly Property Phase() As EH_SolutionPhase
    Sub PerformSolution(ByVal iPhase As EH_SolutionPhase)
    Sub OnSolutionExpired(ByVal bAutoRecompute As Boolean)
    Sub OnPreviewExpired()
    ReadOnly Property IsDataProvider() As Boolean

    ReadOnly Property RuntimeMessageLevel() As EH_RuntimeMessageLevel
    ReadOnly Property RuntimeErrors() As List(Of String)
    ReadOnly Property RuntimeWarnings() As List(Of String)
    Sub AddRuntimeMessage(ByVal Type As EH_RuntimeMessageLevel, ByVal Message As String)
    Sub ClearRuntimeMessages()
    Sub RegisterRemoteUUIDs(ByVal iList As EH_UUID_Lut)

    ReadOnly Property PreviewCapable() As Boolean
    Property PreviewGeometry() As Boolean
    Sub BakePreview(ByVal iConduit As EH_Conduit)
    Sub ClearPreviewGeometry(ByVal iConduit As EH_Conduit)
    Sub BakeGeometry(ByVal iDoc As MRhinoDoc, Optional ByVal obj_att As IRhinoObjectAttributes = Nothing)
  End Interface

End Namespace
