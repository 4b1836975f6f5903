Imports System.IO
Imports GH_IO.Serialization
Imports GH_IO.Types

Namespace GH_IO.Tests

  ''' <summary>
  ''' Round-trips one nested item tree through GH_Archive as an XML string and as binary and XML
  ''' files, then checks how missing data is logged per level and how versions order.
  ''' </summary>
  Public Class ArchiveTests

    ''' <summary>Writes the tree given to it; on Read keeps the reader for the test to look at.</summary>
    Private Class Sample
      Implements GH_IO.GH_ISerializable
      ''' <summary>
      ''' Set only by Read, so after ExtractObject the test reads the archive's data through it; it
      ''' stays Nothing if Read never ran.
      ''' </summary>
      Public Reader As GH_IReader
      ''' <summary>
      ''' AppendObject gets the whole sample tree from Fill, and the True returned is what its
      ''' success assertion depends on.
      ''' </summary>
      Public Function Write(ByVal writer As GH_IWriter) As Boolean Implements GH_IO.GH_ISerializable.Write
        Fill(writer)
        Return True
      End Function
      ''' <summary>
      ''' Keeping the reader instead of checking here lets every route share Check, and lets a test
      ''' look up absent items afterwards and count the messages they log.
      ''' </summary>
      Public Function Read(ByVal reader As GH_IReader) As Boolean Implements GH_IO.GH_ISerializable.Read
        Me.Reader = reader
        Return True
      End Function
    End Class

    Private Shared ReadOnly Id As New Guid("0f8fad5b-d9cb-469f-a165-70867728950e")
    ''' <summary>
    ''' Stamp has a 123 ms part, so the date equality in Check holds only if dates keep at least
    ''' millisecond precision.
    ''' </summary>
    Private Shared ReadOnly Stamp As New DateTime(2024, 2, 29, 13, 45, 7, 123, DateTimeKind.Utc)

    ''' <summary>
    ''' Writes one top-level item of each kind under its own name, then two "Child" chunks (index 0
    ''' and 1), each with indexed items and a nested "Leaf" chunk, giving three levels; Check reads
    ''' the same names and indices back.
    ''' </summary>
    Private Shared Sub Fill(ByVal w As GH_IWriter)
      w.AddComment("sample tree")
      w.SetBoolean("bool", True)
      w.SetInt32("int", -42)
      w.SetSingle("single", 1.25F)
      w.SetDouble("double", Math.PI)
      ' The CR LF pair and the <&> characters must survive XML escaping, and the two-space "blank"
      ' string below must come back untrimmed.
      w.SetString("string", "two" & vbCrLf & "lines <&>")
      w.SetString("blank", "  ")
      w.SetGuid("guid", Id)
      w.SetDate("date", Stamp)
      ' An alpha of 10 rather than 255 makes the ARGB comparison fail if alpha is lost.
      w.SetDrawingColor("color", Color.FromArgb(10, 20, 30, 40))
      w.SetDrawingPoint("point", New Point(3, -4))
      w.SetDrawingPointF("pointf", New PointF(0.5F, -1.5F))
      w.SetDrawingRectangleF("rect", New RectangleF(1, 2, 3.5F, 4))
      w.SetVersion("version", 1, 2, 3)
      w.SetPoint3D("p3", New GH_Point3D(1, 2, 3))
      w.SetInterval1D("i1", New GH_Interval1D(-1, 0.1))
      w.SetInterval2D("i2", New GH_Interval2D(0, 1, 2, 3))
      w.SetLine("line", New GH_Line(1, 2, 3, 4, 5, 6))
      w.SetPlane("plane", New GH_Plane(1, 2, 3, 1, 0, 0, 0, 1, 0))
      ' Both children use the same item names and tell them apart by index i; for i = 1 that is d
      ' = 1.5, s = "s1", red channel 1 and point (1, -1).
      For i As Integer = 0 To 1
        Dim c As GH_IWriter = w.CreateChunk("Child", i)
        c.SetDouble("d", i, i + 0.5)
        c.SetString("s", i, "s" & i)
        c.SetGuid("g", i, Id)
        c.SetDrawingColor("c", i, Color.FromArgb(255, i, 0, 0))
        c.SetPoint2D("v", i, New GH_Point2D(i, -i))
        c.CreateChunk("Leaf").SetBoolean("deep", True)
      Next
    End Sub

    Private Shared Sub Check(ByVal r As GH_IReader)
      Assert.True(r.GetBoolean("bool"))
      Assert.Equal(-42, r.GetInt32("int"))
      Assert.Equal(1.25F, r.GetSingle("single"))
      ' Exact equality for Math.PI passes only if the double round-trips without loss on every
      ' route.
      Assert.Equal(Math.PI, r.GetDouble("double"))
      Assert.Equal("two" & vbCrLf & "lines <&>", r.GetString("string"))
      Assert.Equal("  ", r.GetString("blank"))
      Assert.Equal(Id, r.GetGuid("guid"))
      Assert.Equal(Stamp, r.GetDate("date"))
      ' The comparison uses the ARGB integers because Color equality also looks at name and state,
      ' not only the channels.
      Assert.Equal(Color.FromArgb(10, 20, 30, 40).ToArgb(), r.GetDrawingColor("color").ToArgb())
      Assert.Equal(New PointF(0.5F, -1.5F), r.GetDrawingPointF("pointf"))
      Assert.Equal(New RectangleF(1, 2, 3.5F, 4), r.GetDrawingRectangleF("rect"))
      Assert.Equal("1.2.3", r.GetVersion("version").ToString())
      Assert.Equal(New GH_Point3D(1, 2, 3), r.GetPoint3D("p3"))
      Assert.Equal(New GH_Interval1D(-1, 0.1), r.GetInterval1D("i1"))
      Assert.Equal(New GH_Interval2D(0, 1, 2, 3), r.GetInterval2D("i2"))
      Assert.Equal(New GH_Line(1, 2, 3, 4, 5, 6), r.GetLine("line"))
      Assert.Equal(New GH_Plane(1, 2, 3, 1, 0, 0, 0, 1, 0), r.GetPlane("plane"))
      For i As Integer = 0 To 1
        Dim c As GH_IReader = r.FindChunk("Child", i)
        Assert.Equal(i + 0.5, c.GetDouble("d", i))
        Assert.Equal("s" & i, c.GetString("s", i))
        Assert.Equal(Id, c.GetGuid("g", i))
        Assert.Equal(i, CInt(c.GetDrawingColor("c", i).R))
        Assert.Equal(New GH_Point2D(i, -i), c.GetPoint2D("v", i))
        Assert.True(c.FindChunk("Leaf").GetBoolean("deep"))
      Next
    End Sub

    ''' <summary>
    ''' The route is either the in-memory XML string or a file extension: ".gh" for binary, ".ghx"
    ''' for XML.
    ''' </summary>
    <Theory>
    <InlineData("xml")>
    <InlineData(".gh")>
    <InlineData(".ghx")>
    Public Sub NestedTreeRoundTrips(ByVal route As String)
      Dim source As New GH_Archive()
      Assert.True(source.AppendObject(New Sample(), "Data"))

      Dim copy As New GH_Archive()
      If route = "xml" Then
        Assert.True(copy.Deserialize_Xml(source.Serialize_Xml()))
      Else
        ' A new Guid gives each run its own temp file, and the route string becomes the file's
        ' extension.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & route)
        Try
          Assert.True(source.WriteToFile(path, True, True))
          ' After leading whitespace, a .ghx file must begin with '<' and a .gh file must not.
          Assert.Equal(route = ".ghx", File.ReadAllText(path).TrimStart().StartsWith("<"))
          Assert.True(copy.ReadFromFile(path))
        Finally
          ' Runs even when an assertion fails, so no temp file is left behind.
          File.Delete(path)
        End Try
      End If

      Dim target As New Sample()
      ' ExtractObject hands target.Read the reader for the "Data" node, and Sample keeps it for
      ' Check.
      Assert.True(copy.ExtractObject(target, "Data"))
      Check(target.Reader)
      ' Zero messages means none of the lookups in Check found an item missing.
      Assert.Equal(0, copy.MessageCount())
      ' Items without a Get (drawing point) and comments survive too: the trees print alike.
      Assert.Equal(source.Serialize_Xml(), copy.Serialize_Xml())
    End Sub

    <Fact>
    Public Sub MissingDataIsLoggedByLevel()
      Dim archive As New GH_Archive()
      archive.CreateTopLevelNode("Data").SetInt32("present", 1)
      Dim target As New Sample()
      Assert.True(archive.ExtractObject(target, "Data"))

      ' An absent item reads as 0 for an integer and Nothing for a string, and each of these two
      ' lookups logs one message at the second flag's level.
      Assert.Equal(0, target.Reader.GetInt32("absent"))
      Assert.Null(target.Reader.GetString("absent"))
      Assert.Equal(2, archive.MessageCount(False, True, False))

      ' A missing chunk comes back as Nothing and logs one message at the first flag's level.
      Assert.Null(target.Reader.FindChunk("absent"))
      Assert.Equal(1, archive.MessageCount(True, False, False))

      Assert.False(archive.ExtractObject(target, "Nowhere"))
      Assert.False(archive.Deserialize_Xml("<not xml"))
      ' A missing top-level node and unparsable XML each return False and log one message at the
      ' third flag's level; the total of 5 = 2 + 1 + 2 shows no other call logged anything.
      Assert.Equal(2, archive.MessageCount(False, False, True))
      Assert.Equal(5, archive.MessageCount())

      archive.ClearMessages()
      Assert.Equal(0, archive.MessageCount())
    End Sub

    <Fact>
    Public Sub VersionsCompareAndPrint()
      Dim v As New GH_Version(1, 2, 3)
      Assert.True(v < New GH_Version(1, 2, 4))
      ' 1.2.3 < 1.10.0 only holds if the minor numbers are compared as numbers (2 < 10), not as
      ' text.
      Assert.True(v < New GH_Version(1, 10, 0))
      Assert.True(v > New GH_Version(0, 9, 9))
      Assert.False(v > New GH_Version(1, 2, 3))
      Assert.False(v < New GH_Version(1, 2, 3))
      ' A version compares greater than Nothing.
      Assert.True(Nothing < v)
      Assert.Equal("1.2.3", v.ToString())
    End Sub

  End Class

End Namespace
