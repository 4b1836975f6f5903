Imports Grasshopper.Kernel.Types

Namespace Kernel

  ''' <summary>A parameter that may be exposed (hot-wired) as input or output.</summary>
  Public Interface IEH_ExposableParam
    ''' <summary>
    ''' The exposure flags are only declared here; EH_GraphMapper and EH_NumberSlider read or set
    ''' neither of them.
    ''' </summary>
    Property ExposeInput() As Boolean
    Property ExposeOutput() As Boolean
  End Interface

  ''' <summary>A parameter: holds data, is wired to sources and recipients.</summary>
  Public Interface IEH_Param
    Inherits IEH_ActiveObject, IEH_ExposableParam

    ''' <summary>
    ''' Every OnParamEvent overload below raises this one event; they differ only in taking full
    ''' event arguments, a code string, or a code string with a tag object.
    ''' </summary>
    Event ParamEvent(ByVal sender As IEH_Param, ByVal e As EH_ParamEventArgs)
    Sub OnParamEvent()
    Sub OnParamEvent(ByVal e As EH_ParamEventArgs)
    Sub OnParamEvent(ByVal sCode As String)
    Sub OnParamEvent(ByVal sCode As String, ByVal sTag As Object)

    ReadOnly Property SourceCount() As Integer
    ReadOnly Property Sources() As List(Of IEH_Param)
    ReadOnly Property Recipients() As List(Of IEH_Param)
    Sub AddSource(ByVal nSource As IEH_Param)
    Sub AddSource(ByVal nSource As IEH_Param, ByVal AtIndex As Integer)
    Sub RemoveSource(ByVal nSource As IEH_Param)
    Sub RemoveAllSources()
    Sub SeverAllConnections()

    ReadOnly Property HasProxySources() As Boolean
    ReadOnly Property ProxySourceCount() As Integer
    Sub CreateProxySources()
    Sub ClearProxySources()
    Function RelinkProxySources(ByVal iDef As EH_Definition) As Boolean

    ''' <summary>
    ''' The optional flag is part of the signature, but EH_GraphMapper and EH_NumberSlider both
    ''' return Floating without looking at it.
    ''' </summary>
    ReadOnly Property Kind(Optional ByVal bForceRecompute As Boolean = False) As EH_ParamKind
    Property Exposure() As EH_ParamExposure
    Property IsListParameter() As Boolean
    Property OptionalParameter() As Boolean
    ReadOnly Property ActAsInputParameter() As Boolean
    Property Target() As IEH_Param
    ReadOnly Property IsTarget() As Boolean
    Sub ReleaseGripOverrides()

    ReadOnly Property Type() As System.Type
    ReadOnly Property TypeName() As String
    ''' <summary>
    ''' EH_NumberSlider returns Local here.
    ''' </summary>
    ReadOnly Property DataType() As EH_ParamData
    ''' <summary>
    ''' EH_NumberSlider clears its volatile data before calling this once, so its output holds
    ''' exactly one item.
    ''' </summary>
    Function AddVolatileData(ByVal iData As Object) As Boolean
    ReadOnly Property VolatileDataCount() As Integer
    ReadOnly Property VolatileData() As IList
  End Interface

  ''' <summary>A parameter that stands in for another one, known only by its id.</summary>
  Public Interface IEH_ProxyParameter
    ''' <summary>
    ''' This id is the only thing a proxy parameter exposes about the parameter it stands in for.
    ''' </summary>
    ReadOnly Property ProxyGuid() As Guid
  End Interface

End Namespace
