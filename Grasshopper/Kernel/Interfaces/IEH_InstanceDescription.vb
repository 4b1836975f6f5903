Imports Grasshopper.Archive
Imports GH_IO.Serialization

Namespace Kernel

  ''' <summary>
  ''' Names, category and instance id of an object. Root of the object interfaces:
  ''' IEH_InstanceDescription, IEH_DefinitionObject, IEH_ActiveObject, IEH_Param / IEH_Component.
  ''' </summary>
  Public Interface IEH_InstanceDescription
    Inherits IEH_Serializable, GH_ISerializable

    Property Name() As String
    Property NickName() As String
    Property Abbreviation() As String
    Property Description() As String
    ReadOnly Property InstanceDescription() As String
    ReadOnly Property Category() As String
    ReadOnly Property SubCategory() As String
    ReadOnly Property HasCategory() As Boolean
    ReadOnly Property HasSubCategory() As Boolean
    ReadOnly Property InstanceGuid() As Guid
    Sub NewInstanceGuid()
    Sub NewInstanceGuid(ByVal UUID As Guid)
  End Interface

End Namespace
