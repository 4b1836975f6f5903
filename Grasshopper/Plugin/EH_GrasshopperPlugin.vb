' Registers Grasshopper as a Rhino utility plug-in and runs its load and unload sequence. On load
' it sets the culture and logs. It checks the required libraries and the folder layout, moving
' stray files into their folders, and aborts if that fails. It then registers file types, creates
' the dock bar once and requires license acceptance. On unload it saves the settings and the
' recently-used list. Shared helpers let other code focus the main Rhino window or type characters
' into it through Win32 messages.
Imports RMA.Rhino
Imports RMA.OpenNURBS
Imports RMA.Serialization
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports GH_IO.Types
Imports System.IO
Imports RMA.UI
Imports Grasshopper.Kernel

Namespace Plugin

  Public Class EH_GrasshopperPlugin

    Inherits MRhinoUtilityPlugIn

#Region " Class Members "
    ' Old Wrm File Format
    Public Shared CurrentVersion_WRMFORMAT As EH_Version

    ' Current definition format
    Public Shared CurrentVersion As GH_Version

    ''' <summary>
    ''' The Grasshopper Dock Bar
    ''' </summary>
    ''' <remarks></remarks>
    Protected Shared m_DockBarInstance As GUI.EH_RemoteCanvasDockBar

    ''' <summary>
    ''' Both versions are taken once from this assembly's version (major, minor, build), before
    ''' anything reads them.
    ''' </summary>
    Shared Sub New()
      Dim v As System.Version = GetType(EH_GrasshopperPlugin).Assembly.GetName().Version
      ' System.Version reports -1 for a build number that was never set, so the build is clamped
      ' to 0 before the version objects are built.
      CurrentVersion = New GH_Version(v.Major, v.Minor, Math.Max(v.Build, 0))
      CurrentVersion_WRMFORMAT = New EH_Version(v.Major, v.Minor, Math.Max(v.Build, 0))
    End Sub

#End Region

#Region " Rhino Core "

    Public Overrides Function PlugInVersion() As String
      Return CurrentVersion.ToString
    End Function

    Public Overrides Function PlugInID() As System.Guid
      Return New Guid("{B45A29B1-4343-4035-989E-044E8580D9CF}")
    End Function

    Public Overrides Function PlugInName() As String
      Return "Grasshopper"
    End Function

    Public Overrides Function AddToPlugInHelpMenu() As Boolean
      Return True
    End Function

    ''' <summary>
    ''' Logs the request and opens the help page through the shell's default handler; any failure is
    ''' swallowed. There is no Return, so the function yields the default False.
    ''' </summary>
    Public Overrides Function OnDisplayPlugInHelp(ByVal hWnd As System.Windows.Forms.IWin32Window) As Boolean

      Try
        EH_LogServer.AddMessage("Plugin help displayed", EH_RuntimeMessageType.Info, Nothing)
        Process.Start("http://wiki.vendor.example/ExplicitHistoryPluginMainPage.html")
      Catch ex As Exception
      End Try

    End Function

    ''' <summary>
    ''' Returns the dock bar created in OnLoadPlugIn; it is Nothing before loading and stays Nothing
    ''' if the constructor threw.
    ''' </summary>
    Public Shared ReadOnly Property ExpHisPanel() As GUI.EH_RemoteCanvasDockBar
      Get
        Return m_DockBarInstance
      End Get
    End Property

    ''' <summary>
    ''' The order matters. The install structure check is the only hard stop before licensing, and
    ''' it returns -1. File registration and dock bar creation only warn on error. The plug-in loads
    ''' (returns 1) only if the license setting is true after the optional dialog.
    ''' </summary>
    Public Overrides Function OnLoadPlugIn() As Integer

      'initialize the plugin

      EH_InstanceServer.EnforceInvariantCulture()

      EH_LogServer.AddMessage("Grasshopper plugin load sequence started...", EH_RuntimeMessageType.Info, "EH_RhinoPlugin::OnLoadPlugin()")
      EH_LogServer.AddMessage("Grasshopper plugin version: " + Me.PlugInVersion, EH_RuntimeMessageType.Info, "EH_RhinoPlugin::OnLoadPlugin()")

#If DEBUG Then
      EH_LogServer.AddMessage("Grasshopper plugin running in Debug mode.", EH_RuntimeMessageType.Info, "EH_RhinoPlugin::OnLoadPlugin()")
#Else
      EH_LogServer.AddMessage("Grasshopper plugin running in Release mode.", EH_RuntimeMessageType.Info, "EH_RhinoPlugin::OnLoadPlugin()")
#End If


      'Check the installation folder structure
      If FixInstallStructure() = False Then
        MsgBox("An error in the install folder structure prevents" + ControlChars.NewLine + _
               "this plugin from loading.", vbExclamation, "Grasshopper Loading Error")
        Return -1
      End If

      'Ensure file type registration is in order
      Try
        RegisterMyExtensions()
      Catch ex As Exception
        MsgBox("An error occured during file format registration." + ControlChars.NewLine + _
               "Grasshopper files will not be recognized by Windows Explorer, but the plugin will work.", vbExclamation, "Grasshopper Loading Error")
      End Try

      'Ensure the dock bar exists
      Try
        If m_DockBarInstance Is Nothing Then

          m_DockBarInstance = New GUI.EH_RemoteCanvasDockBar
          ' The dock bar control is wrapped with its fixed bar ID and the plug-in name, then
          ' handed to Rhino's dock bar manager; the guard above makes sure this happens once per
          ' session.
          Dim MyDockBar As New MRhinoUiDockBar(GUI.EH_RemoteCanvasDockBar.BarID, Me.PlugInName, m_DockBarInstance)
          'Register it !
          MRhinoDockBarManager.CreateRhinoDockBar(Me, MyDockBar, False)
        End If

      Catch ex As Exception

        MsgBox("An error occured during dockbar instantiation." + ControlChars.NewLine + _
               "Plugin initialization may not be complete.", vbExclamation, "Grasshopper Loading Error")

      End Try


      'Check beta license agreement is accepted
      Dim AgreementAccepted As Boolean = EH_InstanceServer.SettingsServer.GetValue("LicenseAgreementAccepted", False)
      If AgreementAccepted = False Then
        Dim RunForm As New GUI.EH_LicenseForm
        RunForm.ShowDialog()
      End If

      ' The setting is read again after the dialog, so the load result depends on what the dialog
      ' left in the settings, not on the first check.
      AgreementAccepted = EH_InstanceServer.SettingsServer.GetValue("LicenseAgreementAccepted", False)

      If AgreementAccepted = False Then
        Return -1
      Else
        Return 1 ' success
      End If

    End Function

    ''' <summary>
    ''' Each save sits in its own Try, so a failed settings write does not skip the list write, and
    ''' the base unload always runs last.
    ''' </summary>
    Public Overrides Sub OnUnloadPlugIn()

      Try
        If EH_InstanceServer.SettingsServer IsNot Nothing Then
          EH_InstanceServer.SettingsServer.WritePersistentSettings()
        End If
      Catch ex As Exception
        'shut up
      End Try

      Try
        If EH_InstanceServer.MRU_Server IsNot Nothing Then
          EH_InstanceServer.MRU_Server.WriteList()
        End If
      Catch ex As Exception
        'shut up
      End Try

      MyBase.OnUnloadPlugIn()

    End Sub


#End Region

#Region " Installation and Security "

    ''' <summary>
    ''' The Replace collapses the doubled separator that appears when BaseDirectory already ends in
    ''' a backslash, e.g. Base\ becomes Base\\Icons\ and then Base\Icons\.
    ''' </summary>
    Private Sub RegisterMyExtensions()

      'Get path to the icons
      Dim BaseIconPath As String = String.Format("{0}\Icons\", EH_InstanceServer.BaseDirectory).Replace("\\", "\")

      RegisterExtension(".gha", "Grasshopper Assembly", BaseIconPath + "GH_Assembly.ico")
      RegisterExtension(".gh", "Grasshopper Binary Document", BaseIconPath + "GH_Binary.ico")
      RegisterExtension(".ghx", "Grasshopper Xml Document", BaseIconPath + "GH_Xml.ico")

      EH_LogServer.AddMessage("Grasshopper related file extensions registered", EH_RuntimeMessageType.Info, Nothing)

    End Sub

    ''' <summary>
    ''' Writes three HKEY_CLASSES_ROOT entries: the extension key, whose default value is the
    ''' description; a key named by that description, with the same default value; and its
    ''' DefaultIcon subkey, pointing at the icon file. Nothing is written when the icon file is
    ''' missing, and every error is swallowed.
    ''' </summary>
    Private Sub RegisterExtension(ByVal iExtension As String, ByVal iDescription As String, ByVal iIconPath As String)

      Try
        'Ensure icon path exists
        If IO.File.Exists(iIconPath) = False Then
          Return
        End If

        Dim lExtension, lDescriptor, lIcon As RegistryKey
        lExtension = Registry.ClassesRoot.CreateSubKey(iExtension)
        lExtension.SetValue(Nothing, iDescription)
        lDescriptor = Registry.ClassesRoot.CreateSubKey(iDescription)
        lDescriptor.SetValue(Nothing, iDescription)
        lIcon = lDescriptor.CreateSubKey("DefaultIcon")
        lIcon.SetValue(Nothing, iIconPath)
      Catch ex As Exception

      End Try

    End Sub

    ''' <summary>
    ''' Counters shared by the folder and file fixers; FixInstallStructure shows a report only when
    ''' at least one of them is nonzero.
    ''' </summary>
    Private Class EH_InstallFixLog
      Public m_folderscreated As Integer = 0
      Public m_filesmoved As Integer = 0
      Public m_filesnotmoved As Integer = 0
    End Class

    ''' <summary>
    ''' Libraries are checked first, then folders, then files; folders must exist before files can
    ''' be moved into them. Failed file moves are only reported, not fatal, so this still returns
    ''' True after a partial repair.
    ''' </summary>
    Private Function FixInstallStructure() As Boolean

      Dim log As New EH_InstallFixLog

      'Check the Assembly path for all Grasshopper DLL components
      If TestDllPaths() = False Then
        Return False
      End If

      'Test all folder structures.
      If TestFolderStructure(log) = False Then
        Return False
      End If

      'Test all file structures.
      If TestFileStructure(log) = False Then
        Return False
      End If

      'Check if anything went wrong
      If log.m_filesmoved + log.m_filesnotmoved + log.m_folderscreated = 0 Then
        Return True
      End If


      Dim report As String = "Grasshopper Installation Fixer completed:" + ControlChars.NewLine + _
                             "Folders created: " & log.m_folderscreated & ControlChars.NewLine + _
                             "Files moved:     " & log.m_filesmoved & ControlChars.NewLine

      If log.m_filesnotmoved > 0 Then
        ' The failed-moves line appears only when the count is above zero; both branches end the
        ' block with one blank line before the closing note.
        report = report & "Failed moves:    " & log.m_filesnotmoved & ControlChars.NewLine & ControlChars.NewLine
      Else
        report = report & ControlChars.NewLine
      End If

      report = report + "Note: It is possible not all problems have been fixed." + ControlChars.NewLine + _
               "If you are experiencing unexpected behaviour," + ControlChars.NewLine + _
               "please contact the developer: support@vendor.example"

      MsgBox(report, vbInformation, "Grasshopper Installation Fixer")

      Return True

    End Function

    ''' <summary>
    ''' Stops at the first missing library, and any exception while checking also counts as failure.
    ''' </summary>
    Private Function TestDllPaths() As Boolean

      Try

        Dim DirectoryPath As String = EH_InstanceServer.BaseDirectory

        If TestDllPath(DirectoryPath & "\CSharpOpenGL.dll") = False Then Return False
        If TestDllPath(DirectoryPath & "\GH_IO.dll") = False Then Return False
        If TestDllPath(DirectoryPath & "\QWhale.Common.dll") = False Then Return False
        If TestDllPath(DirectoryPath & "\QWhale.Editor.dll") = False Then Return False
        If TestDllPath(DirectoryPath & "\QWhale.Syntax.dll") = False Then Return False
        If TestDllPath(DirectoryPath & "\QWhale.Syntax.Parsers.dll") = False Then Return False
        If TestDllPath(DirectoryPath & "\QWhale.Syntax.Schemes.dll") = False Then Return False

        Return True

      Catch ex As Exception

        Return False

      End Try

    End Function

    ''' <summary>
    ''' The path is split into folder and file name only to build the assertion message that names
    ''' both.
    ''' </summary>
    Private Function TestDllPath(ByVal dll_path As String) As Boolean

      Dim Path As String = IO.Path.GetDirectoryName(dll_path)
      Dim DLL As String = IO.Path.GetFileName(dll_path)

      If File.Exists(dll_path) = False Then

        ASSERT_Util.ASSERT(False, String.Format("The {0} library could not be found. Without it Grasshopper will not run. ", DLL) + ControlChars.NewLine + _
                                  "This is an indication that the installation layout of Grasshopper is corrupt. Please contact the developer (support@vendor.example) and send him a screenshot of the " + String.Format("contents of the Grasshopper install folder: {0}", Path))

        Return False

      End If

      Return True

    End Function

    ''' <summary>
    ''' When all five folders exist, returns True without logging. Otherwise it asks the user: No
    ''' aborts loading, and Yes creates each missing folder and counts it. Any IO error shows its
    ''' message and returns False.
    ''' </summary>
    Private Function TestFolderStructure(ByVal log As EH_InstallFixLog) As Boolean

      Dim DirectoryPath As String = EH_InstanceServer.BaseDirectory
      Dim ComponentsDir As String = DirectoryPath & "\Components"
      Dim CursorsDir As String = DirectoryPath & "\Cursors"
      Dim EightBitCursorsDir As String = DirectoryPath & "\Cursors\8bit"
      Dim ThirtyTwoBitCursorsDir As String = DirectoryPath & "\Cursors\32bit"
      Dim IconsDir As String = DirectoryPath & "\Icons"

      If IO.Directory.Exists(ComponentsDir) _
         AndAlso IO.Directory.Exists(CursorsDir) _
         AndAlso IO.Directory.Exists(EightBitCursorsDir) _
         AndAlso IO.Directory.Exists(ThirtyTwoBitCursorsDir) _
         AndAlso IO.Directory.Exists(IconsDir) Then
        Return True
      Else

        Dim result As MsgBoxResult = MsgBox("The installation folder of the Grasshopper plugin" + ControlChars.NewLine + _
               "appears to be jumbled up. This is most likely the result" + ControlChars.NewLine + _
               "of a faulty installation procedure." + ControlChars.NewLine + _
               ControlChars.NewLine + _
               "Would you like me to try and fix it?" + ControlChars.NewLine + _
               "If you choose [NO], the plugin loading process will be aborted...", vbYesNo Or vbQuestion, "Grasshopper Installation error")

        If result = MsgBoxResult.No Then
          Return False
        End If

      End If

      'Fix directories
      Try

        If IO.Directory.Exists(ComponentsDir) = False Then
          IO.Directory.CreateDirectory(ComponentsDir)
          log.m_folderscreated += 1
        End If

        If IO.Directory.Exists(CursorsDir) = False Then
          IO.Directory.CreateDirectory(CursorsDir)
          log.m_folderscreated += 1
        End If

        If IO.Directory.Exists(EightBitCursorsDir) = False Then
          IO.Directory.CreateDirectory(EightBitCursorsDir)
          log.m_folderscreated += 1
        End If

        If IO.Directory.Exists(ThirtyTwoBitCursorsDir) = False Then
          IO.Directory.CreateDirectory(ThirtyTwoBitCursorsDir)
          log.m_folderscreated += 1
        End If

        If IO.Directory.Exists(IconsDir) = False Then
          IO.Directory.CreateDirectory(IconsDir)
          log.m_folderscreated += 1
        End If

        Return True
      Catch ex As Exception

        MsgBox("Installation Folder structure repair failed because:" + ControlChars.NewLine + _
               ex.Message, vbExclamation, "Grasshopper Loading error")

        Return False
      End Try

    End Function

    ''' <summary>
    ''' Scans only the files directly in the base folder, not subfolders, and matches extensions
    ''' case-insensitively. Assemblies go to Components and icons to Icons. Cursors are sorted by
    ''' size into 8bit or 32bit. Every other file is left where it is.
    ''' </summary>
    Private Function TestFileStructure(ByVal log As EH_InstallFixLog) As Boolean

      'Build references folders
      Dim FolderBase As String = EH_InstanceServer.BaseDirectory
      Dim ComponentsDir As String = FolderBase & "\Components"
      Dim IconsDir As String = FolderBase & "\Icons"
      Dim CursorsDir As String = FolderBase & "\Cursors"
      Dim EightBitCursorsDir As String = FolderBase & "\Cursors\8bit"
      Dim ThirtyTwoBitCursorsDir As String = FolderBase & "\Cursors\32bit"

      'Clean up
      Try

        Dim Files() As String = IO.Directory.GetFiles(FolderBase)

        If Files Is Nothing Then
          Return False
        End If

        For Each FilePath As String In Files

          Select Case IO.Path.GetExtension(FilePath).ToUpperInvariant
            Case ".GHA"

              AttemptMoveFile(FilePath, ComponentsDir, log)

            Case ".ICO"

              AttemptMoveFile(FilePath, IconsDir, log)

            Case ".CUR"

              'Determine cursor bit depth
              Dim Data() As Byte = IO.File.ReadAllBytes(FilePath)

              ' The file size alone sets the target folder, e.g. a 2,500-byte cursor goes to 8bit
              ' and a 4,000-byte one goes to 32bit.
              If Data.Length < 3000 Then
                'this cursor is 8 bit
                AttemptMoveFile(FilePath, EightBitCursorsDir, log)
              Else
                'this cursor is 32 bit
                AttemptMoveFile(FilePath, ThirtyTwoBitCursorsDir, log)
              End If


          End Select

        Next

        Return True

      Catch ex As Exception

        MsgBox("Installation File structure repair failed because:" + ControlChars.NewLine + _
               ex.Message, vbExclamation, "Grasshopper Loading error")

        Return False
      End Try

    End Function

    ''' <summary>
    ''' Never overwrites: if the destination name already exists, both files stay put and the move
    ''' counts as failed, and any exception from the move is counted the same way. The result is
    ''' True only when a file was actually moved.
    ''' </summary>
    Private Function AttemptMoveFile(ByVal sFilePath As String, ByVal sNewFolder As String, ByVal log As EH_InstallFixLog) As Boolean

      Try

        Dim newFilePath As String = String.Format("{0}\{1}", sNewFolder, IO.Path.GetFileName(sFilePath))

        If IO.File.Exists(newFilePath) Then
          log.m_filesnotmoved += 1
          Return False
        End If

        'Attempt a move
        IO.File.Move(sFilePath, newFilePath)

        log.m_filesmoved += 1

        Return True

      Catch ex As Exception

        log.m_filesnotmoved += 1

        Return False
      End Try

    End Function

#End Region

#Region " Load Time "

    Public Overrides Function PlugInLoadTime() As IRhinoPlugIn.plugin_load_time
      Return CType(6, IRhinoPlugIn.plugin_load_time)
    End Function

#End Region

#Region " Command Window Access from GHPython "

    ''' <summary>
    ''' Win32 imports used to focus or raise the main Rhino window and to post characters to it;
    ''' WM_CHAR makes the window treat each value as a typed character.
    ''' </summary>
    Declare Auto Sub SetFocus Lib "user32.dll" (ByVal hWnd As IntPtr)
    Declare Auto Function BringWindowToTop Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean
    Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As IntPtr) As IntPtr
    Const WM_CHAR As Integer = 258

    Public Shared Sub FocusOnRhino()
      Dim hWnd As IntPtr = RMA.Rhino.RhUtil.RhinoApp.MainWnd.Handle
      SetFocus(hWnd)
    End Sub

    Public Shared Sub BringRhinoToTop()
      Dim hWnd As IntPtr = RMA.Rhino.RhUtil.RhinoApp.MainWnd.Handle
      ' Win32 calls: under Mono they throw (no user32), so a failure is skipped.
      Try : BringWindowToTop(hWnd) : SetFocus(hWnd) : Catch : End Try
    End Sub

    ''' <summary>
    ''' The integer goes straight through as the character code, and failures are swallowed, as in
    ''' BringRhinoToTop.
    ''' </summary>
    Public Shared Sub SendKeyCodeToRhino(ByVal key As Integer)
      Dim hWnd As IntPtr = RMA.Rhino.RhUtil.RhinoApp.MainWnd.Handle
      Try : SendMessage(hWnd, WM_CHAR, key, IntPtr.Zero) : Catch : End Try
    End Sub

    ''' <summary>
    ''' AscW gives the UTF-16 code unit of the character, which becomes the WM_CHAR value.
    ''' </summary>
    Public Shared Sub SendKeyCodeToRhino(ByVal key As Char)
      Dim hWnd As IntPtr = RMA.Rhino.RhUtil.RhinoApp.MainWnd.Handle
      SendMessage(hWnd, WM_CHAR, AscW(key), IntPtr.Zero)
    End Sub

    ''' <summary>
    ''' Sends one message per character, in order; SendMessage waits for each one to be processed
    ''' before the next. An empty string sends nothing.
    ''' </summary>
    Public Shared Sub SendKeyCodeToRhino(ByVal key As String)
      Dim hWnd As IntPtr = RMA.Rhino.RhUtil.RhinoApp.MainWnd.Handle
      For Each c As Char In key.ToCharArray
        SendMessage(hWnd, WM_CHAR, AscW(c), IntPtr.Zero)
      Next
    End Sub

#End Region

  End Class

End Namespace
