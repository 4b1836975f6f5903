Namespace Kernel

  ''' <summary>
  ''' The class that a script component compiles from the user's code. RunScript gets the input
  ''' values and the output parameters to fill, and tells whether the run succeeded.
  ''' </summary>
  Public Interface IEH_ScriptInstance
    Function RunScript(ByVal data_in As List(Of Object), ByVal data_out As List(Of IEH_Param)) As Boolean
  End Interface

End Namespace
