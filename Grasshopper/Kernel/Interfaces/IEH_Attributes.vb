Imports Grasshopper.Archive
Imports GH_IO.Serialization

Namespace Kernel

  ''' <summary>
  ''' The canvas side of a definition object: its boxes, grips, selection state and drawing.
  ''' </summary>
  Public Interface IEH_Attributes
    Inherits IEH_Serializable
    Property Owner() As IEH_DefinitionObject
    Function Duplicate() As IEH_Attributes

    ''' <summary>
    ''' Each override takes a single PointF, while ReleaseGripOverrides takes no argument, so it
    ''' cannot single out the input or the output grip.
    ''' </summary>
    Sub OverrideInputGrip(ByVal nPoint As PointF)
    Sub OverrideOutputGrip(ByVal nPoint As PointF)
    Sub ReleaseGripOverrides()
    ReadOnly Property InputGrip() As PointF
    ReadOnly Property OutputGrip() As PointF

    Property Pivot() As PointF
    Property ObjectBox() As RectangleF
    Property Extents() As RectangleF
    Function Contains(ByVal pt As PointF) As Boolean
    ''' <summary>
    ''' One method covers both kinds of box test, and the bCrossingBox flag picks which one on each
    ''' call.
    ''' </summary>
    Function BoxRelation(ByVal box As RectangleF, ByVal bCrossingBox As Boolean) As Boolean
    Function PerformLayout() As Boolean
    Sub OnDisplayExpired()
    Sub Render(ByVal iCanvas As Grasshopper.GUI.Canvas.EH_Canvas, ByVal iChannel As Grasshopper.GUI.Canvas.EH_CanvasChannel)
    ReadOnly Property RequiresTooltip() As Boolean

    ReadOnly Property IsTopLevel() As Boolean
    ReadOnly Property GetTopLevel() As IEH_Attributes
    Property Parent() As IEH_Attributes
    ReadOnly Property PathName() As String
    ''' <summary>
    ''' The list is passed in rather than returned, so an implementation adds to the caller's list,
    ''' and one list can collect attributes across several calls.
    ''' </summary>
    Sub AppendToAttributeTree(ByVal aList As List(Of IEH_Attributes))

    ReadOnly Property InstanceGuid() As Guid
    ''' <summary>
    ''' With no argument the caller supplies nothing; the overload below takes the Guid to use.
    ''' </summary>
    Sub NewInstanceGuid()
    Sub NewInstanceGuid(ByVal nUUID As Guid)

    Property Selected() As Boolean
    Property Enabled() As Boolean
    Property Referenced() As Boolean
    ReadOnly Property ReferenceOwner() As IEH_DefinitionObject
    Function Reference(ByVal new_owner As IEH_DefinitionObject) As Boolean

    ''' <summary>
    ''' Write and Read report their outcome as a Boolean and work through the GH_IO writer and
    ''' reader interfaces.
    ''' </summary>
    Function Write(ByVal writer As GH_IWriter) As Boolean
    Function Read(ByVal reader As GH_IReader) As Boolean
  End Interface

End Namespace
