' Stores serialized data as a tree of named chunks, each holding its own in-memory byte payload
' and an ordered list of child chunks. A chunk built for writing gets a MemoryStream and
' BinaryWriter; the typed Write methods append to that payload, and EmitChunk adds writable
' children. WriteToStream then emits the whole tree depth-first into one BinaryWriter.
' ReadFromStream rebuilds the same tree from such output, giving each chunk with a payload a
' BinaryReader so the typed Read methods can consume values. Values must be read in exactly the
' order and types they were written, since the payload carries no type markers.
Imports System.IO
Imports Grasshopper.Kernel

Namespace Archive
Public Class EH_ArchiveChunk
  Implements IEH_ArchiveWriter, IEH_ArchiveReader

#Region "Members"
  ''' <summary>
  ''' Archive shared by this chunk and every child created through EmitChunk or ReadFromStream;
  ''' ReadColor consults its version.
  ''' </summary>
  Protected m_Archive As EH_Archive
  ''' <summary>
  ''' Payload of this chunk only, since child payloads live in their own chunks. It is Nothing for a
  ''' chunk read from a stream with an empty payload.
  ''' </summary>
  Protected m_Stream As MemoryStream
  ''' <summary>
  ''' In the code paths here at most one of reader and writer is set, and which one is set decides
  ''' Access.
  ''' </summary>
  Protected m_Reader As BinaryReader
  Protected m_Writer As BinaryWriter
  ''' <summary>
  ''' SetName also substitutes "----" for a null or empty name, so an unnamed chunk cannot be told
  ''' apart from one named "----".
  ''' </summary>
  Protected m_Name As String = "----"
  ''' <summary>
  ''' List order is the order in which children are written and read back.
  ''' </summary>
  Protected m_SubChunks As New List(Of EH_ArchiveChunk)
#End Region

#Region "Constructor"
  ''' <summary>
  ''' With ForWriting False nothing is allocated, and the chunk reports Closed until ReadChunkHeader
  ''' fills it from a stream.
  ''' </summary>
  Public Sub New(ByVal nArchive As EH_Archive, ByVal ForWriting As Boolean)

    m_Archive = nArchive
    If ForWriting Then
      m_Stream = New MemoryStream
      m_Writer = New BinaryWriter(m_Stream)
    End If

  End Sub
#End Region


  'Public Properties
#Region "Properties"
  ''' <summary>
  ''' The child is appended after existing children and is writable at once. Because each chunk
  ''' keeps its own payload, writes to the parent and to children may interleave freely;
  ''' WriteToStream always places the parent's payload before all of its children.
  ''' </summary>
  Public Function EmitChunk(ByVal Name As String) As IEH_ArchiveWriter Implements IEH_ArchiveWriter.EmitChunk
    Dim nChunk As New EH_ArchiveChunk(m_Archive, True)
    nChunk.SetName(Name)
    m_SubChunks.Add(nChunk)

    Return nChunk
  End Function
  ''' <summary>
  ''' Releases this chunk and then every descendant. The chunk cannot be written or read afterwards,
  ''' and WriteToStream would write an empty payload because the stream is gone.
  ''' </summary>
  Public Sub Destroy() Implements IEH_ArchiveWriter.Destroy
    If Not m_Writer Is Nothing Then
      m_Writer.Flush()
      m_Writer.Close()
      m_Writer = Nothing
    End If

    If Not m_Reader Is Nothing Then
      m_Reader.Close()
      m_Reader = Nothing
    End If

    If Not m_Stream Is Nothing Then
      m_Stream.Flush()
      m_Stream.Close()
      m_Stream.Dispose()
      m_Stream = Nothing
    End If

    ' Children are released after this chunk's own stream, recursing through the whole subtree.
    For Each chunk As EH_ArchiveChunk In m_SubChunks
      chunk.Destroy()
    Next
    m_SubChunks.Clear()
  End Sub
  ''' <summary>
  ''' Only direct children are searched. Nothing, or a chunk that is not a direct child, leaves the
  ''' tree unchanged and returns the function's default of False. DirectCast raises
  ''' InvalidCastException for an IEH_ArchiveWriter of another class.
  ''' </summary>
  Public Function DestroyChunk(ByVal iChunk As IEH_ArchiveWriter) As Boolean Implements IEH_ArchiveWriter.DestroyChunk
    If iChunk Is Nothing Then
      Return False
    Else
      Dim nChunk As EH_ArchiveChunk = DirectCast(iChunk, EH_ArchiveChunk)
      If m_SubChunks.Contains(nChunk) Then
        m_SubChunks.Remove(nChunk)
        Call nChunk.Destroy()
        Return True

      End If
    End If

  End Function
  Public Sub SetName(ByVal nName As String) Implements IEH_ArchiveWriter.SetName
    m_Name = nName
    If m_Name Is Nothing Then m_Name = ""
    If m_Name.Length = 0 Then m_Name = "----"
  End Sub
  Public Function Name() As String Implements IEH_ArchiveWriter.Name, IEH_ArchiveReader.Name
    Return m_Name
  End Function

  Public ReadOnly Property Archive() As EH_Archive Implements IEH_ArchiveReader.Archive, IEH_ArchiveWriter.Archive
    Get
      Return m_Archive
    End Get
  End Property
  ''' <summary>
  ''' The writer is checked first, so a chunk holding both would report Write.
  ''' </summary>
  Public ReadOnly Property Access() As EH_ArchiveAccess Implements IEH_ArchiveReader.Access
    Get
      If m_Writer IsNot Nothing Then Return EH_ArchiveAccess.Write
      If m_Reader IsNot Nothing Then Return EH_ArchiveAccess.Read
      Return EH_ArchiveAccess.Closed
    End Get
  End Property
  Public ReadOnly Property BaseStream() As System.IO.MemoryStream Implements IEH_ArchiveReader.BaseStream
    Get
      Return m_Stream
    End Get
  End Property
  Public ReadOnly Property Chunks() As List(Of EH_ArchiveChunk)
    Get
      Return m_SubChunks
    End Get
  End Property

  ''' <summary>
  ''' True after Close, after Destroy, and for chunks read with a zero-length payload.
  ''' </summary>
  ReadOnly Property IsClosed() As Boolean Implements IEH_ArchiveReader.IsClosed
    Get
      Return Access = EH_ArchiveAccess.Closed
    End Get
  End Property
  ''' <summary>
  ''' Zero when there is no payload. Otherwise it gives the unread bytes: a 24-byte payload after
  ''' one ReadDouble (8 bytes) leaves 16.
  ''' </summary>
  Public ReadOnly Property RemainingBytes() As Long Implements IEH_ArchiveReader.RemainingBytes
    Get
      If m_Stream Is Nothing Then Return 0
      If m_Stream.Length = 0 Then Return 0
      Return m_Stream.Length - m_Stream.Position
    End Get
  End Property
  ''' <summary>
  ''' The index goes straight to the list indexer, so an out-of-range index raises
  ''' ArgumentOutOfRangeException.
  ''' </summary>
  Public ReadOnly Property SubChunk(ByVal index As Integer) As IEH_ArchiveReader Implements IEH_ArchiveReader.SubChunk
    Get
      Return m_SubChunks(index)
    End Get
  End Property
  ''' <summary>
  ''' Returns the first child with that name in list order, or Nothing if there is none. Later
  ''' children sharing that name are unreachable by name.
  ''' </summary>
  Public ReadOnly Property SubChunk(ByVal name As String) As IEH_ArchiveReader Implements IEH_ArchiveReader.SubChunk
    Get
      For Each chunk As EH_ArchiveChunk In m_SubChunks
        If chunk.Name() = name Then Return chunk
      Next
      Return Nothing
    End Get
  End Property
  Public ReadOnly Property SubChunkCount() As Integer Implements IEH_ArchiveReader.SubChunkCount
    Get
      Return m_SubChunks.Count
    End Get
  End Property

  ''' <summary>
  ''' Releases the writer or the reader but keeps m_Stream, so WriteToStream can still copy the
  ''' payload of a written chunk after it is closed. Returns True only when a writer or reader was
  ''' released, and False when there is no payload or the chunk is already closed.
  ''' </summary>
  Public Function Close() As Boolean Implements IEH_ArchiveWriter.Close, IEH_ArchiveReader.Close
    If m_Stream Is Nothing Then Return False
    If Not m_Writer Is Nothing Then
      m_Writer.Flush()
      m_Writer.Close()
      m_Writer = Nothing
      Return True
    End If

    If Not m_Reader Is Nothing Then
      m_Reader.Close()
      m_Reader = Nothing
      Return True
    End If

    Return False
  End Function

#End Region

  'Binary IO
#Region "Stream IO"
  ''' <summary>
  ''' Each chunk is laid out as its name wrapped in braces as a length-prefixed string, an Int32
  ''' payload length, the raw payload bytes, an Int32 child count, and then each child in the same
  ''' layout. For example, a chunk "Doc" with a 16-byte payload and no children writes "{Doc}", 16,
  ''' the 16 bytes and 0.
  ''' </summary>
  Public Sub WriteToStream(ByVal iWriter As System.IO.BinaryWriter, ByVal iLog As Generic.List(Of EH_ArchiveMessage))
    iWriter.Write(String.Format("{{{0}}}", m_Name))

    Dim x As Byte() = New Byte() {}
    ' A chunk with no stream contributes an empty array, so its length is written as 0 and it
    ' reads back with no payload.
    If m_Stream IsNot Nothing Then x = m_Stream.ToArray
    ASSERT_Util.ASSERT(Not x Is Nothing, String.Format("Internal binary buffer of EH_Archive object {0} is null", m_Name))

    If x Is Nothing Then
      iWriter.Write(0)
      iLog.Add(New EH_ArchiveMessage(String.Format("Stream of {0} instance is null.", Name()), EH_ArchiveMessageLevel.Error))
    Else
      iWriter.Write(x.Length)
      iWriter.BaseStream.Write(x, 0, x.Length)
    End If

    iWriter.Write(m_SubChunks.Count)
    For Each chunk As EH_ArchiveChunk In m_SubChunks
      chunk.WriteToStream(iWriter, iLog)
    Next
  End Sub
  ''' <summary>
  ''' Rebuilds the tree without recursion: parents holds the chain of chunks being filled, and
  ''' remaining holds how many children each still expects, both kept in step. Children found in the
  ''' stream are appended after any children this chunk already has.
  ''' </summary>
  Public Sub ReadFromStream(ByVal iReader As System.IO.BinaryReader, ByVal iLog As Generic.List(Of EH_ArchiveMessage))
    Dim parents As New Stack(Of EH_ArchiveChunk)
    Dim remaining As New Stack(Of Integer)
    parents.Push(Me)
    remaining.Push(Me.ReadChunkHeader(iReader, iLog))

    While parents.Count > 0
      ' Trace for a root declaring 2 childless children A and B: [2] becomes [1,0] after A's
      ' header is read, popping 0 drops A, [1] becomes [0,0] after B, popping drops B, and the
      ' root's 0 then drops the root and ends the loop.
      Dim left As Integer = remaining.Pop()
      If left <= 0 Then
        parents.Pop()
      Else
        remaining.Push(left - 1)
        Dim nChunk As New EH_ArchiveChunk(Me.m_Archive, False)
        ' The new chunk is attached to the chunk on top of the stack before being pushed, so the
        ' headers read next become its children, matching the depth-first order WriteToStream
        ' uses.
        parents.Peek().m_SubChunks.Add(nChunk)
        parents.Push(nChunk)
        remaining.Push(nChunk.ReadChunkHeader(iReader, iLog))
      End If
    End While

  End Sub
  ''' <summary>
  ''' Reads one chunk's name and payload into this chunk and returns the child count that follows;
  ''' the children themselves are left for the caller to read.
  ''' </summary>
  Private Function ReadChunkHeader(ByVal iReader As System.IO.BinaryReader, ByVal iLog As Generic.List(Of EH_ArchiveMessage)) As Integer
    ' Releases any reader or writer already on this chunk before its contents are replaced.
    Call Me.Close()

    Dim cstring As String = iReader.ReadString
    ' TrimStart and TrimEnd strip every leading '{' and trailing '}', so braces at the edges of
    ' the name itself are lost as well.
    cstring = cstring.TrimStart("{".ToCharArray)
    cstring = cstring.TrimEnd("}".ToCharArray)
    Call SetName(cstring)

    Dim bstream_count As Int32 = iReader.ReadInt32
    ' A zero length leaves the chunk without a stream, so it reports Closed and RemainingBytes 0.
    If bstream_count = 0 Then
      m_Stream = Nothing
    Else
      Dim read_count As Int32 = bstream_count
      ' On a seekable source the request is cut to the bytes actually left. A declared 100 with 40
      ' left reads 40, which then fails the length check below.
      If read_count > 0 AndAlso iReader.BaseStream.CanSeek Then
        Dim available As Long = Math.Max(0L, iReader.BaseStream.Length - iReader.BaseStream.Position)
        If read_count > available Then read_count = CInt(available)
      End If
      Dim bstream As Byte() = iReader.ReadBytes(read_count)
      ' A short payload is logged and no reader is created, but the child count is still read, so
      ' parsing continues from wherever the source now stands.
      If bstream.Length = bstream_count Then
        m_Stream = New MemoryStream(bstream)
        m_Reader = New BinaryReader(m_Stream)
      Else
        iLog.Add(New EH_ArchiveMessage(String.Format("Instance {0} was unable to read the specified number of bytes.", Name()), EH_ArchiveMessageLevel.Error))
      End If
    End If

    Return iReader.ReadInt32

  End Function

  'StdTypes Writer
  Public Sub WriteByteStream(ByVal bStream() As Byte) Implements IEH_ArchiveWriter.WriteByteStream
    ' Bytes are written raw without a length, so the reader must already know the count to pass to
    ' ReadByteStream.
    m_Writer.Write(bStream)
  End Sub
  Public Function ReadByteStream(ByVal iLength As Integer) As Byte() Implements IEH_ArchiveReader.ReadByteStream
    ' A request larger than what is left is cut to RemainingBytes, so a shorter array may come
    ' back.
    If iLength > 0 AndAlso iLength > RemainingBytes Then iLength = CInt(RemainingBytes)
    Return m_Reader.ReadBytes(iLength)
  End Function
  ''' <summary>
  ''' Write methods require Access to be Write, because on a read chunk or after Close m_Writer is
  ''' Nothing.
  ''' </summary>
  Public Sub WriteBoolean(ByVal bValue As Boolean) Implements IEH_ArchiveWriter.WriteBoolean
    m_Writer.Write(bValue)
  End Sub
  Public Sub WriteByte(ByVal bValue As Byte) Implements IEH_ArchiveWriter.WriteByte
    m_Writer.Write(bValue)
  End Sub
  Public Sub WriteDate(ByVal bValue As Date) Implements IEH_ArchiveWriter.WriteDate
    ' Only the Int64 ticks are stored. ReadDate rebuilds the value with New DateTime(ticks), whose
    ' Kind is Unspecified, so the original Kind is not kept.
    m_Writer.Write(bValue.Ticks)
  End Sub
  Public Sub WriteDouble(ByVal bValue As Double) Implements IEH_ArchiveWriter.WriteDouble
    m_Writer.Write(bValue)
  End Sub
  Public Sub WriteInt32(ByVal bValue As Int32) Implements IEH_ArchiveWriter.WriteInt32
    m_Writer.Write(bValue)
  End Sub
  Public Sub WriteInt64(ByVal bValue As Int64) Implements IEH_ArchiveWriter.WriteInt64
    m_Writer.Write(bValue)
  End Sub
  Public Sub WriteSingle(ByVal bValue As Single) Implements IEH_ArchiveWriter.WriteSingle
    m_Writer.Write(bValue)
  End Sub
  Public Sub WriteString(ByVal bValue As String) Implements IEH_ArchiveWriter.WriteString
    ' Nothing is stored as "" and reads back as "", not as Nothing.
    If bValue Is Nothing Then bValue = ""
    m_Writer.Write(bValue)
  End Sub
  Public Sub WriteGuid(ByVal bValue As Guid) Implements IEH_ArchiveWriter.WriteGuid
    ' Writes sixteen bytes with no length prefix, matching the fixed 16-byte read in ReadGUID.
    Dim guidbytes As Byte() = bValue.ToByteArray
    m_Writer.Write(guidbytes)
  End Sub

  'StdTypes Reader
  Public Function ReadBoolean() As Boolean Implements IEH_ArchiveReader.ReadBoolean
    ' Read methods require Access to be Read, and a chunk with no payload has no reader.
    Return m_Reader.ReadBoolean
  End Function
  Public Function ReadByte() As Byte Implements IEH_ArchiveReader.ReadByte
    Return m_Reader.ReadByte
  End Function
  Public Function ReadDate() As Date Implements IEH_ArchiveReader.ReadDate
    Dim t As Long = m_Reader.ReadInt64
    Return New System.DateTime(t)
  End Function
  Public Function ReadDouble() As Double Implements IEH_ArchiveReader.ReadDouble
    Return m_Reader.ReadDouble
  End Function
  Public Function ReadInt32() As Int32 Implements IEH_ArchiveReader.ReadInt32
    Return m_Reader.ReadInt32()
  End Function
  Public Function ReadInt64() As Int64 Implements IEH_ArchiveReader.ReadInt64
    Return m_Reader.ReadInt64()
  End Function
  Public Function ReadSingle() As Single Implements IEH_ArchiveReader.ReadSingle
    Return m_Reader.ReadSingle
  End Function
  Public Function ReadString() As String Implements IEH_ArchiveReader.ReadString
    Return m_Reader.ReadString
  End Function
  Public Function ReadGUID() As Guid Implements IEH_ArchiveReader.ReadGUID
    ' If fewer than 16 bytes remain, ReadBytes returns a shorter array and the Guid constructor
    ' raises ArgumentException.
    Dim byteguid As Byte() = m_Reader.ReadBytes(16)
    Return New Guid(byteguid)
  End Function

  ' Rhino OpenNURBS
  Public Sub WriteOn3dPoint(ByVal bValue As RMA.OpenNURBS.IOn3dPoint) Implements IEH_ArchiveWriter.WriteOn3dPoint
    ' Writes three Doubles (24 bytes) as x, then y, then z, the order ReadOn3dPoint reads them
    ' back.
    m_Writer.Write(bValue.x)
    m_Writer.Write(bValue.y)
    m_Writer.Write(bValue.z)
  End Sub
  Public Sub WriteOn3dPointArray(ByVal bValue As RMA.OpenNURBS.IOn3dPointArray) Implements IEH_ArchiveWriter.WriteOn3dPointArray
    ' Nothing is stored as count 0 and reads back as an empty array, not as Nothing.
    If bValue Is Nothing Then
      WriteInt32(0)
      Return
    End If

    ' Layout is an Int32 count followed by that many x, y, z Double triples. For example, 2 points
    ' take 4 + 48 = 52 bytes.
    WriteInt32(bValue.Count)
    For i As Integer = 0 To bValue.Count - 1
      WriteDouble(bValue.X(i))
      WriteDouble(bValue.Y(i))
      WriteDouble(bValue.Z(i))
    Next
  End Sub
  Public Sub WriteOn3dVector(ByVal bValue As RMA.OpenNURBS.IOn3dVector) Implements IEH_ArchiveWriter.WriteOn3dVector
    m_Writer.Write(bValue.x)
    m_Writer.Write(bValue.y)
    m_Writer.Write(bValue.z)
  End Sub
  Public Sub WriteOnInterval(ByVal bValue As RMA.OpenNURBS.IOnInterval) Implements IEH_ArchiveWriter.WriteOnInterval
    ' Writes two Doubles, start then end.
    m_Writer.Write(bValue.m_t(0))
    m_Writer.Write(bValue.m_t(1))
  End Sub
  Public Sub WriteOnLine(ByVal bValue As RMA.OpenNURBS.IOnLine) Implements IEH_ArchiveWriter.WriteOnLine
    m_Writer.Write(bValue.from.x)
    m_Writer.Write(bValue.from.y)
    m_Writer.Write(bValue.from.z)
    m_Writer.Write(bValue.to.x)
    m_Writer.Write(bValue.to.y)
    m_Writer.Write(bValue.to.z)
  End Sub
  Public Sub WriteOnCircle(ByVal bValue As RMA.OpenNURBS.IOnCircle) Implements IEH_ArchiveWriter.WriteOnCircle
    ' Writes the plane (twelve Doubles) followed by the radius, 13 Doubles in all.
    WriteOnPlane(bValue.plane)
    WriteDouble(bValue.radius)
  End Sub
  Public Sub WriteOnArc(ByVal bValue As RMA.OpenNURBS.IOnArc) Implements IEH_ArchiveWriter.WriteOnArc
    ' Writes the plane, the radius and the angle interval in radians, 15 Doubles, which ReadOnArc
    ' reads in the same order.
    WriteOnPlane(bValue.plane)
    WriteDouble(bValue.radius)
    WriteOnInterval(bValue.DomainRadians)
  End Sub
  Public Sub WriteOnPlane(ByVal bValue As RMA.OpenNURBS.IOnPlane) Implements IEH_ArchiveWriter.WriteOnPlane
    ' Writes the origin and then the x, y and z axes, twelve Doubles.
    WriteOn3dPoint(bValue.origin)
    WriteOn3dVector(bValue.xaxis)
    WriteOn3dVector(bValue.yaxis)
    WriteOn3dVector(bValue.zaxis)
  End Sub
  Public Sub WriteOnBoundingBox(ByVal bValue As RMA.OpenNURBS.IOnBoundingBox) Implements IEH_ArchiveWriter.WriteOnBoundingBox
    WriteOn3dPoint(bValue.Min)
    WriteOn3dPoint(bValue.Max)
  End Sub
  Public Sub WriteOnColor(ByVal bValue As RMA.OpenNURBS.IOnColor) Implements IEH_ArchiveWriter.WriteOnColor
    ' Writes four Int32 in R, G, B, A order, the order ReadOnColor expects.
    WriteInt32(bValue.Red)
    WriteInt32(bValue.Green)
    WriteInt32(bValue.Blue)
    WriteInt32(bValue.Alpha)
  End Sub

  Public Function ReadOn3dPoint() As RMA.OpenNURBS.On3dPoint Implements IEH_ArchiveReader.ReadOn3dPoint
    Dim x As Double = ReadDouble()
    Dim y As Double = ReadDouble()
    Dim z As Double = ReadDouble()
    Return New RMA.OpenNURBS.On3dPoint(x, y, z)
  End Function
  Public Function ReadOn3dPointArray() As RMA.OpenNURBS.On3dPointArray Implements IEH_ArchiveReader.ReadOn3dPointArray
    Dim nArray As New RMA.OpenNURBS.On3dPointArray
    Dim count As Integer = ReadInt32()

    If count = 0 Then Return nArray

    For i As Integer = 0 To count - 1
      Dim x As Double = ReadDouble()
      Dim y As Double = ReadDouble()
      Dim z As Double = ReadDouble()
      nArray.Append(x, y, z)
    Next
    Return nArray
  End Function
  Public Function ReadOn3dVector() As RMA.OpenNURBS.On3dVector Implements IEH_ArchiveReader.ReadOn3dVector
    Dim x As Double = ReadDouble()
    Dim y As Double = ReadDouble()
    Dim z As Double = ReadDouble()
    Return New RMA.OpenNURBS.On3dVector(x, y, z)
  End Function
  Public Function ReadOnInterval() As RMA.OpenNURBS.OnInterval Implements IEH_ArchiveReader.ReadOnInterval
    Dim t0 As Double = ReadDouble()
    Dim t1 As Double = ReadDouble()
    Return New RMA.OpenNURBS.OnInterval(t0, t1)
  End Function
  Public Function ReadOnLine() As RMA.OpenNURBS.OnLine Implements IEH_ArchiveReader.ReadOnLine
    Dim ptFrom As RMA.OpenNURBS.On3dPoint = ReadOn3dPoint()
    Dim ptTo As RMA.OpenNURBS.On3dPoint = ReadOn3dPoint()
    Return New RMA.OpenNURBS.OnLine(ptFrom, ptTo)
  End Function
  Public Function ReadOnCircle() As RMA.OpenNURBS.OnCircle Implements IEH_ArchiveReader.ReadOnCircle
    Dim nPlane As RMA.OpenNURBS.OnPlane = ReadOnPlane()
    Dim nRadius As Double = ReadDouble()
    Return New RMA.OpenNURBS.OnCircle(nPlane, nRadius)
  End Function
  Public Function ReadOnArc() As RMA.OpenNURBS.OnArc Implements IEH_ArchiveReader.ReadOnArc
    Dim nPlane As RMA.OpenNURBS.OnPlane = ReadOnPlane()
    Dim nRadius As Double = ReadDouble()
    Dim nAngle As RMA.OpenNURBS.OnInterval = ReadOnInterval()

    ' The arc is built with angle 1.0 and then set to the stored radian interval, so the returned
    ' arc carries the written angles.
    Dim nArc As New RMA.OpenNURBS.OnArc(nPlane, nRadius, 1.0)
    nArc.SetAngleIntervalRadians(nAngle)

    Return nArc

  End Function
  Public Function ReadOnPlane() As RMA.OpenNURBS.OnPlane Implements IEH_ArchiveReader.ReadOnPlane
    Dim nOrigin As RMA.OpenNURBS.On3dPoint = ReadOn3dPoint()
    Dim nxDir As RMA.OpenNURBS.On3dVector = ReadOn3dVector()
    Dim nyDir As RMA.OpenNURBS.On3dVector = ReadOn3dVector()
    Dim nzDir As RMA.OpenNURBS.On3dVector = ReadOn3dVector()

    ' The stored z axis is assigned after construction, so the returned plane carries the written
    ' z axis.
    Dim nPlane As New RMA.OpenNURBS.OnPlane(nOrigin, nxDir, nyDir)
    nPlane.zaxis = nzDir
    Return nPlane

  End Function
  Public Function ReadOnBoundingBox() As RMA.OpenNURBS.OnBoundingBox Implements IEH_ArchiveReader.ReadOnBoundingBox
    Dim nmin As RMA.OpenNURBS.On3dPoint = ReadOn3dPoint()
    Dim nmax As RMA.OpenNURBS.On3dPoint = ReadOn3dPoint()
    Return New RMA.OpenNURBS.OnBoundingBox(nmin, nmax)
  End Function
  Public Function ReadOnColor() As RMA.OpenNURBS.OnColor Implements IEH_ArchiveReader.ReadOnColor
    Dim r, g, b, a As Integer
    r = ReadInt32()
    g = ReadInt32()
    b = ReadInt32()
    a = ReadInt32()
    Return New RMA.OpenNURBS.OnColor(r, g, b, a)
  End Function


  'System.Drawing
  Public Sub WritePoint(ByVal bValue As System.Drawing.Point) Implements IEH_ArchiveWriter.WritePoint
    WriteInt32(bValue.X)
    WriteInt32(bValue.Y)
  End Sub
  Public Sub WritePointF(ByVal bValue As System.Drawing.PointF) Implements IEH_ArchiveWriter.WritePointF
    WriteSingle(bValue.X)
    WriteSingle(bValue.Y)
  End Sub
  Public Sub WriteRectangle(ByVal bValue As System.Drawing.Rectangle) Implements IEH_ArchiveWriter.WriteRectangle
    ' Writes location then size, four Int32 in all, the order ReadRectangle reads.
    WritePoint(bValue.Location)
    WriteSize(bValue.Size)
  End Sub
  Public Sub WriteRectangleF(ByVal bValue As System.Drawing.RectangleF) Implements IEH_ArchiveWriter.WriteRectangleF
    WritePointF(bValue.Location)
    WriteSizeF(bValue.Size)
  End Sub
  Public Sub WriteSize(ByVal bValue As System.Drawing.Size) Implements IEH_ArchiveWriter.WriteSize
    WriteInt32(bValue.Width)
    WriteInt32(bValue.Height)
  End Sub
  Public Sub WriteSizeF(ByVal bValue As System.Drawing.SizeF) Implements IEH_ArchiveWriter.WriteSizeF
    WriteSingle(bValue.Width)
    WriteSingle(bValue.Height)
  End Sub
  Public Sub WriteColor(ByVal bValue As System.Drawing.Color) Implements IEH_ArchiveWriter.WriteColor
    ' Colours are stored as the string from FormatColour. ReadColor parses this form only for
    ' archives whose version is not older than (0, 2, 20).
    WriteString(EH_DataConverter.FormatColour(bValue))
  End Sub

  Public Function ReadPoint() As System.Drawing.Point Implements IEH_ArchiveReader.ReadPoint
    Dim x As Integer = ReadInt32()
    Dim y As Integer = ReadInt32()
    Return New Drawing.Point(x, y)
  End Function
  Public Function ReadPointF() As System.Drawing.PointF Implements IEH_ArchiveReader.ReadPointF
    Dim x As Single = ReadSingle()
    Dim y As Single = ReadSingle()
    Return New Drawing.PointF(x, y)
  End Function
  Public Function ReadRectangle() As System.Drawing.Rectangle Implements IEH_ArchiveReader.ReadRectangle
    Dim p As Point = ReadPoint()
    Dim s As Size = ReadSize()
    Return New Drawing.Rectangle(p, s)
  End Function
  Public Function ReadRectangleF() As System.Drawing.RectangleF Implements IEH_ArchiveReader.ReadRectangleF
    Dim p As PointF = ReadPointF()
    Dim s As SizeF = ReadSizeF()
    Return New Drawing.RectangleF(p, s)
  End Function
  Public Function ReadSize() As System.Drawing.Size Implements IEH_ArchiveReader.ReadSize
    Dim x As Integer = ReadInt32()
    Dim y As Integer = ReadInt32()
    Return New Drawing.Size(x, y)
  End Function
  Public Function ReadSizeF() As System.Drawing.SizeF Implements IEH_ArchiveReader.ReadSizeF
    Dim x As Single = ReadSingle()
    Dim y As Single = ReadSingle()
    Return New Drawing.SizeF(x, y)
  End Function
  Public Function ReadColor() As System.Drawing.Color Implements IEH_ArchiveReader.ReadColor

    ' Archives not older than (0, 2, 20) hold the string form. An unparsable string gives
    ' Color.Black rather than an error.
    If Not Me.Archive.Version.CompareTo(0, 2, 20) = Plugin.EH_VersionComparison.IAmOlder Then
      Dim colour As Color
      If EH_DataConverter.ToColor(Me.ReadString, colour) Then
        Return colour
      Else
        Return Color.Black
      End If
    End If

    ' Older archives hold four Int32 in R, G, B, A order, while FromArgb takes alpha first, hence
    ' the reordering below.
    Dim A, R, G, B As Integer

    R = ReadInt32()
    G = ReadInt32()
    B = ReadInt32()
    A = ReadInt32()
    Return Color.FromArgb(A, R, G, B)

  End Function

#End Region

End Class
End Namespace
