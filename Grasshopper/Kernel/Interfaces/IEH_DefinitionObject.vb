Imports System.Windows.Forms

Namespace Kernel

  ''' <summary>An object that lives in a definition: it has attributes, an icon and a component id.</summary>
  Public Interface IEH_DefinitionObject
    Inherits IEH_InstanceDescription

    ''' <summary>
    ''' Attributes is settable, so an object can have its attributes replaced after creation.
    ''' </summary>
    Property Attributes() As IEH_Attributes
    Property Definition() As EH_Definition
    ReadOnly Property ComponentGuid() As Guid
    ReadOnly Property IsDefinition() As Boolean
    ReadOnly Property Index() As Int32
    ReadOnly Property ExposeInUI() As Boolean
    ReadOnly Property Icon_24x24() As Bitmap
    ''' <summary>
    ''' CreateStandAloneAttributes, AppendToInstanceMenu and HtmlHelp_Source report their outcome
    ''' through their return values.
    ''' </summary>
    Function CreateStandAloneAttributes() As Boolean
    Function AppendToInstanceMenu(ByVal iMenu As ToolStripDropDown) As Boolean
    Function HtmlHelp_Source() As String
    ''' <summary>
    ''' Takes the same sender, source and event type as the ObjectChanged event below, with the
    ''' first two passed as overrides.
    ''' </summary>
    Sub OnObjectChanged(ByVal sender_override As IEH_DefinitionObject, ByVal source_override As IEH_DefinitionObject, ByVal type As EH_ObjectEventType)
    Event ObjectChanged(ByVal sender As IEH_DefinitionObject, ByVal source As IEH_DefinitionObject, ByVal type As EH_ObjectEventType)
  End Interface

End Namespace
