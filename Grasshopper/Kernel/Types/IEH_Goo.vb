Imports Grasshopper.Archive
Imports GH_IO.Serialization
Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace Kernel.Types

  ''' <summary>Conversion of a goo value from and to other types.</summary>
  Public Interface IEH_GenericGoo
    Function CastFrom(ByVal source As Object) As Boolean
    Function CastTo(Of T)(ByRef target As T) As Boolean
  End Interface

  ''' <summary>Legacy-archive I/O of a goo value; the same two members as Archive.IEH_Serializable.</summary>
  Public Interface IEH_WRM
    Inherits IEH_Serializable
  End Interface

  ''' <summary>A data item that parameters hold and components compute with.</summary>
  Public Interface IEH_Goo
    Inherits IEH_GenericGoo, IEH_WRM, GH_ISerializable

    ReadOnly Property IsValid() As Boolean
    ReadOnly Property TypeName() As String
    ReadOnly Property TypeDescription() As String
    Function Duplicate() As IEH_Goo
    Function EmitProxy() As IEH_GooProxy
  End Interface

  ''' <summary>Goo that holds geometry, possibly a reference to an object of the host document.</summary>
  Public Interface IEH_GeometricGoo
    Inherits IEH_Goo

    Function DuplicateGeometry() As IEH_GeometricGoo
    ReadOnly Property Boundingbox() As OnBoundingBox
    Function CalculateBoundingBox() As OnBoundingBox
    Sub ClearCaches()
    Function Transform(ByVal xForm As IOnXform) As IEH_GeometricGoo
    Function Morph(ByVal xMorph As IOnSpaceMorph) As IEH_GeometricGoo
    Sub Translate(ByVal vMove As IOn3dVector)
    ReadOnly Property IsReferencedGeometry() As Boolean
    Property ReferenceID() As Guid
    ReadOnly Property IsGeometryLoaded() As Boolean
    Function LoadGeometry() As Boolean
    Function AddToDocument(ByVal iDoc As MRhinoDoc, Optional ByVal obj_att As IRhinoObjectAttributes = Nothing) As IRhinoObject
  End Interface

  ''' <summary>The property-grid face of a goo value: shows it as text and parses text back.</summary>
  Public Interface IEH_GooProxy
    ReadOnly Property ProxyOwner() As IEH_Goo
    ReadOnly Property Valid() As Boolean
    ReadOnly Property IsParsable() As Boolean
    ReadOnly Property TypeName() As String
    ReadOnly Property TypeDescription() As String
    Property UserString() As String
    Function FormatInstance() As String
    Function MutateString(ByVal [in] As String) As String
    Function FromString(ByVal [in] As String) As Boolean
  End Interface

End Namespace
