Imports Grasshopper.Archive
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.GUI.HTML
Imports Grasshopper.Plugin


Namespace Kernel


    ''' <summary>
    ''' The EH_DefinitionIOWrapper class provides simple wrapper functions
    ''' to save and load EH_Definitions.
    ''' </summary>
    Public Class EH_DefinitionIOWrapper
        Protected m_Definition As EH_Definition

        ''' <summary>
        ''' With False, Definition stays Nothing and every save, copy and parse returns False until
        ''' Definition is set. ReadFromFile and PasteFromClipboard assign one themselves.
        ''' </summary>
        Sub New(ByVal bLoadActiveDefinition As Boolean)
            If bLoadActiveDefinition = True Then
                m_Definition = EH_InstanceServer.ActiveDefinition
            End If
        End Sub

        Public ReadOnly Property IsDefinition() As Boolean
            Get
                Return (Not Definition Is Nothing)
            End Get
        End Property
        Public Property Definition() As EH_Definition
            Get
                Return m_Definition
            End Get
            Set(ByVal value As EH_Definition)
                m_Definition = value
            End Set
        End Property

        ''' <summary>
        ''' Show a dialog which allows the user to save a file. 
        ''' This function does not store the file.
        ''' </summary>
        ''' <param name="path">Default path.</param>
        ''' <param name="title">Title of dialog.</param>
        ''' <returns>Full path of the file chosen by the user or null.</returns>
        Public Function SaveDefinitionDialog(Optional ByVal path As String = Nothing, _
                                             Optional ByVal title As String = "Save…") As String
            ' Default path precedence: an explicit path, then the definition's FilePath, then
            ' "unnamed".
            If path Is Nothing Then path = String.Empty
            If String.IsNullOrEmpty(path) And IsDefinition() Then path = Definition.FilePath
            If String.IsNullOrEmpty(path) Then path = "unnamed"
            ' A cancelled dialog returns Nothing. Callers test for that or for an empty string.
            If Not GH_IO.Serialization.GH_Archive.SaveFileDialog(title, path, Nothing) Then Return Nothing
            ' On success, path holds whatever the dialog call left in it.
            Return path
        End Function
        ''' <summary>
        ''' Show a dialog which allows the user to save a file. 
        ''' This function does not store the file.
        ''' </summary>
        ''' <param name="path">Default path.</param>
        ''' <returns>Full path of the file chosen by the user or null.</returns>
        Public Function SaveAsDefinitionDialog(Optional ByVal path As String = Nothing) As String
            Return SaveDefinitionDialog(path, "Save As…")
        End Function
        ''' <summary>
        ''' Show a dialog which allows the user to save a file. 
        ''' This function does not store the file.
        ''' </summary>
        ''' <param name="path">Default path.</param>
        ''' <returns>Full path of the file chosen by the user or null.</returns>
        Public Function SaveAsCopyDefinitionDialog(Optional ByVal path As String = Nothing) As String
            Return SaveDefinitionDialog(path, "Save As Copy…")
        End Function

        ''' <summary>
        ''' Show a dialog which allows the user to open a file.
        ''' This function does not open the file.
        ''' </summary>
        ''' <param name="path">Default path.</param>
        ''' <param name="title">Title of dialog.</param>
        ''' <returns>Full path of the file chosen by the user or null.</returns>
        Public Function OpenDefinitionDialog(Optional ByVal path As String = Nothing, _
                                             Optional ByVal title As String = "Open…") As String
            If path Is Nothing Then path = String.Empty
            ' The dialog opens in the folder of the current file, not on the file itself. With no
            ' file path defined, path stays empty.
            If path.Length = 0 And IsDefinition() Then
                If Definition.IsFilePathDefined Then
                    path = IO.Path.GetDirectoryName(Definition.FilePath)
                End If
            End If
            If Not GH_IO.Serialization.GH_Archive.OpenFileDialog(title, path, True, Nothing) Then Return Nothing
            Return path
        End Function

        Private Sub ShowMessages(ByVal archive As GH_IO.Serialization.GH_Archive, _
                                 Optional ByVal prompt As String = Nothing, _
                                 Optional ByVal title As String = Nothing)
            If archive Is Nothing Then Return
            ' A caller-supplied prompt is passed to String.Format with the message count, so it
            ' may use {0} and must not contain other unescaped braces.
            If String.IsNullOrEmpty(prompt) Then prompt = "IO generated {0} messages, would you like to see them?"
            If String.IsNullOrEmpty(title) Then title = "Grasshopper IO"
            prompt = String.Format(prompt, archive.MessageCount)
            If MessageBox.Show(prompt, title, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then archive.ShowMessageLog()
        End Sub
        ''' <summary>
        ''' Wraps the exception message in a one-item list so exceptions get the same prompt as
        ''' archive messages.
        ''' </summary>
        Private Sub ShowMessages(ByVal ex As Exception, _
                                 Optional ByVal prompt As String = Nothing, _
                                 Optional ByVal title As String = Nothing)
            If ex Is Nothing Then Return

            Dim lst As New List(Of String)
            lst.Add(ex.Message)

            ShowMessages(lst, prompt, title)
        End Sub
        Private Sub ShowMessages(ByVal errors As List(Of String), _
                                 Optional ByVal prompt As String = Nothing, _
                                 Optional ByVal title As String = Nothing)
            If errors Is Nothing Then Return
            ' An empty list shows no prompt at all.
            If errors.Count = 0 Then Return
            If String.IsNullOrEmpty(prompt) Then prompt = "IO generated {0} messages, would you like to see them?"
            If String.IsNullOrEmpty(title) Then title = "Grasshopper IO"

            prompt = String.Format(prompt, errors.Count)
            If MessageBox.Show(prompt, title, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' A temporary GH_Archive is built only to reuse its message log viewer. Every
                ' string is logged as an error.
                Dim archive As New GH_IO.Serialization.GH_Archive
                For Each error_message As String In errors
                    archive.AddMessage(error_message, GH_IO.Serialization.GH_Message_Type.error)
                Next

                archive.ShowMessageLog()
            End If
        End Sub

#Region "Write_WRM() and Read_WRM() related functions"
        Private Sub OffsetMessagePrompt_WRM(ByVal mList As List(Of EH_ArchiveMessage), _
                                            ByVal mVersion As EH_Version)
            If mList Is Nothing Then Return
            If mList.Count = 0 Then Return

            ' Only Yes opens the viewer. Cancel behaves like No.
            If MsgBox(String.Format("IO generated {0} messages, would you like to see them?", mList.Count), MsgBoxStyle.YesNoCancel, "Grasshopper IO") = MsgBoxResult.Yes Then
                Dim lDialog As New EH_ArchiveMessageViewer
                lDialog.SetVersionMessage(mVersion)
                lDialog.LoadMessages(mList)
                lDialog.ShowDialog()
            End If
        End Sub
        ''' <summary>
        ''' Returns Nothing when there is no definition or the write failed. Messages are offered in
        ''' both cases.
        ''' </summary>
        Private Function CreateArchive_WRM() As EH_Archive
            If IsDefinition() = False Then Return Nothing

            Dim mDefinitionArchive As New EH_Archive
            mDefinitionArchive.CreateNewRoot(True)
            If Definition.Write_WRM(mDefinitionArchive.Root) = True Then
                If mDefinitionArchive.MessageLevel > EH_ArchiveMessageLevel.none Then OffsetMessagePrompt_WRM(mDefinitionArchive.Messages, mDefinitionArchive.Version)
                Return mDefinitionArchive
            Else
                If mDefinitionArchive.MessageLevel > EH_ArchiveMessageLevel.none Then OffsetMessagePrompt_WRM(mDefinitionArchive.Messages, mDefinitionArchive.Version)
                Return Nothing
            End If
        End Function
        Private Function ParseArchive_WRM(ByVal nArchive As EH_Archive) As Boolean
            If IsDefinition() = False Then Return False
            ' nArchive must not be Nothing, since its Root is read directly.
            If nArchive.Root Is Nothing Then Return False

            Dim mVersion As New EH_Version(nArchive.Version)
            If Definition.Read_WRM(nArchive.Root) = True Then
                If nArchive.MessageLevel > EH_ArchiveMessageLevel.none Then OffsetMessagePrompt_WRM(nArchive.Messages, mVersion)
                Return True
            Else
                If nArchive.MessageLevel > EH_ArchiveMessageLevel.none Then OffsetMessagePrompt_WRM(nArchive.Messages, mVersion)
                Return False
            End If
        End Function
#End Region

        Public Shared Sub ClearClipboard()
            ' Clipboard.SetText throws on an empty string, so a single space is written in both
            ' text formats to overwrite stale text in either one.
            System.Windows.Forms.Clipboard.SetText(" ")
            System.Windows.Forms.Clipboard.SetText(" ", TextDataFormat.UnicodeText)
        End Sub
        Public Function CopyToClipboard(Optional ByVal limit_to_selection As Boolean = False) As Boolean
            Try
                If IsDefinition() = False Then Return False

                Dim objs As List(Of IEH_DefinitionObject) = Definition.Objects
                ' With limit_to_selection, only the selected objects are written. An empty
                ' selection still goes through the writer.
                If limit_to_selection Then objs = Definition.SelectedObjects

                Dim archive As New GH_IO.Serialization.GH_Archive
                Dim writer As GH_IO.Serialization.GH_IWriter = _
                    archive.CreateTopLevelNode("Clipboard")
                If Not Definition.Write(writer, objs) Then
                    ShowMessages(archive)
                    Return False
                End If

                Dim content As String = archive.Serialize_Xml
                If String.IsNullOrEmpty(content) Then
                    ShowMessages(archive)
                    Return False
                End If

                ' The clipboard is cleared only after serialization succeeded, so a failed copy
                ' leaves the previous contents in place.
                ClearClipboard()
                System.Windows.Forms.Clipboard.SetText(archive.Serialize_Xml, TextDataFormat.UnicodeText)

                Return True
            Catch ex As Exception
                ShowMessages(ex)
                Return False
            End Try
        End Function
        Public Function PasteFromClipboard() As Boolean
            ' Every failure here returns False without a prompt, unlike the copy and file paths.
            Try
                If Not System.Windows.Forms.Clipboard.ContainsText(TextDataFormat.UnicodeText) Then Return False
                Dim content As String = System.Windows.Forms.Clipboard.GetText(TextDataFormat.UnicodeText)
                If String.IsNullOrEmpty(content) Then Return False

                Dim archive As New GH_IO.Serialization.GH_Archive
                If Not archive.Deserialize_Xml(content) Then Return False

                ' The wrapper's Definition is replaced before extraction, so after a failed
                ' extract it holds the new definition rather than the previous one.
                Definition = EH_Definition.EmitNewDefinition
                ' "Clipboard" must match the top-level node name written by CopyToClipboard.
                If Not archive.ExtractObject(Definition, "Clipboard") Then Return False

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Save the contents of the active definition to file.
        ''' Shows a file selection dialog. The destination file defaults to
        ''' the current definition's filepath. But may be at any other place.
        ''' </summary>
        ''' <returns>True if save was successfull, False if an error occured, or if the
        ''' user cancelled the dialog.</returns>
        Public Function SaveAsToFile() As Boolean
            If Not IsDefinition() Then Return False

            Dim file_path As String = Definition.FilePath
            ' A legacy .wrm path is proposed to the dialog as .ghx, so the default choice writes
            ' the newer format next to the legacy file rather than over it.
            If Not String.IsNullOrEmpty(file_path) AndAlso IO.Path.GetExtension(file_path).Equals(".wrm", StringComparison.OrdinalIgnoreCase) Then
                file_path = IO.Path.ChangeExtension(file_path, ".ghx")
            End If
            file_path = SaveAsDefinitionDialog(file_path)
            If String.IsNullOrEmpty(file_path) Then Return False
            Definition.FilePath = file_path

            If Not SaveToFile(file_path) Then Return False
            ' IsModified is cleared only after the write succeeded, so a failed save keeps the
            ' definition marked as changed.
            Definition.IsModified = False
            Return True
        End Function
        ''' <summary>
        ''' Save a copy of the contents of the active definition to file.
        ''' Shows a file selection dialog. The destination file defaults to
        ''' the current definition's filepath. But may be at any other place.
        ''' </summary>
        ''' <returns>True if save was successfull, False if an error occured, or if the
        ''' user cancelled the dialog.</returns>
        Public Function SaveAsCopyToFile() As Boolean
            If Not IsDefinition() Then Return False

            ' Save-as-copy leaves FilePath and IsModified untouched, so the definition stays bound
            ' to its current file.
            Dim file_path As String = Definition.FilePath
            If Not String.IsNullOrEmpty(file_path) AndAlso IO.Path.GetExtension(file_path).Equals(".wrm", StringComparison.OrdinalIgnoreCase) Then
                file_path = IO.Path.ChangeExtension(file_path, ".ghx")
            End If
            file_path = SaveAsCopyDefinitionDialog(file_path)
            If file_path Is Nothing Then Return False

            Return SaveToFile(file_path)
        End Function
        ''' <summary>
        ''' Save the contents of the active definition to file.
        ''' Only shows a file selection dialog if the definition is
        ''' new an un-saved.
        ''' </summary>
        ''' <returns>True if save was successfull, false is any errors occured.</returns>
        Public Function SaveToFile() As Boolean
            If Not IsDefinition() Then Return False

            Dim file_path As String = Definition.FilePath
            ' The dialog is shown only when the definition has never been given a path.
            If String.IsNullOrEmpty(file_path) Then
                file_path = SaveDefinitionDialog(Nothing, "Save…")
                If String.IsNullOrEmpty(file_path) Then Return False
                Definition.FilePath = file_path
            End If

            ' Legacy .wrm files are never written. The save is redirected to a .ghx name that does
            ' not exist yet.
            If IO.Path.GetExtension(file_path).Equals(".wrm", StringComparison.OrdinalIgnoreCase) Then
                file_path = IO.Path.ChangeExtension(file_path, ".ghx")

                'Find a file name with the .ghx extension that does not exist yet.
                Dim counter As Int32 = 0
                Dim proxy_path As String = file_path
                ' The numbered name is always built from the unnumbered file_path, so counters do
                ' not pile up. For example, "C:\a\b.ghx" exists, so try "C:\a\b1.ghx", then
                ' "C:\a\b2.ghx", and so on.
                Do While IO.File.Exists(proxy_path)
                    counter += 1
                    proxy_path = String.Format("{0}\{1}{2}{3}", _
                                               IO.Path.GetDirectoryName(file_path), _
                                               IO.Path.GetFileNameWithoutExtension(file_path), _
                                               counter, _
                                               IO.Path.GetExtension(file_path))
                Loop
                file_path = proxy_path

                'Warn the user about the proxy file.
                If EH_WrmFormatNoSupportDialog.ShowWarningDialog(proxy_path) <> Windows.Forms.DialogResult.OK Then Return False
                ' After confirmation FilePath points at the .ghx file, so later saves go there
                ' without the warning.
                Definition.FilePath = file_path
            End If

            If Not SaveToFile(file_path) Then Return False
            Definition.IsModified = False
            Return True
        End Function
        ''' <summary>
        ''' Save the contents of the active definition to file.
        ''' </summary>
        ''' <param name="file_path">The path of the file to save to.</param>
        ''' <returns>True if save was successfull, false is any errors occured.</returns>
        Private Function SaveToFile(ByVal file_path As String) As Boolean
            If Not IsDefinition() Then Return False

            Try
                Dim archive As New GH_IO.Serialization.GH_Archive
                ' "Definition" must match the chunk name ReadFromFile_GH_IO extracts.
                If Not archive.AppendObject(Definition, "Definition") Then
                    ShowMessages(archive)
                    Return False
                End If
                If Not archive.WriteToFile(file_path, True, True) Then
                    ShowMessages(archive)
                    Return False
                End If

                ' The file goes into the recent-files list only after a successful write.
                EH_InstanceServer.MRU_Server.AppendNewMRU(DateTime.Now, file_path)

                Return True
            Catch ex As Exception
                ShowMessages(ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Shows a filesystem dialog, asking for a path and loads the definition up.
        ''' </summary>
        ''' <returns>True if file was successfully loaded, false if errors occured
        ''' or the user cancelled.</returns>
        Public Function ReadFromFile() As Boolean
            Dim file_path As String = OpenDefinitionDialog(Nothing, "Open…")
            If file_path Is Nothing Then Return False

            Return ReadFromFile(file_path)
        End Function
        ''' <summary>
        ''' Load the contents of the specified <i>file_path</i> param.
        ''' </summary>
        ''' <param name="file_path">Path of file to load.</param>
        ''' <returns>True if file was successfully loaded, false is any error occured.</returns>
        Public Function ReadFromFile(ByVal file_path As String) As Boolean
            Try
                If String.IsNullOrEmpty(file_path) Then Return False
                If Not IO.File.Exists(file_path) Then Return False

                ' Legacy files are read through EH_Archive and are not added to the recent-files
                ' list. Only GH_IO files are.
                If IO.Path.GetExtension(file_path).Equals(".wrm", StringComparison.OrdinalIgnoreCase) Then
                    If ReadFromFile_Legacy(file_path) Then
                        ' FilePath is updated only when loading succeeded.
                        Definition.FilePath = file_path
                        Return True
                    End If
                Else
                    If ReadFromFile_GH_IO(file_path) Then
                        Definition.FilePath = file_path
                        EH_InstanceServer.MRU_Server.AppendNewMRU(DateTime.Now, file_path)
                        Return True
                    End If
                End If
            Catch ex As Exception
                ShowMessages(ex)
                Return False
            End Try

            Return False
        End Function
        Private Function ReadFromFile_Legacy(ByVal file_path As String) As Boolean
            Try
                ' Definition is replaced before reading, so a failed or partial read leaves a
                ' fresh definition in this wrapper, not the previous one.
                Definition = EH_Definition.EmitNewDefinition

                Dim mDefinitionArchive As New EH_Archive
                Dim mLoadStatus As EH_ArchiveFileIOResult

                mLoadStatus = mDefinitionArchive.ReadFromFile(file_path)
                If Not mLoadStatus = EH_ArchiveFileIOResult.Success Then
                    OffsetMessagePrompt_WRM(mDefinitionArchive.Messages, mDefinitionArchive.Version)
                    Return False
                End If

                Return ParseArchive_WRM(mDefinitionArchive)
            Catch ex As Exception
                ShowMessages(ex)
                Return False
            End Try
        End Function
        Private Function ReadFromFile_GH_IO(ByVal file_path As String) As Boolean
            Try
                ' Definition is replaced before reading, so a failed or partial read leaves a
                ' fresh definition in this wrapper, not the previous one.
                Definition = EH_Definition.EmitNewDefinition

                Dim archive As New GH_IO.Serialization.GH_Archive
                If Not archive.ReadFromFile(file_path) Then
                    ShowMessages(archive)
                    Return False
                End If
                If archive.MessageCount(False, True, True) > 0 Then ShowMessages(archive)
                ' Messages from reading the file have already been offered, so they are cleared to
                ' avoid offering them again after extraction.
                archive.ClearMessages()

                ' "Definition" must match the chunk name used by AppendObject in SaveToFile.
                Dim rc As Boolean = archive.ExtractObject(Definition, "Definition")
                If archive.MessageCount(False, True, True) > 0 Then ShowMessages(archive)
                Return rc
            Catch ex As Exception
                ShowMessages(ex)
                Return False
            End Try
        End Function

    End Class

End Namespace

Namespace Kernel
    ''' <summary>
    ''' The EH_DefinitionObject class is a base class you can use to quickly create your own GHA_Definition objects.
    ''' </summary>
    Public MustInherit Class EH_DefinitionObject
        Inherits EH_InstanceDescription
        Implements IEH_DefinitionObject


#Region "fields and properties"
        ''' <summary>
        ''' Each EH_DefinitionObject instance has a local set of attributes.
        ''' Through these attributes, an instance of this class may be considered as an object on
        ''' a user interface canvas.
        ''' </summary>
        Protected m_Attributes As IEH_Attributes
        ''' <summary>
        ''' Gets a reference to the parent EH_Definition if attached.
        ''' </summary>
        Protected m_Definition As EH_Definition

        Public Property Attributes() As IEH_Attributes Implements IEH_DefinitionObject.Attributes
            Get
                Return m_Attributes
            End Get
            Set(ByVal value As IEH_Attributes)
                ' Attributes may not be replaced by Nothing and must already name this object as
                ' Owner.
                ASSERT_Util.ASSERT(Not value Is Nothing, "Attribute assignment with NULL reference is not allowed")
                ASSERT_Util.ASSERT(value.Owner Is Me, "Attribute assignment with erroneous Owner flag")
                m_Attributes = value
            End Set
        End Property
        Public Property Definition() As EH_Definition Implements IEH_DefinitionObject.Definition
            Get
                Return m_Definition
            End Get
            Set(ByVal value As EH_Definition)
                m_Definition = value
            End Set
        End Property
        ''' <summary>
        ''' Gets a value indicating whether a DefinitionObject has been placed into 
        ''' an EH_Definition.
        ''' </summary>
        Public ReadOnly Property IsDefinition() As Boolean Implements IEH_DefinitionObject.IsDefinition
            Get
                Return Not (Definition Is Nothing)
            End Get
        End Property
        ''' <summary>
        ''' Gets the zero-based index of where this DefinitionObject is contained in the 
        ''' EH_Definition.Objects field.
        ''' </summary>
        Public ReadOnly Property Index() As Int32 Implements IEH_DefinitionObject.Index
            Get
                ' -1 means the object is not in a definition.
                If m_Definition Is Nothing Then Return -1
                If Not m_Attributes Is Nothing Then
                    ' Nested attributes report the index of their top-level owner, so a child
                    ' object shares the position of the object that contains it.
                    If m_Attributes.IsTopLevel = False Then
                        Return m_Attributes.GetTopLevel.Owner.Index
                    End If
                End If

                Return m_Definition.Objects.IndexOf(Me)
            End Get
        End Property
#End Region


#Region "events and notifications"
        ''' <summary>
        ''' Event fired when an EH_DefinitionObject sends out a notification.
        ''' </summary>
        Public Event ObjectChanged(ByVal sender As IEH_DefinitionObject, ByVal source As IEH_DefinitionObject, ByVal type As EH_ObjectEventType) Implements IEH_DefinitionObject.ObjectChanged
        ''' <summary>
        ''' Use this function to raise an event directly from the current instance.
        ''' </summary>
        Public Sub OnObjectChanged_Direct(ByVal type As EH_ObjectEventType)
            RaiseEvent ObjectChanged(Me, Me, type)
        End Sub
        ''' <summary>
        ''' Use this function to create an event originting from the current instance with an unknown
        ''' variant.
        ''' </summary>
        Public Sub OnObjectChanged()
            OnObjectChanged(EH_ObjectEventType.unknown)
        End Sub
        ''' <summary>
        ''' Use this function to create an event of type type originting from the current
        ''' instance.
        ''' </summary>
        Public Sub OnObjectChanged(ByVal type As EH_ObjectEventType)
            ' Without attributes, a top level or an owner, the notification is dropped silently.
            If Attributes Is Nothing Then Return
            Dim TopLevel As IEH_Attributes = Attributes.GetTopLevel
            If TopLevel Is Nothing Then Return
            Dim PrimeOwner As IEH_DefinitionObject = TopLevel.Owner
            If PrimeOwner Is Nothing Then Return

            PrimeOwner.OnObjectChanged(PrimeOwner, Me, type)
        End Sub
        ''' <summary>
        ''' Use this function to forward an event of type type originating from 
        ''' the Source to the current instance.
        ''' </summary>
        Public Sub OnObjectChanged(ByVal source_override As IEH_DefinitionObject, ByVal type As EH_ObjectEventType)
            RaiseEvent ObjectChanged(Me, source_override, type)
        End Sub
        ''' <summary>
        ''' Bypasses this.ObjectChanged() and forwards the event directly to any registered 
        ''' clients.
        ''' </summary>
        Public Sub OnObjectChanged(ByVal sender_override As IEH_DefinitionObject, ByVal source_override As IEH_DefinitionObject, ByVal type As EH_ObjectEventType) Implements IEH_DefinitionObject.OnObjectChanged
            RaiseEvent ObjectChanged(sender_override, source_override, type)
        End Sub
#End Region


#Region "user interface: instance menu and canvas response"
        Public Overridable ReadOnly Property ExposeInUI() As Boolean Implements IEH_DefinitionObject.ExposeInUI
            Get
                Return True
            End Get
        End Property
        ''' <summary>
        ''' Override this function to add the definition object's contextual menu items.
        ''' </summary>
        Public Overridable Function AppendToInstanceMenu(ByVal iMenu As ToolStripDropDown) As Boolean Implements IEH_DefinitionObject.AppendToInstanceMenu
            Return False
        End Function
        Public Shared Function Menu_AppendSeparator(ByVal iMenu As ToolStrip) As ToolStripSeparator
            ' No separator is added to an empty menu or after another separator. Callers get
            ' Nothing in those cases.
            If iMenu.Items.Count = 0 Then Return Nothing

            Dim mItem As ToolStripItem = iMenu.Items(iMenu.Items.Count - 1)
            If TypeOf mItem Is ToolStripSeparator Then Return Nothing

            Dim mSep As New ToolStripSeparator
            iMenu.Items.Add(mSep)
            Return mSep
        End Function
        Public Shared Function Menu_AppendGenericMenuItem(ByVal iMenu As ToolStrip, ByVal iText As String, Optional ByVal iOnClick As EventHandler = Nothing, Optional ByVal iImage As Image = Nothing, Optional ByVal iTag As Object = Nothing, Optional ByVal iEnabled As Boolean = True, Optional ByVal iChecked As Boolean = False) As ToolStripMenuItem
            Dim pItem As ToolStripMenuItem
            ' With no click handler, the item is created without one.
            If iOnClick Is Nothing Then
                pItem = New ToolStripMenuItem(iText, iImage)
            Else
                pItem = New ToolStripMenuItem(iText, iImage, iOnClick)
            End If
            pItem.Tag = iTag
            pItem.Enabled = iEnabled
            pItem.Checked = iChecked
            ' Images are shown at their own size rather than scaled to the menu.
            If Not iImage Is Nothing Then pItem.ImageScaling = ToolStripItemImageScaling.None

            iMenu.Items.Add(pItem)
            Return pItem
        End Function
        Public Shared Function Menu_AppendGenericTextItem(ByVal pMenu As ToolStripDropDown, ByVal sText As String, ByVal dOnKeyDown As EH_MenuTextBoxCollection.KeyDownEventHandler, Optional ByVal dOnTextChanged As EH_MenuTextBoxCollection.TextChangedEventHandler = Nothing, Optional ByVal bEnabled As Boolean = True, Optional ByVal iWidth As Int32 = -1, Optional ByVal bLockFocus As Boolean = True) As ToolStripTextBox
            Dim mHelper As New EH_MenuTextBoxCollection(pMenu, sText, bLockFocus)
            mHelper.Width = iWidth
            mHelper.TextBoxItem.Enabled = bEnabled
            If Not dOnKeyDown Is Nothing Then AddHandler mHelper.KeyDown, dOnKeyDown
            If Not dOnTextChanged Is Nothing Then AddHandler mHelper.TextChanged, dOnTextChanged

            Return mHelper.TextBoxItem
        End Function
        ''' <summary>
        ''' Wraps a menu control in a dropdown menu.
        ''' </summary>
        Public Shared Function Menu_AppendGenericCustomItem(ByVal pMenu As ToolStripDropDown, ByVal sItem As Control, ByVal dOnKeyDown As EH_MenuCustomControlCollection.KeyDownEventHandler, Optional ByVal bEnabled As Boolean = True, Optional ByVal iWidth As Int32 = -1, Optional ByVal bLockFocus As Boolean = True) As Boolean
            ' Without a key handler, the overload below is used, which shows only a "Close" item.
            If dOnKeyDown Is Nothing Then Return Menu_AppendGenericCustomItem(pMenu, sItem, bEnabled, iWidth, bLockFocus)
            Dim mHelper As New EH_MenuCustomControlCollection(pMenu, sItem, bLockFocus, iWidth)
            mHelper.Control.Enabled = bEnabled
            AddHandler mHelper.KeyDown, dOnKeyDown
            Return True
        End Function
        Public Shared Function Menu_AppendGenericCustomItem(ByVal pMenu As ToolStripDropDown, ByVal sItem As Control, Optional ByVal bEnabled As Boolean = True, Optional ByVal iWidth As Int32 = -1, Optional ByVal bLockFocus As Boolean = True) As Boolean
            Dim pHelper As EH_MenuCustomControlCollection
            pHelper = New EH_MenuCustomControlCollection(pMenu, sItem, bLockFocus, iWidth)
            pHelper.Control.Enabled = bEnabled

            ' With no key handler to react, the commit item just closes and cancel is hidden.
            pHelper.CommitItem.Text = "Close"
            pHelper.CancelItem.Visible = False

            Return True
        End Function

        Protected Sub Menu_AppendObjectName(ByVal iMenu As ToolStripDropDown)
            Dim mNameItem As New ToolStripTextBox(NickName)
            mNameItem.Text = NickName
            ' Tag keeps the name as it was when the menu opened, so Escape can restore it.
            mNameItem.Tag = NickName
            AddHandler mNameItem.TextChanged, AddressOf Menu_NameItemTextChanged
            AddHandler mNameItem.KeyDown, AddressOf Menu_NameItemKeyDown
            ' Under Mono the menu, and then the box, take Escape as a dialog key; as input it reaches KeyDown.
            AddHandler iMenu.PreviewKeyDown, Sub(s, e) If e.KeyCode = Keys.Escape AndAlso mNameItem.Focused Then e.IsInputKey = True
            AddHandler mNameItem.TextBox.PreviewKeyDown, Sub(s, e) If e.KeyCode = Keys.Escape Then e.IsInputKey = True
            iMenu.Items.Add(mNameItem)
        End Sub
        Private Sub Menu_NameItemTextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                Dim mNameItem As ToolStripTextBox
                mNameItem = DirectCast(sender, ToolStripTextBox)

                ' The name is applied on every keystroke, so the canvas updates while typing.
                NickName = mNameItem.Text
                m_Attributes.GetTopLevel.PerformLayout()
                OnObjectChanged_Direct(EH_ObjectEventType.user_interface)
                EH_InstanceServer.RegenCanvas()
            Catch ex As Exception

            End Try
        End Sub
        Private Sub Menu_NameItemKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                Dim mNameItem As ToolStripTextBox = DirectCast(sender, ToolStripTextBox)
                Select Case e.KeyCode
                    ' Escape restores the name saved in Tag. Enter keeps the typed name. Both
                    ' close the menu and relayout.
                    Case Keys.Escape
                        NickName = String.Format("{0}", mNameItem.Tag)
                    Case Keys.Enter

                    Case Else
                        ' Any other key leaves the menu open and does nothing.
                        GoTo BAILOUT
                End Select

                mNameItem.Owner.Hide()
                m_Attributes.GetTopLevel.PerformLayout()
                OnObjectChanged_Direct(EH_ObjectEventType.user_interface)
                EH_InstanceServer.RegenCanvas()
                Return
BAILOUT:
                Return
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Default help topic built from Name and Description. Subclasses override it to supply
        ''' their own.
        ''' </summary>
        Protected Friend Overridable Function HtmlHelp_Source() As String Implements IEH_DefinitionObject.HtmlHelp_Source
            Dim htm As New EH_HtmlFormatter(Me, Name, Description)
            htm.AddRemark _
            ( _
              "This is the autogenerated help topic for this object. " & vbCrLf & _
              "Developers: override the HtmlHelp_Source() function in the base class " & _
              "to provide custom help.", _
              EH_HtmlFormatterPalette.Gray, _
              EH_HtmlFormatterPalette.White _
            )
            Return htm.HtmlFormat
        End Function
        Protected Sub Menu_AppendObjectHelp(ByVal iMenu As ToolStripDropDown)
            Dim mHelpButton As New ToolStripMenuItem("Help…", My.Resources.Help_Help)
            AddHandler mHelpButton.Click, AddressOf Menu_ObjectHelpClick
            iMenu.Items.Add(mHelpButton)
        End Sub
        Private Sub Menu_ObjectHelpClick(ByVal sender As Object, ByVal e As EventArgs)
            Dim mTopic As New EH_HtmlHelpPopup
            ' If the popup cannot load this object, nothing is shown.
            If mTopic.LoadObject(Me) = False Then Return
            ' The popup appears at the mouse position.
            mTopic.SetLocation(Cursor.Position)
            mTopic.Show(EH_InstanceServer.ActiveWindow)
        End Sub

        ''' <summary>
        ''' 24x24 icons are used to represent objects on the smallest of scales.
        ''' We use these icons for instance in the instance cards.
        ''' </summary>
        Public Overridable ReadOnly Property Icon_24x24() As Bitmap Implements IEH_DefinitionObject.Icon_24x24
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Ignore is the default for every canvas event, so objects react only where a subclass
        ''' overrides.
        ''' </summary>
        Public Overridable Function RespondToKeyDown(ByVal sender As EH_Canvas, ByVal e As KeyEventArgs) As EH_ObjectResponse
            Return EH_ObjectResponse.Ignore
        End Function
        Public Overridable Function RespondToKeyUp(ByVal sender As EH_Canvas, ByVal e As KeyEventArgs) As EH_ObjectResponse
            Return EH_ObjectResponse.Ignore
        End Function
        Public Overridable Function RespondToMouseDoubleClick(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
            Return EH_ObjectResponse.Ignore
        End Function
        Public Overridable Function RespondToMouseDown(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
            Return EH_ObjectResponse.Ignore
        End Function
        Public Overridable Function RespondToMouseMove(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
            Return EH_ObjectResponse.Ignore
        End Function
        Public Overridable Function RespondToMouseUp(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
            Return EH_ObjectResponse.Ignore
        End Function
#End Region


#Region "abstract declarations"
        ''' <summary>
        ''' Each subclass must build and assign attributes whose Owner is itself, as the Attributes
        ''' setter requires.
        ''' </summary>
        Public MustOverride Function CreateStandAloneAttributes() As Boolean Implements IEH_DefinitionObject.CreateStandAloneAttributes
        ''' <summary>
        ''' Id of the object type; the component server creates instances by it and archives store it.
        ''' </summary>
        Public MustOverride ReadOnly Property ComponentGuid() As Guid Implements IEH_DefinitionObject.ComponentGuid
#End Region


#Region "construction and creation"
        Protected Sub New(ByVal Tag As IEH_InstanceDescription)
            MyBase.New(Tag)
        End Sub
        Protected Sub New(ByVal sName As String, _
                          ByVal sAbbreviation As String, _
                          ByVal sDescription As String, _
                          ByVal sCategory As String)
            ' Builds a fresh description from the given strings and passes it to the Tag
            ' constructor.
            Me.New(New EH_InstanceDescription(sName, sAbbreviation, sDescription, sCategory))
        End Sub
        Protected Sub New(ByVal sName As String, _
                          ByVal sAbbreviation As String, _
                          ByVal sDescription As String, _
                          ByVal sCategory As String, _
                          ByVal sSubCategory As String)
            Me.New(New EH_InstanceDescription(sName, sAbbreviation, sDescription, sCategory, sSubCategory))
        End Sub
#End Region


#Region "standard io"
        Public Overrides Function Write_WRM(ByVal iWriter As IEH_ArchiveWriter) As Boolean
            Dim bSuccess As Boolean = MyBase.Write_WRM(iWriter)
            ' And does not short-circuit, so the attributes are written even when the base write
            ' failed. Attributes must be set and implement IEH_Serializable, or the cast fails.
            bSuccess = bSuccess And CType(Attributes, IEH_Serializable).Write_WRM(iWriter)
            Return bSuccess
        End Function
        Public Overrides Function Read_WRM(ByVal iReader As IEH_ArchiveReader) As Boolean
            Dim bSuccess As Boolean = MyBase.Read_WRM(iReader)
            ' And does not short-circuit, so the attributes are read even when the base read
            ' failed.
            bSuccess = bSuccess And CType(Attributes, IEH_Serializable).Read_WRM(iReader)
            Return bSuccess
        End Function

        Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
            MyBase.Write(writer)
            ' The chunk name "Attributes" must match the one Read looks up.
            Dim w As GH_IO.Serialization.GH_IWriter = writer.CreateChunk("Attributes")
            Return Attributes.Write(w)
        End Function
        Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
            MyBase.Read(reader)
            ' The chunk name "Attributes" must match the one Write creates.
            Dim r As GH_IO.Serialization.GH_IReader = reader.FindChunk("Attributes")
            If r Is Nothing Then
                reader.AddMessage("Attributes chunk is missing. Archive is corrupt.", GH_IO.Serialization.GH_Message_Type.error)
                Return True
            End If
            Return Attributes.Read(r)
        End Function
#End Region

    End Class

End Namespace
