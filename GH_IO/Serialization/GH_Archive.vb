Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Xml

Namespace GH_IO.Serialization

  ''' <summary>
  ''' A tree of chunks under one root, plus a log of messages. Objects go in and out as named
  ''' top-level chunks. The tree is saved as XML (Serialize_Xml, .ghx files) or in a binary form
  ''' (.gh files): the header "GHIO", a format byte, a compression byte, then the root chunk,
  ''' deflated when compression was asked for.
  ''' </summary>
  Public Class GH_Archive

    Private Shared ReadOnly BinaryMagic As Byte() = Encoding.ASCII.GetBytes("GHIO")
    Private Const BinaryFormat As Byte = 1

    Private m_root As GH_Chunk
    Private ReadOnly m_messages As New List(Of KeyValuePair(Of GH_Message_Type, String))

    Public Sub New()
      m_root = New GH_Chunk(Me, "Root", -1)
    End Sub

#Region "objects"
    Public Function CreateTopLevelNode(ByVal name As String) As GH_IWriter
      Return m_root.CreateChunk(name)
    End Function

    ''' <summary>Writes obj into a new top-level chunk. An exception in Write is logged as an error.</summary>
    Public Function AppendObject(ByVal obj As GH_ISerializable, ByVal name As String) As Boolean
      Try
        Return obj.Write(CreateTopLevelNode(name))
      Catch ex As Exception
        AddMessage(String.Format("Writing '{0}' failed: {1}", name, ex.Message), GH_Message_Type.error)
        Return False
      End Try
    End Function

    ''' <summary>Reads obj from the top-level chunk of that name; a missing chunk is an error.</summary>
    Public Function ExtractObject(ByVal obj As GH_ISerializable, ByVal name As String) As Boolean
      Dim chunk As GH_Chunk = m_root.Child(name, -1)
      If chunk Is Nothing Then
        AddMessage(String.Format("The archive holds no chunk '{0}'.", name), GH_Message_Type.error)
        Return False
      End If
      Try
        Return obj.Read(chunk)
      Catch ex As Exception
        AddMessage(String.Format("Reading '{0}' failed: {1}", name, ex.Message), GH_Message_Type.error)
        Return False
      End Try
    End Function
#End Region

#Region "xml and files"
    Private Function ToXmlDocument() As XmlDocument
      Dim doc As New XmlDocument()
      doc.AppendChild(m_root.ToXml(doc, "Archive"))
      Return doc
    End Function

    Private Shared Function XmlSettings() As XmlWriterSettings
      ' Entitized line breaks keep \r\n inside strings through a read.
      Return New XmlWriterSettings With {.Indent = True, .IndentChars = "  ", .NewLineHandling = NewLineHandling.Entitize}
    End Function

    Public Function Serialize_Xml() As String
      Dim sw As New StringWriter()
      Using xw As XmlWriter = XmlWriter.Create(sw, XmlSettings())
        ToXmlDocument().Save(xw)
      End Using
      Return sw.ToString()
    End Function

    ''' <summary>Replaces the tree with the one in xml. Faulty xml is logged as an error.</summary>
    Public Function Deserialize_Xml(ByVal xml As String) As Boolean
      Try
        Dim doc As New XmlDocument With {.PreserveWhitespace = True}
        doc.LoadXml(xml)
        Dim root As New GH_Chunk(Me, doc.DocumentElement.GetAttribute("name"), -1)
        root.FromXml(doc.DocumentElement)
        m_root = root
        Return True
      Catch ex As Exception
        AddMessage("The xml could not be read: " & ex.Message, GH_Message_Type.error)
        Return False
      End Try
    End Function

    Private Shared Function IsXmlPath(ByVal path As String) As Boolean
      Return String.Equals(IO.Path.GetExtension(path), ".ghx", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Saves the tree: a .ghx path as XML, any other path in the binary form, deflated when
    ''' compress is set. An existing file is replaced only when overwrite is set.
    ''' </summary>
    Public Function WriteToFile(ByVal path As String, ByVal overwrite As Boolean, ByVal compress As Boolean) As Boolean
      Try
        If File.Exists(path) AndAlso Not overwrite Then
          AddMessage(String.Format("The file '{0}' exists already.", path), GH_Message_Type.error)
          Return False
        End If
        If IsXmlPath(path) Then
          Using xw As XmlWriter = XmlWriter.Create(path, XmlSettings())
            ToXmlDocument().Save(xw)
          End Using
          Return True
        End If
        Using fs As New FileStream(path, FileMode.Create, FileAccess.Write)
          fs.Write(BinaryMagic, 0, BinaryMagic.Length)
          fs.WriteByte(BinaryFormat)
          fs.WriteByte(If(compress, CByte(1), CByte(0)))
          Dim body As Stream = fs
          If compress Then body = New DeflateStream(fs, CompressionMode.Compress, True)
          Using bw As New BinaryWriter(body, Encoding.UTF8)
            m_root.WriteTo(bw)
          End Using
        End Using
        Return True
      Catch ex As Exception
        AddMessage(String.Format("Writing '{0}' failed: {1}", path, ex.Message), GH_Message_Type.error)
        Return False
      End Try
    End Function

    ''' <summary>Replaces the tree with the one in the file (.ghx as XML, others binary).</summary>
    Public Function ReadFromFile(ByVal path As String) As Boolean
      Try
        If IsXmlPath(path) Then Return Deserialize_Xml(File.ReadAllText(path))
        Using fs As New FileStream(path, FileMode.Open, FileAccess.Read)
          Dim header(BinaryMagic.Length + 1) As Byte
          If fs.Read(header, 0, header.Length) <> header.Length OrElse _
             Encoding.ASCII.GetString(header, 0, BinaryMagic.Length) <> "GHIO" OrElse _
             header(BinaryMagic.Length) <> BinaryFormat Then
            AddMessage(String.Format("'{0}' is not an archive file of a known format.", path), GH_Message_Type.error)
            Return False
          End If
          Dim body As Stream = fs
          If header(BinaryMagic.Length + 1) = 1 Then body = New DeflateStream(fs, CompressionMode.Decompress, True)
          Using br As New BinaryReader(body, Encoding.UTF8)
            Dim name As String = br.ReadString()
            Dim root As New GH_Chunk(Me, name, br.ReadInt32())
            root.ReadFrom(br)
            m_root = root
          End Using
        End Using
        Return True
      Catch ex As Exception
        AddMessage(String.Format("Reading '{0}' failed: {1}", path, ex.Message), GH_Message_Type.error)
        Return False
      End Try
    End Function
#End Region

#Region "messages"
    Public Sub AddMessage(ByVal message As String, ByVal type As GH_Message_Type)
      m_messages.Add(New KeyValuePair(Of GH_Message_Type, String)(type, message))
    End Sub

    Public Sub ClearMessages()
      m_messages.Clear()
    End Sub

    ''' <summary>
    ''' Number of messages in the chosen groups: information (info, remark), warnings (advisory,
    ''' warning, repair) and errors.
    ''' </summary>
    Public Function MessageCount(Optional ByVal include_info As Boolean = True, _
                                 Optional ByVal include_warnings As Boolean = True, _
                                 Optional ByVal include_errors As Boolean = True) As Integer
      Dim count As Integer = 0
      For Each m As KeyValuePair(Of GH_Message_Type, String) In m_messages
        Select Case m.Key
          Case GH_Message_Type.info, GH_Message_Type.remark
            If include_info Then count += 1
          Case GH_Message_Type.error
            If include_errors Then count += 1
          Case Else
            If include_warnings Then count += 1
        End Select
      Next
      Return count
    End Function

    ''' <summary>Shows the messages in a modal window, one row each.</summary>
    Public Sub ShowMessageLog()
      Using form As New Form()
        form.Text = "Archive messages"
        form.Size = New Size(640, 400)
        form.StartPosition = FormStartPosition.CenterScreen
        Dim list As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True}
        list.Columns.Add("Type", 80)
        list.Columns.Add("Message", 520)
        For Each m As KeyValuePair(Of GH_Message_Type, String) In m_messages
          list.Items.Add(New ListViewItem(New String() {m.Key.ToString(), m.Value}))
        Next
        Dim close As New Button With {.Text = "Close", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
        form.Controls.Add(list)
        form.Controls.Add(close)
        form.AcceptButton = close
        form.ShowDialog()
      End Using
    End Sub
#End Region

#Region "file dialogs"
    Private Const ArchiveFilter As String = "Binary archive (*.gh)|*.gh|Xml archive (*.ghx)|*.ghx"

    ''' <summary>
    ''' Asks for a file to open. path is the folder or file to start at; on OK it holds the chosen
    ''' file. include_legacy also lists the older .wrm files.
    ''' </summary>
    Public Shared Function OpenFileDialog(ByVal title As String, ByRef path As String, ByVal include_legacy As Boolean, ByVal owner As IWin32Window) As Boolean
      Using dlg As New System.Windows.Forms.OpenFileDialog()
        dlg.Title = title
        Dim patterns As String = "*.gh;*.ghx" & If(include_legacy, ";*.wrm", "")
        dlg.Filter = "All archives (" & patterns & ")|" & patterns & "|" & ArchiveFilter
        If include_legacy Then dlg.Filter &= "|Legacy archive (*.wrm)|*.wrm"
        If Directory.Exists(path) Then
          dlg.InitialDirectory = path
        ElseIf Not String.IsNullOrEmpty(path) Then
          dlg.InitialDirectory = IO.Path.GetDirectoryName(path)
          dlg.FileName = IO.Path.GetFileName(path)
        End If
        If dlg.ShowDialog(owner) <> DialogResult.OK Then Return False
        path = dlg.FileName
        Return True
      End Using
    End Function

    ''' <summary>Asks for a file to save to, starting at path; on OK path holds the chosen file.</summary>
    Public Shared Function SaveFileDialog(ByVal title As String, ByRef path As String, ByVal owner As IWin32Window) As Boolean
      Using dlg As New System.Windows.Forms.SaveFileDialog()
        dlg.Title = title
        dlg.Filter = ArchiveFilter
        dlg.AddExtension = True
        If Not String.IsNullOrEmpty(path) Then
          dlg.InitialDirectory = IO.Path.GetDirectoryName(path)
          dlg.FileName = IO.Path.GetFileName(path)
          If IsXmlPath(path) Then dlg.FilterIndex = 2
        End If
        If dlg.ShowDialog(owner) <> DialogResult.OK Then Return False
        path = dlg.FileName
        Return True
      End Using
    End Function
#End Region

  End Class

End Namespace
