Imports System.Drawing

Namespace Kernel.Graphs

  ''' <summary>A graph function of the graph mapper: grips, values and its own drawing steps.</summary>
  Public Interface IEH_Graph
    ReadOnly Property GraphTypeID() As Guid
    ReadOnly Property Name() As String
    ReadOnly Property Description() As String
    ReadOnly Property Icon_16x16() As Image
    ReadOnly Property IsValid() As Boolean
    ReadOnly Property Grips() As List(Of EH_GraphGrip)

    Event GraphChanged(ByVal sender As IEH_Graph, ByVal bIntermediate As Boolean)

    Function Duplicate() As IEH_Graph
    Function EmitProxyObject() As IEH_GraphProxyObject
    Sub PrepareForUse()
    Sub ClearCaches()
    Function ValueAt(ByVal t As Double) As Double
    Function ApproximateLength() As Double
    ''' <summary>
    ''' The result can be Nothing, as EH_SincGraph's version returns for an invalid graph, so
    ''' callers test it before drawing.
    ''' </summary>
    Function GDI_GraphPath(ByVal reg As RectangleF) As PointF()

    ''' <summary>
    ''' Each Draw_Pre* method answers with an EH_GraphDrawInstruction, where skip tells the
    ''' container not to draw its default and none leaves it. The Draw_Post* subs return no value,
    ''' so they cannot suppress anything.
    ''' </summary>
    Function Draw_PreRenderGrid(ByVal g As Graphics, ByVal cnt As EH_GraphContainer) As EH_GraphDrawInstruction
    Function Draw_PreRenderGraph(ByVal g As Graphics, ByVal cnt As EH_GraphContainer) As EH_GraphDrawInstruction
    Function Draw_PreRenderGrip(ByVal g As Graphics, ByVal cnt As EH_GraphContainer, ByVal index As Integer) As EH_GraphDrawInstruction
    Function Draw_PreRenderTags(ByVal g As Graphics, ByVal cnt As EH_GraphContainer) As EH_GraphDrawInstruction
    Sub Draw_PostRenderGrid(ByVal g As Graphics, ByVal cnt As EH_GraphContainer)
    Sub Draw_PostRenderGraph(ByVal g As Graphics, ByVal cnt As EH_GraphContainer)
    Sub Draw_PostRenderGrip(ByVal g As Graphics, ByVal cnt As EH_GraphContainer, ByVal index As Integer)
    Sub Draw_PostRenderTags(ByVal g As Graphics, ByVal cnt As EH_GraphContainer)

    ''' <summary>
    ''' Write and Read pair through chunks the implementation names itself. EH_SincGraph, for
    ''' example, stores only its grip coordinates in an "Equation" chunk and rebuilds its grips in
    ''' Read.
    ''' </summary>
    Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
    Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
  End Interface

  ''' <summary>The object a property grid shows for a graph (EH_GraphProxyObject).</summary>
  Public Interface IEH_GraphProxyObject
  End Interface

End Namespace
