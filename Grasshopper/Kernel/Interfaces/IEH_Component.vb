Namespace Kernel

  ''' <summary>A component: an active object with input and output parameters.</summary>
  Public Interface IEH_Component
    Inherits IEH_ActiveObject

    ''' <summary>
    ''' Both lists are typed as IEH_Param, so inputs and outputs share one parameter interface; the
    ''' properties are read-only, so callers cannot swap in another list object.
    ''' </summary>
    ReadOnly Property InputParams() As List(Of IEH_Param)
    ReadOnly Property OutputParams() As List(Of IEH_Param)
    ReadOnly Property ListParameterCount() As Integer
    ReadOnly Property AllInputParametersAreLists() As Boolean
    Property DataComparison() As EH_DataComparison
    ''' <summary>
    ''' The three membership checks take the same IEH_Param argument, so one parameter can be tested
    ''' against the whole component or against just its inputs or just its outputs.
    ''' </summary>
    Function IsParam(ByVal iParam As IEH_Param) As Boolean
    Function IsInputParam(ByVal iParam As IEH_Param) As Boolean
    Function IsOutputParam(ByVal iParam As IEH_Param) As Boolean
    ''' <summary>
    ''' Needs the owning EH_Definition and reports the outcome as a Boolean.
    ''' </summary>
    Function RepairProxyParams(ByVal iDef As EH_Definition) As Boolean
  End Interface

End Namespace
