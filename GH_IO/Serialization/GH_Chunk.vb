Imports System.Globalization
Imports System.IO
Imports System.Xml
Imports GH_IO.Types

Namespace GH_IO.Serialization

  ''' <summary>One value of a chunk, under a name and an optional index (-1 for none).</summary>
  Friend Class GH_Item
    ''' <summary>
    ''' Name and Index together form the item's key in its chunk (see Key). Index is -1 for items
    ''' stored through the setters that take no index.
    ''' </summary>
    Public Name As String
    Public Index As Integer
    ''' <summary>
    ''' The tag chosen by the setter, not the .NET type of Value, decides how ToXml and WriteTo
    ''' encode the value and how FromXml and ReadFrom decode it.
    ''' </summary>
    Public Type As GH_ItemType
    Public Value As Object
  End Class

  ''' <summary>
  ''' A node of the archive tree: comments, items and child chunks, each kept in the order written.
  ''' Names are matched without regard to case. The same object is the writer and the reader.
  ''' </summary>
  Friend Class GH_Chunk
    Implements GH_IWriter, GH_IReader

    ''' <summary>
    ''' Every chunk of a tree gets the same archive: AddChunk passes m_archive down, so messages
    ''' from any depth end up in that archive's single log.
    ''' </summary>
    Private ReadOnly m_archive As GH_Archive
    Public ReadOnly Name As String
    Public ReadOnly Index As Integer
    Private ReadOnly m_comments As New List(Of String)
    Private ReadOnly m_items As New List(Of GH_Item)
    ''' <summary>
    ''' Both maps mirror their lists. SetItem, AddChunk and RemoveChunk each update the list and the
    ''' map together, so every listed item or chunk has exactly one map entry. Lookups ignore case,
    ''' so "Width" and "width" are the same item.
    ''' </summary>
    Private ReadOnly m_item_map As New Dictionary(Of String, GH_Item)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly m_chunks As New List(Of GH_Chunk)
    Private ReadOnly m_chunk_map As New Dictionary(Of String, GH_Chunk)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal archive As GH_Archive, ByVal name As String, ByVal index As Integer)
      m_archive = archive
      Me.Name = name
      Me.Index = index
    End Sub

    ''' <summary>
    ''' The NUL separator keeps keys apart that plain concatenation would merge. For example, ("P1",
    ''' 2) and ("P", 12) would both give "P12". With the separator they become "P1" NUL "2" and "P"
    ''' NUL "12".
    ''' </summary>
    Private Shared Function Key(ByVal name As String, ByVal index As Integer) As String
      Return name & ChrW(0) & index.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Formats a name for log messages: ("Width", -1) gives 'Width' and ("P", 3) gives 'P'(3).
    ''' </summary>
    Private Shared Function Label(ByVal name As String, ByVal index As Integer) As String
      If index < 0 Then Return "'" & name & "'"
      Return String.Format("'{0}'({1})", name, index)
    End Function

    Public Sub AddMessage(ByVal message As String, ByVal type As GH_Message_Type) Implements GH_IChunk.AddMessage
      m_archive.AddMessage(message, type)
    End Sub

#Region "chunks"
    ''' <summary>Adds a child chunk; one with the same name and index is replaced in place.</summary>
    Friend Function AddChunk(ByVal name As String, ByVal index As Integer) As GH_Chunk
      ' The new chunk is always empty. When the key is already taken, it goes into the old chunk's
      ' list slot, so the write order stays as first used. The old chunk and its whole subtree
      ' leave the tree.
      Dim chunk As New GH_Chunk(m_archive, name, index)
      Dim old As GH_Chunk = Nothing
      If m_chunk_map.TryGetValue(Key(name, index), old) Then
        m_chunks(m_chunks.IndexOf(old)) = chunk
      Else
        m_chunks.Add(chunk)
      End If
      ' A single assignment handles both the new-key case and the replace case.
      m_chunk_map(Key(name, index)) = chunk
      Return chunk
    End Function

    ''' <summary>
    ''' Unlike FindChunk, this logs nothing; GH_Archive.ExtractObject uses it and writes its own
    ''' error.
    ''' </summary>
    Friend Function Child(ByVal name As String, ByVal index As Integer) As GH_Chunk
      Dim chunk As GH_Chunk = Nothing
      m_chunk_map.TryGetValue(Key(name, index), chunk)
      Return chunk
    End Function

    ''' <summary>
    ''' The overload without an index uses -1, so CreateChunk("A") and CreateChunk("A", 0) make two
    ''' different children.
    ''' </summary>
    Public Function CreateChunk(ByVal name As String) As GH_IWriter Implements GH_IWriter.CreateChunk
      Return AddChunk(name, -1)
    End Function

    Public Function CreateChunk(ByVal name As String, ByVal index As Integer) As GH_IWriter Implements GH_IWriter.CreateChunk
      Return AddChunk(name, index)
    End Function

    Public Sub RemoveChunk(ByVal chunk As GH_IWriter) Implements GH_IWriter.RemoveChunk
      Dim c As GH_Chunk = TryCast(chunk, GH_Chunk)
      ' Writers of another class, and chunks that are not direct children of this chunk, are
      ' ignored. The map entry is removed only after the list removal succeeds, so the two stay in
      ' step.
      If c Is Nothing OrElse Not m_chunks.Remove(c) Then Return
      m_chunk_map.Remove(Key(c.Name, c.Index))
    End Sub

    Public Function FindChunk(ByVal name As String) As GH_IReader Implements GH_IReader.FindChunk
      Return FindChunk(name, -1)
    End Function

    Public Function FindChunk(ByVal name As String, ByVal index As Integer) As GH_IReader Implements GH_IReader.FindChunk
      Dim chunk As GH_Chunk = Child(name, index)
      ' A missing child is logged only as info and Nothing is returned, so callers must test the
      ' result before reading from it.
      If chunk Is Nothing Then AddMessage(String.Format("Chunk {0} was not found in chunk {1}.", Label(name, index), Label(Me.Name, Me.Index)), GH_Message_Type.info)
      Return chunk
    End Function

    Public Function ChunkExists(ByVal name As String) As Boolean Implements GH_IReader.ChunkExists
      ' Only the unindexed key is checked, so a child created as "A"(0) gives False here. Nothing
      ' is logged either way.
      Return m_chunk_map.ContainsKey(Key(name, -1))
    End Function

    Public Sub AddComment(ByVal comment As String) Implements GH_IWriter.AddComment
      ' Comments are kept in order and saved with the chunk in both formats; GH_IReader declares
      ' no way to read them back.
      m_comments.Add(comment)
    End Sub
#End Region

#Region "items"
    ''' <summary>
    ''' An existing item is reused, so its position stays where it was first set. Type and value are
    ''' both overwritten, which means setting "X" as an Int32 and then as a String leaves one String
    ''' item. The loaders call this too, so a duplicate key in a file keeps the later value.
    ''' </summary>
    Private Sub SetItem(ByVal name As String, ByVal index As Integer, ByVal type As GH_ItemType, ByVal value As Object)
      Dim item As GH_Item = Nothing
      If Not m_item_map.TryGetValue(Key(name, index), item) Then
        item = New GH_Item With {.Name = name, .Index = index}
        m_items.Add(item)
        m_item_map.Add(Key(name, index), item)
      End If
      item.Type = type
      item.Value = value
    End Sub

    ''' <summary>
    ''' The value of an item as T. A missing item logs a warning, a value that does not convert to
    ''' T an error; both return T's default.
    ''' </summary>
    Private Function GetItem(Of T)(ByVal name As String, ByVal index As Integer) As T
      ' Reading falls back in three steps. First, an item stored as T is returned directly.
      ' Otherwise Convert.ChangeType is tried with the invariant culture: an Int32 5 read through
      ' GetDouble gives 5.0. If that throws, for example for a String "abc" read as Int32, or for
      ' a struct such as Color that cannot convert, an error is logged and T's default is
      ' returned.
      Dim item As GH_Item = Nothing
      If Not m_item_map.TryGetValue(Key(name, index), item) Then
        AddMessage(String.Format("Item {0} is missing from chunk {1}; a default value is used.", Label(name, index), Label(Me.Name, Me.Index)), GH_Message_Type.warning)
        ' Nothing gives T's default: zero or empty for value types, Nothing for String.
        Return Nothing
      End If
      If TypeOf item.Value Is T Then Return DirectCast(item.Value, T)
      Try
        Return DirectCast(Convert.ChangeType(item.Value, GetType(T), CultureInfo.InvariantCulture), T)
      Catch ex As Exception
        ' The message names the stored type tag and the requested .NET type to make mismatches
        ' traceable.
        AddMessage(String.Format("Item {0} in chunk {1} holds a {2} and cannot be read as {3}.", Label(name, index), Label(Me.Name, Me.Index), item.Type, GetType(T).Name), GH_Message_Type.error)
        Return Nothing
      End Try
    End Function

    Public Function ItemExists(ByVal item_name As String) As Boolean Implements GH_IReader.ItemExists
      ' Like ChunkExists, this only checks the unindexed key.
      Return m_item_map.ContainsKey(Key(item_name, -1))
    End Function

    ''' <summary>
    ''' Each setter fixes the type tag for its value. The indexed overloads store under (name,
    ''' index), separate from the plain name.
    ''' </summary>
    Public Sub SetBoolean(ByVal item_name As String, ByVal item_value As Boolean) Implements GH_IWriter.SetBoolean
      SetItem(item_name, -1, GH_ItemType.gh_bool, item_value)
    End Sub
    Public Sub SetInt32(ByVal item_name As String, ByVal item_value As Integer) Implements GH_IWriter.SetInt32
      SetItem(item_name, -1, GH_ItemType.gh_int32, item_value)
    End Sub
    Public Sub SetSingle(ByVal item_name As String, ByVal item_value As Single) Implements GH_IWriter.SetSingle
      SetItem(item_name, -1, GH_ItemType.gh_single, item_value)
    End Sub
    Public Sub SetDouble(ByVal item_name As String, ByVal item_value As Double) Implements GH_IWriter.SetDouble
      SetItem(item_name, -1, GH_ItemType.gh_double, item_value)
    End Sub
    Public Sub SetDouble(ByVal item_name As String, ByVal item_index As Integer, ByVal item_value As Double) Implements GH_IWriter.SetDouble
      SetItem(item_name, item_index, GH_ItemType.gh_double, item_value)
    End Sub
    Public Sub SetString(ByVal item_name As String, ByVal item_value As String) Implements GH_IWriter.SetString
      SetItem(item_name, -1, GH_ItemType.gh_string, item_value)
    End Sub
    Public Sub SetString(ByVal item_name As String, ByVal item_index As Integer, ByVal item_value As String) Implements GH_IWriter.SetString
      SetItem(item_name, item_index, GH_ItemType.gh_string, item_value)
    End Sub
    Public Sub SetGuid(ByVal item_name As String, ByVal item_value As Guid) Implements GH_IWriter.SetGuid
      SetItem(item_name, -1, GH_ItemType.gh_guid, item_value)
    End Sub
    Public Sub SetGuid(ByVal item_name As String, ByVal item_index As Integer, ByVal item_value As Guid) Implements GH_IWriter.SetGuid
      SetItem(item_name, item_index, GH_ItemType.gh_guid, item_value)
    End Sub
    Public Sub SetDate(ByVal item_name As String, ByVal item_value As DateTime) Implements GH_IWriter.SetDate
      SetItem(item_name, -1, GH_ItemType.gh_date, item_value)
    End Sub
    Public Sub SetDrawingColor(ByVal item_name As String, ByVal item_value As Color) Implements GH_IWriter.SetDrawingColor
      SetItem(item_name, -1, GH_ItemType.gh_drawing_color, item_value)
    End Sub
    Public Sub SetDrawingColor(ByVal item_name As String, ByVal item_index As Integer, ByVal item_value As Color) Implements GH_IWriter.SetDrawingColor
      SetItem(item_name, item_index, GH_ItemType.gh_drawing_color, item_value)
    End Sub
    Public Sub SetDrawingPoint(ByVal item_name As String, ByVal item_value As Point) Implements GH_IWriter.SetDrawingPoint
      SetItem(item_name, -1, GH_ItemType.gh_drawing_point, item_value)
    End Sub
    Public Sub SetDrawingPointF(ByVal item_name As String, ByVal item_value As PointF) Implements GH_IWriter.SetDrawingPointF
      SetItem(item_name, -1, GH_ItemType.gh_drawing_pointf, item_value)
    End Sub
    Public Sub SetDrawingRectangleF(ByVal item_name As String, ByVal item_value As RectangleF) Implements GH_IWriter.SetDrawingRectangleF
      SetItem(item_name, -1, GH_ItemType.gh_drawing_rectanglef, item_value)
    End Sub
    Public Sub SetVersion(ByVal item_name As String, ByVal major As Integer, ByVal minor As Integer, ByVal revision As Integer) Implements GH_IWriter.SetVersion
      ' The three numbers are stored together as one GH_Version value under a single tag.
      SetItem(item_name, -1, GH_ItemType.gh_version, New GH_Version(major, minor, revision))
    End Sub
    Public Sub SetPoint2D(ByVal item_name As String, ByVal item_index As Integer, ByVal item_value As GH_Point2D) Implements GH_IWriter.SetPoint2D
      SetItem(item_name, item_index, GH_ItemType.gh_point2d, item_value)
    End Sub
    Public Sub SetPoint3D(ByVal item_name As String, ByVal item_value As GH_Point3D) Implements GH_IWriter.SetPoint3D
      SetItem(item_name, -1, GH_ItemType.gh_point3d, item_value)
    End Sub
    Public Sub SetInterval1D(ByVal item_name As String, ByVal item_value As GH_Interval1D) Implements GH_IWriter.SetInterval1D
      SetItem(item_name, -1, GH_ItemType.gh_interval1d, item_value)
    End Sub
    Public Sub SetInterval2D(ByVal item_name As String, ByVal item_value As GH_Interval2D) Implements GH_IWriter.SetInterval2D
      SetItem(item_name, -1, GH_ItemType.gh_interval2d, item_value)
    End Sub
    Public Sub SetLine(ByVal item_name As String, ByVal item_value As GH_Line) Implements GH_IWriter.SetLine
      SetItem(item_name, -1, GH_ItemType.gh_line, item_value)
    End Sub
    Public Sub SetPlane(ByVal item_name As String, ByVal item_value As GH_Plane) Implements GH_IWriter.SetPlane
      SetItem(item_name, -1, GH_ItemType.gh_plane, item_value)
    End Sub

    ''' <summary>
    ''' Every getter delegates to GetItem. Reading with a different getter than the one the item was
    ''' set with works only where Convert.ChangeType can convert the stored value.
    ''' </summary>
    Public Function GetBoolean(ByVal item_name As String) As Boolean Implements GH_IReader.GetBoolean
      Return GetItem(Of Boolean)(item_name, -1)
    End Function
    Public Function GetInt32(ByVal item_name As String) As Integer Implements GH_IReader.GetInt32
      Return GetItem(Of Integer)(item_name, -1)
    End Function
    Public Function GetSingle(ByVal item_name As String) As Single Implements GH_IReader.GetSingle
      Return GetItem(Of Single)(item_name, -1)
    End Function
    Public Function GetDouble(ByVal item_name As String) As Double Implements GH_IReader.GetDouble
      Return GetItem(Of Double)(item_name, -1)
    End Function
    Public Function GetDouble(ByVal item_name As String, ByVal item_index As Integer) As Double Implements GH_IReader.GetDouble
      ' Reads the key (name, index), which never matches an item set without an index.
      Return GetItem(Of Double)(item_name, item_index)
    End Function
    Public Function GetString(ByVal item_name As String) As String Implements GH_IReader.GetString
      Return GetItem(Of String)(item_name, -1)
    End Function
    Public Function GetString(ByVal item_name As String, ByVal item_index As Integer) As String Implements GH_IReader.GetString
      Return GetItem(Of String)(item_name, item_index)
    End Function
    Public Function GetGuid(ByVal item_name As String) As Guid Implements GH_IReader.GetGuid
      Return GetItem(Of Guid)(item_name, -1)
    End Function
    Public Function GetGuid(ByVal item_name As String, ByVal item_index As Integer) As Guid Implements GH_IReader.GetGuid
      Return GetItem(Of Guid)(item_name, item_index)
    End Function
    Public Function GetDate(ByVal item_name As String) As DateTime Implements GH_IReader.GetDate
      Return GetItem(Of DateTime)(item_name, -1)
    End Function
    Public Function GetDrawingColor(ByVal item_name As String) As Color Implements GH_IReader.GetDrawingColor
      Return GetItem(Of Color)(item_name, -1)
    End Function
    Public Function GetDrawingColor(ByVal item_name As String, ByVal item_index As Integer) As Color Implements GH_IReader.GetDrawingColor
      Return GetItem(Of Color)(item_name, item_index)
    End Function
    Public Function GetDrawingPoint(ByVal item_name As String) As Point Implements GH_IReader.GetDrawingPoint
      Return GetItem(Of Point)(item_name, -1)
    End Function
    Public Function GetDrawingPointF(ByVal item_name As String) As PointF Implements GH_IReader.GetDrawingPointF
      Return GetItem(Of PointF)(item_name, -1)
    End Function
    Public Function GetDrawingRectangleF(ByVal item_name As String) As RectangleF Implements GH_IReader.GetDrawingRectangleF
      Return GetItem(Of RectangleF)(item_name, -1)
    End Function
    Public Function GetVersion(ByVal item_name As String) As GH_Version Implements GH_IReader.GetVersion
      Return GetItem(Of GH_Version)(item_name, -1)
    End Function
    Public Function GetPoint2D(ByVal item_name As String, ByVal item_index As Integer) As GH_Point2D Implements GH_IReader.GetPoint2D
      Return GetItem(Of GH_Point2D)(item_name, item_index)
    End Function
    Public Function GetPoint3D(ByVal item_name As String) As GH_Point3D Implements GH_IReader.GetPoint3D
      Return GetItem(Of GH_Point3D)(item_name, -1)
    End Function
    Public Function GetInterval1D(ByVal item_name As String) As GH_Interval1D Implements GH_IReader.GetInterval1D
      Return GetItem(Of GH_Interval1D)(item_name, -1)
    End Function
    Public Function GetInterval2D(ByVal item_name As String) As GH_Interval2D Implements GH_IReader.GetInterval2D
      Return GetItem(Of GH_Interval2D)(item_name, -1)
    End Function
    Public Function GetLine(ByVal item_name As String) As GH_Line Implements GH_IReader.GetLine
      Return GetItem(Of GH_Line)(item_name, -1)
    End Function
    Public Function GetPlane(ByVal item_name As String) As GH_Plane Implements GH_IReader.GetPlane
      Return GetItem(Of GH_Plane)(item_name, -1)
    End Function
#End Region

#Region "xml"
    ''' <summary>
    ''' This chunk as an element: name and index attributes, comments, an items element and a
    ''' chunks element. Simple values are the item's text, composite values one child per field.
    ''' </summary>
    Friend Function ToXml(ByVal doc As XmlDocument, ByVal tag As String) As XmlElement
      Dim el As XmlElement = doc.CreateElement(tag)
      el.SetAttribute("name", Name)
      ' The index attribute is left out for -1; IndexOf turns a missing attribute back into -1.
      If Index >= 0 Then el.SetAttribute("index", Index.ToString(CultureInfo.InvariantCulture))
      For Each comment As String In m_comments
        el.AppendChild(doc.CreateComment(comment))
      Next
      If m_items.Count > 0 Then
        Dim items As XmlElement = doc.CreateElement("items")
        items.SetAttribute("count", m_items.Count.ToString(CultureInfo.InvariantCulture))
        For Each item As GH_Item In m_items
          Dim iel As XmlElement = doc.CreateElement("item")
          iel.SetAttribute("name", item.Name)
          If item.Index >= 0 Then iel.SetAttribute("index", item.Index.ToString(CultureInfo.InvariantCulture))
          iel.SetAttribute("type_name", item.Type.ToString())
          ' Pack's result lines up with FieldNames by position. When FieldNames is Nothing, the
          ' single field becomes the item's text; otherwise each field becomes a child element
          ' named after it.
          Dim fields As Object() = GH_ItemCodec.Pack(item.Type, item.Value)
          Dim names As String() = GH_ItemCodec.FieldNames(item.Type)
          If names Is Nothing Then
            iel.InnerText = GH_ItemCodec.ToText(fields(0))
          Else
            For i As Integer = 0 To names.Length - 1
              iel.AppendChild(doc.CreateElement(names(i))).InnerText = GH_ItemCodec.ToText(fields(i))
            Next
          End If
          items.AppendChild(iel)
        Next
        el.AppendChild(items)
      End If
      If m_chunks.Count > 0 Then
        Dim chunks As XmlElement = doc.CreateElement("chunks")
        chunks.SetAttribute("count", m_chunks.Count.ToString(CultureInfo.InvariantCulture))
        For Each chunk As GH_Chunk In m_chunks
          ' Recursion writes the whole subtree. Children use the tag "chunk"; the root's tag comes
          ' from the caller.
          chunks.AppendChild(chunk.ToXml(doc, "chunk"))
        Next
        el.AppendChild(chunks)
      End If
      Return el
    End Function

    Private Shared Function IndexOf(ByVal el As XmlElement) As Integer
      If Not el.HasAttribute("index") Then Return -1
      ' A non-integer attribute throws here; Deserialize_Xml catches it and logs it as an error.
      Return Integer.Parse(el.GetAttribute("index"), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Fills this (empty) chunk from an element written by ToXml.</summary>
    Friend Sub FromXml(ByVal el As XmlElement)
      ' Whitespace text nodes, kept because Deserialize_Xml preserves whitespace, are neither
      ' comments nor named "items" or "chunks", so they are passed over, like any other unknown
      ' node.
      For Each node As XmlNode In el.ChildNodes
        If node.NodeType = XmlNodeType.Comment Then
          m_comments.Add(node.Value)
        ElseIf node.Name = "items" Then
          For Each iel As XmlNode In node.ChildNodes
            If Not TypeOf iel Is XmlElement Then Continue For
            ' An unknown type_name makes Enum.Parse throw, which ends the whole load with a logged
            ' error.
            Dim type As GH_ItemType = CType([Enum].Parse(GetType(GH_ItemType), iel.Attributes("type_name").Value), GH_ItemType)
            ' One FieldKind is used for every field of the item, so all of its fields are parsed
            ' as the same kind.
            Dim kind As System.Type = GH_ItemCodec.FieldKind(type)
            Dim names As String() = GH_ItemCodec.FieldNames(type)
            Dim fields As Object()
            If names Is Nothing Then
              fields = New Object() {GH_ItemCodec.FromText(kind, iel.InnerText)}
            Else
              fields = New Object(names.Length - 1) {}
              For i As Integer = 0 To names.Length - 1
                ' The indexer returns the first child element with that field name. If the element
                ' is missing, reading InnerText throws and the load fails.
                fields(i) = GH_ItemCodec.FromText(kind, iel(names(i)).InnerText)
              Next
            End If
            SetItem(iel.Attributes("name").Value, IndexOf(DirectCast(iel, XmlElement)), type, GH_ItemCodec.Unpack(type, fields))
          Next
        ElseIf node.Name = "chunks" Then
          For Each cel As XmlNode In node.ChildNodes
            If Not TypeOf cel Is XmlElement Then Continue For
            ' The child is added first and then filled recursively. A repeated name and index in
            ' the XML replaces the earlier child.
            AddChunk(cel.Attributes("name").Value, IndexOf(DirectCast(cel, XmlElement))).FromXml(DirectCast(cel, XmlElement))
          Next
        End If
      Next
    End Sub
#End Region

#Region "binary"
    ''' <summary>This chunk and its subtree in the layout of .gh files.</summary>
    Friend Sub WriteTo(ByVal bw As BinaryWriter)
      ' The record layout is: name string, Int32 index, comment count and comments, item count and
      ' items, chunk count and child records. ReadFromFile reads the root's name and index itself
      ' before calling ReadFrom, so ReadFrom starts at the comment count.
      bw.Write(Name)
      bw.Write(Index)
      bw.Write(m_comments.Count)
      For Each comment As String In m_comments
        bw.Write(comment)
      Next
      bw.Write(m_items.Count)
      For Each item As GH_Item In m_items
        bw.Write(item.Name)
        bw.Write(item.Index)
        ' The tag is stored as one byte; CByte throws OverflowException for a tag value outside 0
        ' to 255.
        bw.Write(CByte(item.Type))
        ' The field count is not written. ReadFrom derives it from FieldNames (one field when that
        ' is Nothing), so Pack must return exactly that many fields, or every later read in the
        ' stream is misaligned.
        For Each field As Object In GH_ItemCodec.Pack(item.Type, item.Value)
          GH_ItemCodec.WriteField(bw, field)
        Next
      Next
      bw.Write(m_chunks.Count)
      For Each chunk As GH_Chunk In m_chunks
        chunk.WriteTo(bw)
      Next
    End Sub

    ''' <summary>Fills this (empty) chunk from the rest of a record written by WriteTo.</summary>
    Friend Sub ReadFrom(ByVal br As BinaryReader)
      ' Reads must mirror WriteTo field for field. The loop limit is read once, so a count of 0
      ' runs no iterations.
      For i As Integer = 1 To br.ReadInt32()
        m_comments.Add(br.ReadString())
      Next
      For i As Integer = 1 To br.ReadInt32()
        Dim name As String = br.ReadString()
        Dim index As Integer = br.ReadInt32()
        Dim type As GH_ItemType = CType(br.ReadByte(), GH_ItemType)
        Dim names As String() = GH_ItemCodec.FieldNames(type)
        ' New Object(0) is a one-element array, which matches the single field of a type without
        ' field names.
        Dim fields As Object() = New Object(If(names Is Nothing, 0, names.Length - 1)) {}
        For f As Integer = 0 To fields.Length - 1
          fields(f) = GH_ItemCodec.ReadField(br, GH_ItemCodec.FieldKind(type))
        Next
        SetItem(name, index, type, GH_ItemCodec.Unpack(type, fields))
      Next
      For i As Integer = 1 To br.ReadInt32()
        ' The name is read into a variable before the index, matching the order in which WriteTo
        ' wrote them.
        Dim name As String = br.ReadString()
        ' AddChunk gives an empty child, and ReadFrom then consumes that child's entire record
        ' before the next sibling is read.
        AddChunk(name, br.ReadInt32()).ReadFrom(br)
      Next
    End Sub
#End Region

  End Class

End Namespace
