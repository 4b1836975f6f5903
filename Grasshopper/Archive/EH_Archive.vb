' Keeps a tree of archive chunks under one root chunk and converts it to and from bytes: a header
' of three version numbers, then whatever the root chunk writes. ToArray and FromArray do the byte
' conversion, and WriteToFile and ReadFromFile wrap them with file access that turns exceptions
' into result codes. Each conversion first clears the shared message list, then hands it to the
' root chunk so the chunk can add its own messages. MessageLevel and VersionDating summarise the
' last conversion for the caller.
Option Strict On
Option Explicit On 
Option Infer Off

Imports Grasshopper.Plugin
Imports System.IO

Namespace Archive

#Region " EH_ArchiveMessage "

    ''' <summary>
    ''' Holds one message as a text and a severity level. AddMessage turns a null text into an empty
    ''' string before it gets here.
    ''' </summary>
    Public Class EH_ArchiveMessage
        Protected m_Type As EH_ArchiveMessageLevel = EH_ArchiveMessageLevel.Message
        Protected m_Text As String
        Public Sub New(ByVal nText As String, ByVal nType As EH_ArchiveMessageLevel)
            m_Type = nType
            m_Text = nText
        End Sub

        Public ReadOnly Property Type() As EH_ArchiveMessageLevel
            Get
                Return m_Type
            End Get
        End Property
        Public ReadOnly Property Text() As String
            Get
                Return m_Text
            End Get
        End Property
    End Class

#End Region 'EH_ArchiveMessage

    ''' <summary>
    ''' Obsolete collection of archive chunks.
    ''' Has been replaced by the GH_IO namespace.
    ''' </summary>
    <ObsoleteAttribute("EH_Archive is Obsolete, it has been replaced by the GH_IO namespace.")> _
    Public Class EH_Archive
        ''' <summary>
        ''' Starts as the current format version. FromArray replaces it with the version found in
        ''' the stream, and ToArray writes it back out.
        ''' </summary>
        Protected m_Version As New EH_Version(EH_GrasshopperPlugin.CurrentVersion_WRMFORMAT)
        Protected m_Root As EH_ArchiveChunk
        Protected m_Messages As New List(Of EH_ArchiveMessage)

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Destroys any existing root first, so there is only one root at a time. Pass True to get
        ''' a chunk meant for writing.
        ''' </summary>
        Public Sub CreateNewRoot(ByVal ForWriting As Boolean)
            If Not m_Root Is Nothing Then m_Root.Destroy()
            m_Root = New EH_ArchiveChunk(Me, ForWriting)
        End Sub
        Public ReadOnly Property Root() As EH_ArchiveChunk
            Get
                Return m_Root
            End Get
        End Property

        Public ReadOnly Property Version() As EH_Version
            Get
                Return m_Version
            End Get
        End Property
        ''' <summary>
        ''' Compares the version parts from most to least significant and reports the first one that
        ''' differs. For example, a stored 1.2.3 against a current 1.3.0 gives DifferentMinor, even
        ''' though the revision differs too.
        ''' </summary>
        Public ReadOnly Property VersionDating() As EH_VersionDatingInfo
            Get
                Dim vCurrent As EH_Version = EH_GrasshopperPlugin.CurrentVersion_WRMFORMAT
                If vCurrent.Major <> m_Version.Major Then Return EH_VersionDatingInfo.DifferentMajor
                If vCurrent.Minor <> m_Version.Minor Then Return EH_VersionDatingInfo.DifferentMinor
                If vCurrent.Revision <> m_Version.Revision Then Return EH_VersionDatingInfo.DifferentRevision

                vCurrent = Nothing
                Return EH_VersionDatingInfo.Current

            End Get
        End Property

        ''' <summary>
        ''' Messages are only appended, never merged, so a repeated text shows up twice.
        ''' </summary>
        Public Sub AddMessage(ByVal Message As String, Optional ByVal Level As EH_ArchiveMessageLevel = EH_ArchiveMessageLevel.Message)
            If Message Is Nothing Then Message = ""
            Dim OBJ As New EH_ArchiveMessage(Message, Level)
            m_Messages.Add(OBJ)
        End Sub
        Public ReadOnly Property MessageCount() As Integer
            Get
                Return m_Messages.Count
            End Get
        End Property
        Public ReadOnly Property Messages() As List(Of EH_ArchiveMessage)
            Get
                Return m_Messages
            End Get
        End Property
        ''' <summary>
        ''' An error wins and ends the scan at once, while a warning is remembered and the scan goes
        ''' on. For example, [Warning, Message, Error] gives Error, [Message, Warning] gives
        ''' Warning, and an empty list gives Message.
        ''' </summary>
        Public ReadOnly Property MessageLevel() As EH_ArchiveMessageLevel
            Get
                If Messages Is Nothing Then Return EH_ArchiveMessageLevel.Message
                Dim Ret As EH_ArchiveMessageLevel = EH_ArchiveMessageLevel.Message
                For Each M As EH_ArchiveMessage In Messages
                    If M.Type = EH_ArchiveMessageLevel.Error Then
                        Ret = EH_ArchiveMessageLevel.Error
                        Exit For
                    ElseIf M.Type = EH_ArchiveMessageLevel.Warning Then
                        Ret = EH_ArchiveMessageLevel.Warning
                    End If
                Next
                Return Ret
            End Get
        End Property

        ''' <summary>
        ''' Clears the messages first so they describe only this write. With no root, the bytes hold
        ''' just the version header and an error message is logged.
        ''' </summary>
        Public Function ToArray() As Byte()
            Dim Stream As New MemoryStream
            Dim Writer As New BinaryWriter(Stream)
            Dim Ret As Byte()

            m_Messages.Clear()

            Writer.Write(m_Version.Major)
            Writer.Write(m_Version.Minor)
            Writer.Write(m_Version.Revision)

            If Not m_Root Is Nothing Then
                m_Root.WriteToStream(Writer, m_Messages)
            Else
                AddMessage("Archive does not contain any data.", EH_ArchiveMessageLevel.Error)
            End If

            ' Flushes the writer before copying, so any data it still buffers reaches the stream.
            Writer.Flush()
            Ret = Stream.ToArray
            Stream.Close()

            Return Ret
        End Function
        ''' <summary>
        ''' Returns False only for a null or empty array. Problems the root chunk finds go into the
        ''' message list while the method still returns True, so callers should check MessageLevel
        ''' as well. An array shorter than the header makes BinaryReader throw.
        ''' </summary>
        Public Function FromArray(ByVal bArray As Byte()) As Boolean
            Dim Stream As MemoryStream
            Dim Reader As BinaryReader

            Dim vMajor As Integer
            Dim vMinor As Integer
            Dim vRevis As Integer

            m_Messages.Clear()

            If bArray Is Nothing Then
                AddMessage("Data stream is a null-reference", EH_ArchiveMessageLevel.Error)
                Return False
            End If
            If bArray.Length = 0 Then
                AddMessage("Data stream does not contain any data", EH_ArchiveMessageLevel.Error)
                Return False
            End If

            Stream = New MemoryStream(bArray, False)
            Reader = New BinaryReader(Stream)

            vMajor = Reader.ReadInt32
            vMinor = Reader.ReadInt32
            vRevis = Reader.ReadInt32

            m_Version = New EH_Version(vMajor, vMinor, vRevis)

            ' Only a stream that is newer than the plugin gets a warning. The IAmOlder case is
            ' left empty, so older streams are read without any message.
            Select Case m_Version.CompareTo(EH_GrasshopperPlugin.CurrentVersion_WRMFORMAT)
                Case EH_VersionComparison.IAmNewer
                    AddMessage(String.Format("Datastream was generated by a newer version of the plugin ({0}).", m_Version.StringFormat) & _
                               "It may not read correctly.", EH_ArchiveMessageLevel.Warning)
                Case EH_VersionComparison.IAmOlder
            End Select

            If Not m_Root Is Nothing Then
                m_Root.Destroy()
            End If

            ' A fresh chunk for reading is made for each load, so nothing from an earlier tree is
            ' kept.
            m_Root = New EH_ArchiveChunk(Me, False)
            m_Root.ReadFromStream(Reader, m_Messages)

            Return True
        End Function

        ''' <summary>
        ''' FileMode.Create replaces any existing file. An ArgumentException from a bad path is
        ''' reported as FileNotFound.
        ''' </summary>
        Public Function WriteToFile(ByVal iPath As String) As EH_ArchiveFileIOResult
            m_Messages.Clear()
            Try
                Dim bArray As Byte() = ToArray()
                If bArray Is Nothing Then Return EH_ArchiveFileIOResult.StreamFailure

                Using stream As New FileStream(iPath, FileMode.Create, FileAccess.Write)
                    Dim writer As New BinaryWriter(stream)
                    writer.Write(bArray, 0, bArray.Length)
                    writer.Flush()
                    writer.Close()
                End Using

                Return EH_ArchiveFileIOResult.Success

            Catch e As ArgumentException
                Return EH_ArchiveFileIOResult.FileNotFound
            Catch f As FileNotFoundException
                Return EH_ArchiveFileIOResult.FileNotFound
            Catch g As DirectoryNotFoundException
                Return EH_ArchiveFileIOResult.FileNotFound
            Catch h As IOException
                Return EH_ArchiveFileIOResult.FileAccessFailure
            Catch i As UnauthorizedAccessException
                Return EH_ArchiveFileIOResult.FileAccessFailure
            Catch MISC As Exception
                Return EH_ArchiveFileIOResult.StreamFailure

            End Try

        End Function
        ''' <summary>
        ''' The file is checked before it is opened, so a missing path returns FileNotFound without
        ''' raising an exception.
        ''' </summary>
        Public Function ReadFromFile(ByVal iPath As String) As EH_ArchiveFileIOResult
            If Not File.Exists(iPath) Then Return EH_ArchiveFileIOResult.FileNotFound

            Try
                Using stream As New FileStream(iPath, FileMode.Open, FileAccess.Read)
                ' The upper bound is Length - 1, so the array length equals the file length. An
                ' empty file gives an empty array, which FromArray rejects, so the result is
                ' StreamFailure.
                Dim bArray(Convert.ToInt32(stream.Length - 1)) As Byte
                stream.Read(bArray, 0, bArray.Length)
                stream.Close()
                If FromArray(bArray) Then
                    Return EH_ArchiveFileIOResult.Success
                Else
                    Return EH_ArchiveFileIOResult.StreamFailure
                End If
                End Using


            Catch e As ArgumentException
                Return EH_ArchiveFileIOResult.FileNotFound
            Catch f As FileNotFoundException
                Return EH_ArchiveFileIOResult.FileNotFound
            Catch g As DirectoryNotFoundException
                Return EH_ArchiveFileIOResult.FileNotFound
            Catch h As IOException
                Return EH_ArchiveFileIOResult.FileAccessFailure
            Catch i As UnauthorizedAccessException
                Return EH_ArchiveFileIOResult.FileAccessFailure
            Catch MISC As Exception
                Return EH_ArchiveFileIOResult.StreamFailure

            End Try


        End Function

    End Class

End Namespace
