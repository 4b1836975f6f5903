Imports System.ComponentModel
Imports Grasshopper.Plugin
Imports Grasshopper.Archive
Imports System.Drawing
Imports System.Drawing.Design
Imports System.ComponentModel.Design

Namespace Kernel
''' <summary>
''' One revision entry, made of a timestamp that defaults to the creation time and a message; the
''' attributes control how a property grid shows the entry.
''' </summary>
Public Class EH_DefinitionRevision
    Implements Grasshopper.Archive.IEH_Serializable
    Implements GH_IO.GH_ISerializable


    Protected m_Date As Date = DateTime.Now
    Protected m_Description As String = ""

    <Description("Revision message"), Category("Properties"), Editor(GetType(MultilineStringEditor), GetType(UITypeEditor))> _
    Property Description() As String
        Get
            Return Me.m_Description
        End Get
        Set(ByVal Value As String)
            Me.m_Description = Value
            ' Turns Nothing into an empty string, so later writes always get a string value.
            If Me.m_Description Is Nothing Then Me.m_Description = ""
        End Set
    End Property
    ''' <summary>
    ''' Hidden from the grid, this is the writable form of the read-only Date property, and the
    ''' readers use it to restore the stored timestamp.
    ''' </summary>
    <Browsable(False)> _
    Property DateTag() As Date
        Get
            Return Me.m_Date
        End Get
        Set(ByVal Value As Date)
            Me.m_Date = Value
        End Set
    End Property

    <Category("Properties"), Description("Revision date")> _
    ReadOnly Property [Date]() As Date
        Get
            Return Me.m_Date
        End Get
    End Property


    ''' <summary>
    ''' Uses the current culture's long date followed by the short time, which has hours and minutes
    ''' but no seconds.
    ''' </summary>
    Overrides Function ToString() As String
        Return String.Format("{0} {1}", Me.m_Date.ToLongDateString(), Me.m_Date.ToShortTimeString())
    End Function

#Region "Input/Output"
    ''' <summary>
    ''' The WRM stream stores values by position and has no field names, so Read_WRM must read the
    ''' date first and then the message, exactly as they are written here.
    ''' </summary>
    Function Write_WRM(ByVal iWriter As IEH_ArchiveWriter) As Boolean Implements IEH_Serializable.Write_WRM
        iWriter.WriteDate(Me.Date)
        iWriter.WriteString(Me.Description)
        Return True
    End Function
    Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean Implements IEH_Serializable.Read_WRM
        ' Goes through the property setters, so a null string read here becomes empty; the GH_IO
        ' Read below assigns the fields directly.
        Me.DateTag = iReader.ReadDate
        Me.Description = iReader.ReadString
        Return True
    End Function

    Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements GH_IO.GH_ISerializable.Write
        ' A readable note placed beside the keyed values; it uses the long time (with seconds),
        ' while ToString uses the short time.
        writer.AddComment(String.Format("Revision made on: {0} {1}", Me.Date.ToLongDateString, Me.Date.ToLongTimeString))
        writer.SetDate("Date", Me.Date)
        writer.SetString("Content", Me.Description)

        Return True
    End Function
    Public Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean Implements GH_IO.GH_ISerializable.Read
        ' The keys "Date" and "Content" must match the keys that Write uses.
        Me.m_Date = reader.GetDate("Date")
        Me.m_Description = reader.GetString("Content")

        Return True
    End Function
#End Region

End Class

''' <summary>
''' Document-level metadata plus the saved canvas view; the string fields stay Nothing until they
''' are set or read.
''' </summary>
Public Class EH_DefinitionProperties
    Implements Grasshopper.Archive.IEH_Serializable
    Implements GH_IO.GH_ISerializable


    Protected m_ProjectName As String
    Protected m_Description As String
    Protected m_CopyRight As String
    Protected m_Date As Date
    ''' <summary>
    ''' The Revisions property returns this list itself, so callers change it in place.
    ''' </summary>
    Protected m_Revisions As New List(Of EH_DefinitionRevision)

    Protected m_ViewTarget As Point
    ''' <summary>
    ''' The default zoom of 1.0, which Read_Legacy_0_1_570 also sets back because older archives
    ''' store no zoom.
    ''' </summary>
    Protected m_ViewZoom As Single = 1.0F

    Protected m_ViewList As New List(Of GUI.Canvas.EH_NamedView)

    ''' <summary>
    ''' Opens a modal editor on this instance, centred on the cursor, and disposes of the form once
    ''' the dialog closes.
    ''' </summary>
    Public Sub DisplayProperties()
        Dim prp As New GUI.EH_DefinitionPropertiesEditor
        prp.SetDefinitionProperties(Me)
        GUI.EH_FormPlacementUtil.CenterFormOnCursor(prp, True)
        prp.ShowDialog()
        prp.Dispose()
    End Sub


    <Description("Description of the project"), Category("Properties"), Editor(GetType(MultilineStringEditor), GetType(UITypeEditor))> _
    Property Description() As String
        Get
            Return Me.m_Description
        End Get
        Set(ByVal Value As String)
            Me.m_Description = Value
        End Set
    End Property
    <Description("Copyright notice"), Category("Properties"), Editor(GetType(MultilineStringEditor), GetType(UITypeEditor))> _
    Property CopyRight() As String
        Get
            Return Me.m_CopyRight
        End Get
        Set(ByVal Value As String)
            Me.m_CopyRight = Value
        End Set
    End Property

    <Description("Revision messages"), Category("Revisions")> _
    ReadOnly Property Revisions() As List(Of EH_DefinitionRevision)
        Get
            Return Me.m_Revisions
        End Get
    End Property
    <Browsable(False)> _
    Property ProjectName() As String
        Get
            Return Me.m_ProjectName
        End Get
        Set(ByVal Value As String)
            Me.m_ProjectName = Value
            ' Nothing or an empty name becomes "unnamed"; the Nothing check must come first,
            ' because reading Length on Nothing would throw.
            If Me.m_ProjectName Is Nothing Then Me.m_ProjectName = "unnamed"
            If Me.m_ProjectName.Length = 0 Then Me.m_ProjectName = "unnamed"
        End Set
    End Property

    ''' <summary>
    ''' Read-only in the grid; the readers restore this value through DateTag.
    ''' </summary>
    <Description("Last saved modification"), Category("Properties")> _
    ReadOnly Property [Date]() As Date
        Get
            Return Me.m_Date
        End Get
    End Property
    <Browsable(False)> _
    Property DateTag() As Date
        Get
            Return Me.m_Date
        End Get
        Set(ByVal value As Date)
            Me.m_Date = value
        End Set
    End Property

    <Browsable(False)> _
    Property Target() As Point
        Get
            Return Me.m_ViewTarget
        End Get
        Set(ByVal value As Point)
            Me.m_ViewTarget = value
        End Set
    End Property
    <Browsable(False)> _
    Property ZoomFactor() As Single
        Get
            Return Me.m_ViewZoom
        End Get
        Set(ByVal value As Single)
            Me.m_ViewZoom = value
        End Set
    End Property
    <Browsable(False)> _
    ReadOnly Property ViewList() As List(Of GUI.Canvas.EH_NamedView)
        Get
            Return Me.m_ViewList
        End Get
    End Property

#Region "Input/output"
    Function Write_WRM(ByVal iWriter As IEH_ArchiveWriter) As Boolean Implements IEH_Serializable.Write_WRM
        '1.2> Now we're adding View info as well!

        Dim ch As IEH_ArchiveWriter
        ch = iWriter.EmitChunk("Properties")
        ch.WriteString(Me.ProjectName)
        ch.WriteString(Me.Description)
        ch.WriteString(Me.CopyRight)
        ch.WriteDate(Me.Date)
        ch.WriteInt32(Me.Revisions.Count)
        For Each rev As EH_DefinitionRevision In Me.Revisions
            rev.Write_WRM(ch)
        Next

        '1.2 Additions

        'Save the primary view's side
        ch.WritePoint(Target)
        ch.WriteSingle(ZoomFactor)

        'Save the view list
        ch.WriteInt32(Me.ViewList.Count)
        For Each view As GUI.Canvas.EH_NamedView In Me.ViewList
            view.Write_WRM(ch)
        Next

        Return True
    End Function
    Function Read_WRM(ByVal iReader As IEH_ArchiveReader) As Boolean Implements IEH_Serializable.Read_WRM
        ' Only archives newer than 0.1.570 use the current layout; archives of that version or
        ' older go to the legacy reader.
        Dim Version As EH_VersionComparison = iReader.Archive.Version.CompareTo(0, 1, 570)

        If (Version <> EH_VersionComparison.IAmNewer) Then
            Return Read_Legacy_0_1_570(iReader)

        Else
            Dim ch As Archive.IEH_ArchiveReader
            ch = iReader("Properties")

            ' When the chunk is missing, an error is logged on the archive and False is returned,
            ' and no field is changed.
            If (ch Is Nothing) Then
                iReader.Archive.AddMessage("Property chunk could not be found", EH_ArchiveMessageLevel.Error)
                Return False
            End If

            Me.ProjectName = ch.ReadString
            Me.Description = ch.ReadString
            Me.CopyRight = ch.ReadString
            Me.DateTag = ch.ReadDate

            ' Cleared before reading, so that reading into an instance that already has data
            ' replaces the list instead of adding to it.
            Me.m_Revisions.Clear()
            Dim revCount As Integer = ch.ReadInt32
            ' A count of zero or less leaves the list empty; for example, a count of 3 reads three
            ' revisions in stream order.
            If (revCount > 0) Then
                For i As Integer = 0 To revCount - 1
                    Dim rev As New EH_DefinitionRevision
                    rev.Read_WRM(ch)
                    Me.m_Revisions.Add(rev)
                Next
            End If

            '1.2 Additions

            Target = ch.ReadPoint
            ZoomFactor = ch.ReadSingle

            Me.m_ViewList.Clear()
            Dim viewCount As Integer = ch.ReadInt32
            If (viewCount > 0) Then
                For i As Integer = 0 To viewCount - 1
                    ' Made as a placeholder with an empty name and an empty point; view.Read_WRM
                    ' then fills it from the stream.
                    Dim view As New GUI.Canvas.EH_NamedView(String.Empty, PointF.Empty)
                    view.Read_WRM(ch)
                    Me.m_ViewList.Add(view)
                Next
            End If

            Return True

        End If
    End Function
    Private Function Read_Legacy_0_1_570(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean
        Me.m_ViewZoom = 1.0F

        Dim ch As Archive.IEH_ArchiveReader
        ch = iReader("Properties")

        If (ch Is Nothing) Then
            iReader.Archive.AddMessage("Property chunk could not be found", EH_ArchiveMessageLevel.Error)
            Return False
        End If

        Me.ProjectName = ch.ReadString
        Me.Description = ch.ReadString
        Me.CopyRight = ch.ReadString
        ' Assigns the field directly, while the current reader sets it through the Target
        ' property.
        Me.m_ViewTarget = ch.ReadPoint
        Me.DateTag = ch.ReadDate

        Me.m_Revisions.Clear()
        Dim revCount As Integer = ch.ReadInt32
        If (revCount > 0) Then
            For i As Integer = 0 To revCount - 1
                Dim rev As New EH_DefinitionRevision
                rev.Read_WRM(ch)
                Me.m_Revisions.Add(rev)
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Reads the "DefinitionProperties" chunk; if the chunk is absent it returns False with the
    ''' revisions already cleared and the other fields unchanged.
    ''' </summary>
    Public Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean Implements GH_IO.GH_ISerializable.Read
        Me.m_Revisions.Clear()
        Dim chunk As GH_IO.Serialization.GH_IReader = reader.FindChunk("DefinitionProperties")
        If chunk Is Nothing Then Return False
        ProjectName = chunk.GetString("Name")
        Description = chunk.GetString("Description")
        CopyRight = chunk.GetString("Copyright")
        DateTag = chunk.GetDate("Date")
        ' Each revision sits in its own indexed sub-chunk; for example, a RevisionCount of 2 reads
        ' "Revision" 0 and "Revision" 1.
        Dim rev_chunk As GH_IO.Serialization.GH_IReader = chunk.FindChunk("Revisions")
        For ir_i As Integer = 0 To rev_chunk.GetInt32("RevisionCount") - 1
            Dim rev As New EH_DefinitionRevision
            rev.Read(rev_chunk.FindChunk("Revision", ir_i))
            Me.m_Revisions.Add(rev)
        Next
        ' The "Projection" sub-chunk holds the main view's target point and zoom factor, which are
        ' written separately from the named views.
        Dim prj_chunk As GH_IO.Serialization.GH_IReader = chunk.FindChunk("Projection")
        Target = prj_chunk.GetDrawingPoint("Target")
        ZoomFactor = prj_chunk.GetSingle("Zoom")
        ' Cleared just before the views are read, so the chunk's views replace the current list.
        Me.m_ViewList.Clear()
        Dim viw_chunk As GH_IO.Serialization.GH_IReader = chunk.FindChunk("Views")
        For iv_i As Integer = 0 To viw_chunk.GetInt32("ViewCount") - 1
            Dim view As New GUI.Canvas.EH_NamedView(String.Empty, PointF.Empty)
            view.Read(viw_chunk.FindChunk("View", iv_i))
            Me.m_ViewList.Add(view)
        Next

        Return True
    End Function
    ''' <summary>
    ''' Writes the layout that Read expects, so the chunk names, the keys and the indexed sub-chunk
    ''' numbering must match exactly on both sides.
    ''' </summary>
    Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements GH_IO.GH_ISerializable.Write
        Dim chunk As GH_IO.Serialization.GH_IWriter = Nothing

        chunk = writer.CreateChunk("DefinitionProperties")
        chunk.SetString("Name", ProjectName)
        chunk.SetString("Description", Description)
        chunk.SetString("Copyright", CopyRight)
        ' Writes the field through the read-only Date property; Read restores the same field
        ' through DateTag.
        chunk.SetDate("Date", Me.Date)
        Dim rev_chunk As GH_IO.Serialization.GH_IWriter = chunk.CreateChunk("Revisions")
        rev_chunk.SetInt32("RevisionCount", Revisions.Count)
        ' Revision i is written into the sub-chunk ("Revision", i), matching how Read finds it
        ' again by index.
        For ir_i As Integer = 0 To Revisions.Count - 1
            Dim rev_loc As GH_IO.Serialization.GH_IWriter = rev_chunk.CreateChunk("Revision", ir_i)
            Revisions(ir_i).Write(rev_loc)
        Next

        Dim prj_chunk As GH_IO.Serialization.GH_IWriter = Nothing
        prj_chunk = chunk.CreateChunk("Projection")
        prj_chunk.SetDrawingPoint("Target", Target)
        prj_chunk.SetSingle("Zoom", ZoomFactor)

        Dim viw_chunk As GH_IO.Serialization.GH_IWriter = Nothing
        viw_chunk = chunk.CreateChunk("Views")
        viw_chunk.SetInt32("ViewCount", ViewList.Count)
        ' Each named view writes itself into the indexed sub-chunk ("View", i), and the count is
        ' stored first so Read knows how many to fetch.
        For iv_i As Integer = 0 To ViewList.Count - 1
            Dim viw_loc As GH_IO.Serialization.GH_IWriter = Nothing
            viw_loc = viw_chunk.CreateChunk("View", iv_i)
            ViewList(iv_i).Write(viw_loc)
        Next

        Return True
    End Function

#End Region

End Class
End Namespace
