Namespace Archive

  ''' <summary>The write side of a chunk of the legacy (.wrm) archive. EH_ArchiveChunk implements it.</summary>
  Public Interface IEH_ArchiveWriter
    ReadOnly Property Archive() As EH_Archive
    ''' <summary>
    ''' Returns a writer for a named sub-chunk, itself an IEH_ArchiveWriter, so chunks nest.
    ''' </summary>
    Function EmitChunk(ByVal Name As String) As IEH_ArchiveWriter
    Sub Destroy()
    ''' <summary>
    ''' Takes a sub-chunk writer such as EmitChunk returns; the Boolean reports whether the call
    ''' succeeded.
    ''' </summary>
    Function DestroyChunk(ByVal iChunk As IEH_ArchiveWriter) As Boolean
    Sub SetName(ByVal nName As String)
    Function Name() As String
    Function Close() As Boolean
    ''' <summary>
    ''' Takes no length, unlike ReadByteStream, which must be told how many bytes to read.
    ''' </summary>
    Sub WriteByteStream(ByVal bStream() As Byte)
    Sub WriteBoolean(ByVal bValue As Boolean)
    Sub WriteByte(ByVal bValue As Byte)
    Sub WriteDate(ByVal bValue As Date)
    Sub WriteDouble(ByVal bValue As Double)
    Sub WriteInt32(ByVal bValue As Int32)
    Sub WriteInt64(ByVal bValue As Int64)
    Sub WriteSingle(ByVal bValue As Single)
    Sub WriteString(ByVal bValue As String)
    Sub WriteGuid(ByVal bValue As Guid)
    ''' <summary>
    ''' These OpenNURBS writers take the I-prefixed interface types, while IEH_ArchiveReader returns
    ''' the concrete On types. Every Write method has a Read counterpart of the matching name;
    ''' ReadGUID differs from WriteGuid only in case.
    ''' </summary>
    Sub WriteOn3dPoint(ByVal bValue As RMA.OpenNURBS.IOn3dPoint)
    Sub WriteOn3dPointArray(ByVal bValue As RMA.OpenNURBS.IOn3dPointArray)
    Sub WriteOn3dVector(ByVal bValue As RMA.OpenNURBS.IOn3dVector)
    Sub WriteOnInterval(ByVal bValue As RMA.OpenNURBS.IOnInterval)
    Sub WriteOnLine(ByVal bValue As RMA.OpenNURBS.IOnLine)
    Sub WriteOnCircle(ByVal bValue As RMA.OpenNURBS.IOnCircle)
    Sub WriteOnArc(ByVal bValue As RMA.OpenNURBS.IOnArc)
    Sub WriteOnPlane(ByVal bValue As RMA.OpenNURBS.IOnPlane)
    Sub WriteOnBoundingBox(ByVal bValue As RMA.OpenNURBS.IOnBoundingBox)
    Sub WriteOnColor(ByVal bValue As RMA.OpenNURBS.IOnColor)
    Sub WritePoint(ByVal bValue As System.Drawing.Point)
    Sub WritePointF(ByVal bValue As System.Drawing.PointF)
    Sub WriteRectangle(ByVal bValue As System.Drawing.Rectangle)
    Sub WriteRectangleF(ByVal bValue As System.Drawing.RectangleF)
    Sub WriteSize(ByVal bValue As System.Drawing.Size)
    Sub WriteSizeF(ByVal bValue As System.Drawing.SizeF)
    Sub WriteColor(ByVal bValue As System.Drawing.Color)
  End Interface

  ''' <summary>The read side of a chunk of the legacy (.wrm) archive. EH_ArchiveChunk implements it.</summary>
  Public Interface IEH_ArchiveReader
    ReadOnly Property Archive() As EH_Archive
    ReadOnly Property Access() As EH_ArchiveAccess
    ReadOnly Property BaseStream() As System.IO.MemoryStream
    ReadOnly Property IsClosed() As Boolean
    ReadOnly Property RemainingBytes() As Long
    ''' <summary>
    ''' Two default indexers, by position and by name, return sub-chunks as readers, so both
    ''' reader(0) and reader("name") work and chunks nest as on the writer side; SubChunkCount
    ''' bounds the index.
    ''' </summary>
    Default ReadOnly Property SubChunk(ByVal index As Integer) As IEH_ArchiveReader
    Default ReadOnly Property SubChunk(ByVal name As String) As IEH_ArchiveReader
    ReadOnly Property SubChunkCount() As Integer
    Function Name() As String
    Function Close() As Boolean
    ''' <summary>
    ''' The caller passes the count to read, so the length must be known from elsewhere in the
    ''' chunk.
    ''' </summary>
    Function ReadByteStream(ByVal iLength As Integer) As Byte()
    Function ReadBoolean() As Boolean
    Function ReadByte() As Byte
    Function ReadDate() As Date
    Function ReadDouble() As Double
    Function ReadInt32() As Int32
    Function ReadInt64() As Int64
    Function ReadSingle() As Single
    Function ReadString() As String
    Function ReadGUID() As Guid
    Function ReadOn3dPoint() As RMA.OpenNURBS.On3dPoint
    Function ReadOn3dPointArray() As RMA.OpenNURBS.On3dPointArray
    Function ReadOn3dVector() As RMA.OpenNURBS.On3dVector
    Function ReadOnInterval() As RMA.OpenNURBS.OnInterval
    Function ReadOnLine() As RMA.OpenNURBS.OnLine
    Function ReadOnCircle() As RMA.OpenNURBS.OnCircle
    Function ReadOnArc() As RMA.OpenNURBS.OnArc
    Function ReadOnPlane() As RMA.OpenNURBS.OnPlane
    Function ReadOnBoundingBox() As RMA.OpenNURBS.OnBoundingBox
    Function ReadOnColor() As RMA.OpenNURBS.OnColor
    Function ReadPoint() As System.Drawing.Point
    Function ReadPointF() As System.Drawing.PointF
    Function ReadRectangle() As System.Drawing.Rectangle
    Function ReadRectangleF() As System.Drawing.RectangleF
    Function ReadSize() As System.Drawing.Size
    Function ReadSizeF() As System.Drawing.SizeF
    Function ReadColor() As System.Drawing.Color
  End Interface

  ''' <summary>An object that writes itself to and reads itself from the legacy archive.</summary>
  Public Interface IEH_Serializable
    ''' <summary>
    ''' The legacy counterpart of GH_ISerializable: Write_WRM gets an IEH_ArchiveWriter and Read_WRM
    ''' gets an IEH_ArchiveReader, and each returns whether it succeeded. A type that serializes to
    ''' both formats implements both interfaces.
    ''' </summary>
    Function Write_WRM(ByVal iWriter As IEH_ArchiveWriter) As Boolean
    Function Read_WRM(ByVal iReader As IEH_ArchiveReader) As Boolean
  End Interface

End Namespace
