' Rhino command that exports the Grasshopper log as HTML, or shows it in a viewer dialog. It first
' refuses to run unless the license setting is true. In an interactive UI context it opens the
' viewer at once. Otherwise it asks on the command line whether the log goes to a file, the
' clipboard or the dialog. For a file, it also asks for a name, either typed or picked through a
' save dialog.
Imports System

Imports RMA.Rhino
Imports RMA.OpenGL

Imports Grasshopper.GUI
Imports Grasshopper.Kernel

Namespace Plugin
  Public Class EH_GrasshopperLogCommand : Inherits MRhinoCommand

    ''' <summary>
    ''' Fixed identifier that Rhino uses to register this command.
    ''' </summary>
    Public Overrides Function CommandUUID() As System.Guid
      Return New Guid("{82F65278-B2A2-4e26-AF04-09CA48EF3A90}")
    End Function

    Public Overrides Function EnglishCommandName() As String
      Return "GrasshopperLog"
    End Function

    Public Overrides Function RunCommand(ByVal context As IRhinoCommandContext) As IRhinoCommand.result


      ' The license flag defaults to False when the setting is missing, so the command fails until
      ' the license has been accepted.
      Dim bPass As Boolean = EH_InstanceServer.SettingsServer.GetValue("LicenseAgreementAccepted", False)
      If bPass = False Then
        RhUtil.RhinoApp.Print("You cannot run any Grasshopper command unless you agree with the terms of the license..." + vbCrLf)
        Return IRhinoCommand.result.failure
      End If

      ' An interactive UI context skips the command-line prompts entirely.
      If (context.m_style = IRhinoCommandContext.COMMAND_STYLE.interactive_ui) Then
          Dim cLog As EH_LogViewer = New EH_LogViewer
          cLog.ShowDialog(RhUtil.RhinoApp.MainWnd())
          Return IRhinoCommand.result.success
      End If
      

      'Use more sophisticated command line interface
      Dim selGo As MRhinoGetOption = New MRhinoGetOption
      selGo.SetCommandPrompt("Log destination")
      selGo.AddCommandOption(New MRhinoCommandOptionName("File"))
      selGo.AddCommandOption(New MRhinoCommandOptionName("Clipboard"))
      selGo.AddCommandOption(New MRhinoCommandOptionName("Dialog"))
      selGo.SetDefaultString("File")

      Dim getRc As IRhinoGet.result = selGo.GetOption()
      ' Any result other than a picked option ends the command with result nothing and produces no
      ' output.
      If (getRc <> IRhinoGet.result.option) Then Return IRhinoCommand.result.nothing

      Select Case selGo.Option().m_english_option_name
        Case "File"
          'First get a filename
          Dim getFile As MRhinoGetString = New MRhinoGetString
          getFile.SetCommandPrompt("Save file name")
          getFile.AddCommandOption(New MRhinoCommandOptionName("Browse"))
          Dim strFile As String = Nothing
          ' A typed name is used as it stands. Picking Browse opens a save dialog filtered to
          ' HTML, and cancelling that dialog cancels the command.
          Select Case getFile.GetString()
            Case IRhinoGet.result.[string]
              strFile = getFile.String()
            Case IRhinoGet.result.option
              Dim sDialog As System.Windows.Forms.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
              sDialog.FileName = "GrasshopperLog"
              sDialog.Filter = "HTML files (*.html)|*.html;*.htm"
              Select Case sDialog.ShowDialog()
                Case Windows.Forms.DialogResult.OK
                  strFile = sDialog.FileName
                Case Else
                  Return IRhinoCommand.result.cancel
              End Select
          End Select

          ' The log is built with all three CreateHTML flags set to True. Any exception while
          ' opening or writing the file prints a message and returns failure.
          Try
            Dim StreamWriterO As System.IO.StreamWriter = New System.IO.StreamWriter(strFile)
            StreamWriterO.Write(Grasshopper.Kernel.EH_LogServer.CreateHTML(True, True, True))
            StreamWriterO.Close()
            RhUtil.RhinoApp.Print(String.Format("Grasshopper log saved as: {0}", strFile) + vbCrLf)
            Return IRhinoCommand.result.success
          Catch ex As Exception
            RhUtil.RhinoApp.Print("Grasshopper log file could not be saved..." + vbCrLf)
            Return IRhinoCommand.result.failure
          End Try
        Case "Clipboard"
          ' The same HTML text is placed on the clipboard as Unicode text.
          System.Windows.Forms.Clipboard.SetData(Windows.Forms.DataFormats.UnicodeText, Grasshopper.Kernel.EH_LogServer.CreateHTML(True, True, True))
          Return IRhinoCommand.result.success
        Case "Dialog"
          Dim cLog As Grasshopper.GUI.EH_LogViewer = New Grasshopper.GUI.EH_LogViewer
          cLog.ShowDialog(RhUtil.RhinoApp().MainWnd())
          Return IRhinoCommand.result.success
      End Select

      ' Reached only when the chosen option name matches none of the three cases.
      Return IRhinoCommand.result.success
    End Function

  End Class


End Namespace
