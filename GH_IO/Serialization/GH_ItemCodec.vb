Imports System.Globalization
Imports System.IO
Imports GH_IO.Types

Namespace GH_IO.Serialization

  ''' <summary>The value types an item can hold. The numbers are stored in .gh files.</summary>
  Friend Enum GH_ItemType As Byte
    ''' <summary>
    ''' Values 1 to 7 are simple types stored as one field; from gh_drawing_color (8) on, each type
    ''' is composite and has its own row of names in FieldNames.
    ''' </summary>
    gh_bool = 1
    gh_int32 = 2
    gh_single = 3
    gh_double = 4
    gh_string = 5
    gh_guid = 6
    gh_date = 7
    gh_drawing_color = 8
    gh_drawing_point = 9
    gh_drawing_pointf = 10
    gh_drawing_rectanglef = 11
    gh_version = 12
    gh_point2d = 13
    gh_point3d = 14
    gh_interval1d = 15
    gh_interval2d = 16
    gh_line = 17
    gh_plane = 18
  End Enum

  ''' <summary>
  ''' Turns item values into fields and back. A simple value is one field; a composite value is a
  ''' row of named fields of one kind (Int32, Single or Double). XML writes fields as text, .gh
  ''' files write them with a BinaryWriter.
  ''' </summary>
  Friend NotInheritable Class GH_ItemCodec

    ''' <summary>
    ''' Private so that the class, which has only Shared members, is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>Field names of a composite type; Nothing for a simple one.</summary>
    Public Shared Function FieldNames(ByVal type As GH_ItemType) As String()
      ' The order of the names is the order of the fields in Pack and Unpack; a colour, for
      ' example, packs as A, R, G, B, and it can only be rebuilt in that same order.
      Select Case type
        Case GH_ItemType.gh_drawing_color : Return New String() {"A", "R", "G", "B"}
        Case GH_ItemType.gh_drawing_point, GH_ItemType.gh_drawing_pointf, GH_ItemType.gh_point2d : Return New String() {"X", "Y"}
        Case GH_ItemType.gh_drawing_rectanglef : Return New String() {"X", "Y", "W", "H"}
        Case GH_ItemType.gh_version : Return New String() {"Major", "Minor", "Revision"}
        Case GH_ItemType.gh_point3d : Return New String() {"X", "Y", "Z"}
        Case GH_ItemType.gh_interval1d : Return New String() {"A", "B"}
        Case GH_ItemType.gh_interval2d : Return New String() {"U0", "U1", "V0", "V1"}
        Case GH_ItemType.gh_line : Return New String() {"Ax", "Ay", "Az", "Bx", "By", "Bz"}
        Case GH_ItemType.gh_plane : Return New String() {"Ox", "Oy", "Oz", "Xx", "Xy", "Xz", "Yx", "Yy", "Yz"}
      End Select
      ' Simple types (gh_bool through gh_date) reach this line; Pack and Unpack use one field for
      ' them.
      Return Nothing
    End Function

    ''' <summary>The .NET type of every field of an item type.</summary>
    Public Shared Function FieldKind(ByVal type As GH_ItemType) As System.Type
      Select Case type
        Case GH_ItemType.gh_bool : Return GetType(Boolean)
        ' Colour channels and version parts are stored as Int32 fields, which is why Pack widens
        ' the Color bytes with CInt.
        Case GH_ItemType.gh_int32, GH_ItemType.gh_drawing_color, GH_ItemType.gh_drawing_point, GH_ItemType.gh_version : Return GetType(Integer)
        Case GH_ItemType.gh_single, GH_ItemType.gh_drawing_pointf, GH_ItemType.gh_drawing_rectanglef : Return GetType(Single)
        Case GH_ItemType.gh_string : Return GetType(String)
        Case GH_ItemType.gh_guid : Return GetType(Guid)
        Case GH_ItemType.gh_date : Return GetType(DateTime)
      End Select
      ' Every other type gets Double fields, including the point, interval, line and plane types
      ' and any unlisted value.
      Return GetType(Double)
    End Function

    ''' <summary>
    ''' Splits a value into its fields in FieldNames order, each of FieldKind's type; a simple type
    ''' becomes a one-element array holding the value itself. For example, Color.FromArgb(255, 10,
    ''' 20, 30) packs as the Integers {255, 10, 20, 30}. A value of the wrong type for the given
    ''' item type fails in CType with an InvalidCastException.
    ''' </summary>
    Public Shared Function Pack(ByVal type As GH_ItemType, ByVal value As Object) As Object()
      Select Case type
        Case GH_ItemType.gh_drawing_color
          Dim c As Color = CType(value, Color)
          Return New Object() {CInt(c.A), CInt(c.R), CInt(c.G), CInt(c.B)}
        Case GH_ItemType.gh_drawing_point
          Dim p As Point = CType(value, Point)
          Return New Object() {p.X, p.Y}
        Case GH_ItemType.gh_drawing_pointf
          Dim p As PointF = CType(value, PointF)
          Return New Object() {p.X, p.Y}
        Case GH_ItemType.gh_drawing_rectanglef
          Dim r As RectangleF = CType(value, RectangleF)
          Return New Object() {r.X, r.Y, r.Width, r.Height}
        Case GH_ItemType.gh_version
          Dim v As GH_Version = CType(value, GH_Version)
          Return New Object() {v.Major, v.Minor, v.Revision}
        Case GH_ItemType.gh_point2d
          Dim p As GH_Point2D = CType(value, GH_Point2D)
          Return New Object() {p.x, p.y}
        Case GH_ItemType.gh_point3d
          Dim p As GH_Point3D = CType(value, GH_Point3D)
          Return New Object() {p.x, p.y, p.z}
        Case GH_ItemType.gh_interval1d
          Dim i As GH_Interval1D = CType(value, GH_Interval1D)
          Return New Object() {i.a, i.b}
        Case GH_ItemType.gh_interval2d
          Dim i As GH_Interval2D = CType(value, GH_Interval2D)
          ' The u interval comes first, matching the names U0, U1, V0, V1.
          Return New Object() {i.u.a, i.u.b, i.v.a, i.v.b}
        Case GH_ItemType.gh_line
          Dim l As GH_Line = CType(value, GH_Line)
          Return New Object() {l.A.x, l.A.y, l.A.z, l.B.x, l.B.y, l.B.z}
        Case GH_ItemType.gh_plane
          Dim p As GH_Plane = CType(value, GH_Plane)
          Return New Object() {p.Origin.x, p.Origin.y, p.Origin.z, p.XAxis.x, p.XAxis.y, p.XAxis.z, p.YAxis.x, p.YAxis.y, p.YAxis.z}
      End Select
      Return New Object() {value}
    End Function

    ''' <summary>
    ''' Rebuilds a value from fields in the order Pack produced them. f must hold at least as many
    ''' entries as FieldNames lists, or the indexing throws. The Object fields are converted to the
    ''' constructors' parameter types at run time, so a field that cannot convert fails here.
    ''' </summary>
    Public Shared Function Unpack(ByVal type As GH_ItemType, ByVal f As Object()) As Object
      Select Case type
        Case GH_ItemType.gh_drawing_color : Return Color.FromArgb(f(0), f(1), f(2), f(3))
        Case GH_ItemType.gh_drawing_point : Return New Point(f(0), f(1))
        Case GH_ItemType.gh_drawing_pointf : Return New PointF(f(0), f(1))
        Case GH_ItemType.gh_drawing_rectanglef : Return New RectangleF(f(0), f(1), f(2), f(3))
        Case GH_ItemType.gh_version : Return New GH_Version(f(0), f(1), f(2))
        Case GH_ItemType.gh_point2d : Return New GH_Point2D(f(0), f(1))
        Case GH_ItemType.gh_point3d : Return New GH_Point3D(f(0), f(1), f(2))
        Case GH_ItemType.gh_interval1d : Return New GH_Interval1D(f(0), f(1))
        Case GH_ItemType.gh_interval2d : Return New GH_Interval2D(f(0), f(1), f(2), f(3))
        Case GH_ItemType.gh_line : Return New GH_Line(f(0), f(1), f(2), f(3), f(4), f(5))
        Case GH_ItemType.gh_plane : Return New GH_Plane(f(0), f(1), f(2), f(3), f(4), f(5), f(6), f(7), f(8))
      End Select
      ' For simple types the single field is the value.
      Return f(0)
    End Function

    ''' <summary>Field as XML text; numbers round-trip exactly.</summary>
    Public Shared Function ToText(ByVal field As Object) As String
      ' Nothing becomes empty text, so a Nothing string reads back through FromText as an empty
      ' string.
      If field Is Nothing Then Return String.Empty
      ' The R format with the invariant culture writes text that parses back to the same value and
      ' always uses a point as the decimal separator; for example, 0.1 stays "0.1" in every
      ' locale.
      If TypeOf field Is Double Then Return DirectCast(field, Double).ToString("R", CultureInfo.InvariantCulture)
      If TypeOf field Is Single Then Return DirectCast(field, Single).ToString("R", CultureInfo.InvariantCulture)
      ' These are lowercase literals; Convert.ChangeType to Boolean in FromText accepts them.
      If TypeOf field Is Boolean Then Return If(DirectCast(field, Boolean), "true", "false")
      ' The o format keeps the DateTime kind and full precision, and FromText parses it back with
      ' RoundtripKind so that the kind survives.
      If TypeOf field Is DateTime Then Return DirectCast(field, DateTime).ToString("o", CultureInfo.InvariantCulture)
      ' Integers and Guids end up here; a Guid gives its 36-character hyphenated form, which the
      ' Guid constructor in FromText accepts.
      Return Convert.ToString(field, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Parses text into a field of the given kind, normally FieldKind's result; malformed text
    ''' throws instead of giving a default.
    ''' </summary>
    Public Shared Function FromText(ByVal kind As System.Type, ByVal text As String) As Object
      If kind Is GetType(String) Then Return text
      If kind Is GetType(Guid) Then Return New Guid(text)
      If kind Is GetType(DateTime) Then Return DateTime.Parse(text, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind)
      Return Convert.ChangeType(text, kind, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Writes one field with no type tag, so ReadField must be given the same kind to read it back.
    ''' A Boolean takes 1 byte, Integer and Single take 4, Double and DateTime take 8, a Guid takes
    ''' 16, and BinaryWriter gives a string a length prefix.
    ''' </summary>
    Public Shared Sub WriteField(ByVal bw As BinaryWriter, ByVal field As Object)
      If TypeOf field Is Boolean Then
        bw.Write(DirectCast(field, Boolean))
      ElseIf TypeOf field Is Integer Then
        bw.Write(DirectCast(field, Integer))
      ElseIf TypeOf field Is Single Then
        bw.Write(DirectCast(field, Single))
      ElseIf TypeOf field Is Double Then
        bw.Write(DirectCast(field, Double))
      ElseIf TypeOf field Is Guid Then
        ' The 16 raw bytes are written without a length prefix; ReadField reads exactly 16 back.
        bw.Write(DirectCast(field, Guid).ToByteArray())
      ElseIf TypeOf field Is DateTime Then
        ' ToBinary packs ticks and kind into one Int64, which DateTime.FromBinary restores.
        bw.Write(DirectCast(field, DateTime).ToBinary())
      Else
        ' Strings; Nothing is written as an empty string, as in XML.
        bw.Write(If(CStr(field), String.Empty))
      End If
    End Sub

    ''' <summary>
    ''' Dispatches on the expected kind, not on anything in the stream, so a mismatched kind
    ''' misreads this field and every field after it.
    ''' </summary>
    Public Shared Function ReadField(ByVal br As BinaryReader, ByVal kind As System.Type) As Object
      If kind Is GetType(Boolean) Then Return br.ReadBoolean()
      If kind Is GetType(Integer) Then Return br.ReadInt32()
      If kind Is GetType(Single) Then Return br.ReadSingle()
      If kind Is GetType(Double) Then Return br.ReadDouble()
      If kind Is GetType(Guid) Then Return New Guid(br.ReadBytes(16))
      If kind Is GetType(DateTime) Then Return DateTime.FromBinary(br.ReadInt64())
      ' Any kind not matched above is read as a length-prefixed string; String is the only other
      ' kind FieldKind returns.
      Return br.ReadString()
    End Function

  End Class

End Namespace
