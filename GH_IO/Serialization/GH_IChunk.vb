Imports GH_IO.Types

Namespace GH_IO.Serialization

  ''' <summary>
  ''' What writers and readers share: a chunk of an archive can log messages on its archive.
  ''' </summary>
  Public Interface GH_IChunk
    Sub AddMessage(ByVal message As String, ByVal type As GH_Message_Type)
  End Interface

  ''' <summary>
  ''' Write access to a chunk: named (optionally indexed) items of fixed value types, and nested
  ''' chunks. Setting an item or creating a chunk under a name and index already used replaces it.
  ''' </summary>
  Public Interface GH_IWriter
    Inherits GH_IChunk

    Function CreateChunk(ByVal name As String) As GH_IWriter
    Function CreateChunk(ByVal name As String, ByVal index As Integer) As GH_IWriter
    Sub RemoveChunk(ByVal chunk As GH_IWriter)
    Sub AddComment(ByVal comment As String)

    Sub SetBoolean(ByVal item_name As String, ByVal item_value As Boolean)
    Sub SetInt32(ByVal item_name As String, ByVal item_value As Integer)
    Sub SetSingle(ByVal item_name As String, ByVal item_value As Single)
    Sub SetDouble(ByVal item_name As String, ByVal item_value As Double)
    Sub SetDouble(ByVal item_name As String, ByVal item_index As Integer, ByVal item_value As Double)
    Sub SetString(ByVal item_name As String, ByVal item_value As String)
    Sub SetString(ByVal item_name As String, ByVal item_index As Integer, ByVal item_value As String)
    Sub SetGuid(ByVal item_name As String, ByVal item_value As Guid)
    Sub SetGuid(ByVal item_name As String, ByVal item_index As Integer, ByVal item_value As Guid)
    Sub SetDate(ByVal item_name As String, ByVal item_value As DateTime)
    Sub SetDrawingColor(ByVal item_name As String, ByVal item_value As Color)
    Sub SetDrawingColor(ByVal item_name As String, ByVal item_index As Integer, ByVal item_value As Color)
    Sub SetDrawingPoint(ByVal item_name As String, ByVal item_value As Point)
    Sub SetDrawingPointF(ByVal item_name As String, ByVal item_value As PointF)
    Sub SetDrawingRectangleF(ByVal item_name As String, ByVal item_value As RectangleF)
    Sub SetVersion(ByVal item_name As String, ByVal major As Integer, ByVal minor As Integer, ByVal revision As Integer)
    Sub SetPoint2D(ByVal item_name As String, ByVal item_index As Integer, ByVal item_value As GH_Point2D)
    Sub SetPoint3D(ByVal item_name As String, ByVal item_value As GH_Point3D)
    Sub SetInterval1D(ByVal item_name As String, ByVal item_value As GH_Interval1D)
    Sub SetInterval2D(ByVal item_name As String, ByVal item_value As GH_Interval2D)
    Sub SetLine(ByVal item_name As String, ByVal item_value As GH_Line)
    Sub SetPlane(ByVal item_name As String, ByVal item_value As GH_Plane)
  End Interface

  ''' <summary>
  ''' Read access to a chunk. A Get of an item that is not there logs a warning on the archive and
  ''' returns the value type's default; FindChunk of a missing chunk logs an info and returns Nothing.
  ''' </summary>
  Public Interface GH_IReader
    Inherits GH_IChunk

    Function FindChunk(ByVal name As String) As GH_IReader
    Function FindChunk(ByVal name As String, ByVal index As Integer) As GH_IReader
    Function ChunkExists(ByVal name As String) As Boolean
    Function ItemExists(ByVal item_name As String) As Boolean

    Function GetBoolean(ByVal item_name As String) As Boolean
    Function GetInt32(ByVal item_name As String) As Integer
    Function GetSingle(ByVal item_name As String) As Single
    Function GetDouble(ByVal item_name As String) As Double
    Function GetDouble(ByVal item_name As String, ByVal item_index As Integer) As Double
    Function GetString(ByVal item_name As String) As String
    Function GetString(ByVal item_name As String, ByVal item_index As Integer) As String
    Function GetGuid(ByVal item_name As String) As Guid
    Function GetGuid(ByVal item_name As String, ByVal item_index As Integer) As Guid
    Function GetDate(ByVal item_name As String) As DateTime
    Function GetDrawingColor(ByVal item_name As String) As Color
    Function GetDrawingColor(ByVal item_name As String, ByVal item_index As Integer) As Color
    Function GetDrawingPoint(ByVal item_name As String) As Point
    Function GetDrawingPointF(ByVal item_name As String) As PointF
    Function GetDrawingRectangleF(ByVal item_name As String) As RectangleF
    Function GetVersion(ByVal item_name As String) As GH_Version
    Function GetPoint2D(ByVal item_name As String, ByVal item_index As Integer) As GH_Point2D
    Function GetPoint3D(ByVal item_name As String) As GH_Point3D
    Function GetInterval1D(ByVal item_name As String) As GH_Interval1D
    Function GetInterval2D(ByVal item_name As String) As GH_Interval2D
    Function GetLine(ByVal item_name As String) As GH_Line
    Function GetPlane(ByVal item_name As String) As GH_Plane
  End Interface

End Namespace
