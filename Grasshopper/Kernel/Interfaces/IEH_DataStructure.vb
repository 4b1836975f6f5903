Imports Grasshopper.Kernel.Types

Namespace Kernel

  ''' <summary>A node of a data tree: either a leaf holding goo or a twig holding branches.</summary>
  Public Interface IEH_DataStructure
    ''' <summary>
    ''' The summary ties Kind to the two node shapes, a leaf holding goo or a twig holding branches.
    ''' </summary>
    ReadOnly Property Kind() As EH_DataStructureKind
    ReadOnly Property BranchCount() As Integer
    ReadOnly Property DataCount() As Integer
    ReadOnly Property BranchIList() As IList
    ReadOnly Property DataIList() As IList
    ''' <summary>
    ''' Both lookups return whether the index resolves, and the Optional ByRef argument, which
    ''' defaults to Nothing, lets a caller also receive the found branch or goo.
    ''' </summary>
    Function BranchExists(ByVal index As EH_DataStructureIndex, Optional ByRef ref_branch As IEH_DataStructure = Nothing) As Boolean
    Function DataExists(ByVal index As EH_DataStructureIndex, Optional ByRef ref_goo As IEH_Goo = Nothing) As Boolean
    ''' <summary>
    ''' Unlike the two checks above, this one has no out argument.
    ''' </summary>
    Function NodeExists(ByVal index As EH_DataStructureIndex) As Boolean
    Sub Clear()
  End Interface

  ''' <summary>A value shown and edited as text (EH_ValueProxy).</summary>
  Public Interface IEH_ValueProxy
    Property UserString() As String
    ''' <summary>
    ''' Declared here so every implementer must supply its own text form.
    ''' </summary>
    Function ToString() As String
    ''' <summary>
    ''' Parsing reports success as a Boolean instead of throwing.
    ''' </summary>
    Function FromString(ByVal [in] As String) As Boolean
    Function MutateString(ByVal [in] As String) As String
    ReadOnly Property ProxyName() As String
    ReadOnly Property ProxyValue() As Object
    ReadOnly Property ProxyType() As Type
    ReadOnly Property IsParsable() As Boolean
    ReadOnly Property IsValid() As Boolean
    ''' <summary>
    ''' Returns the interface type, so copies stay usable through IEH_ValueProxy.
    ''' </summary>
    Function Duplicate() As IEH_ValueProxy
  End Interface

End Namespace
