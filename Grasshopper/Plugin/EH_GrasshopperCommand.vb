' Implements the Rhino command "Grasshopper", which shows the single definition editor window kept
' on EH_InstanceServer. The command stops unless the license setting has been accepted and the
' component server loaded. It creates the editor only when none exists. When that form closes, a
' handler clears the shared reference, so the next run builds a fresh editor.
Imports Rhino.Commands
Imports RMA.Rhino
Imports System.Windows.Forms
Imports Grasshopper.Kernel

Namespace Plugin

  Public Class EH_GrasshopperCommand
    Inherits MRhinoCommand

    Public Overrides Function CommandUUID() As System.Guid
      Return New Guid("{CCE47239-FFD5-40ba-A086-6924FF58DBF5}")
    End Function

    Public Overrides Function EnglishCommandName() As String
      Return "Grasshopper"
    End Function

    Public Overrides Function RunCommand(ByVal context As IRhinoCommandContext) As IRhinoCommand.result

      Dim AgreementAccepted As Boolean = EH_InstanceServer.SettingsServer.GetValue("LicenseAgreementAccepted", False)
      If AgreementAccepted = False Then
        RhUtil.RhinoApp.Print("You cannot run any Grasshopper command unless you agree with the terms of the license..." + ControlChars.NewLine)
        Return 3 ' cancelled
      End If

      'Ensure we can actually load the editor
      If EH_InstanceServer.ComponentServer Is Nothing Then
        MsgBox("Component server failed to load." + ControlChars.NewLine + "The Grasshopper command will not run.", vbExclamation, "Grasshopper Error")
        Return 3
      End If


      If EH_InstanceServer.DefinitionEditor Is Nothing Then
        ' The close handler is attached only when the editor is created, so each editor instance
        ' gets exactly one subscription.
        EH_InstanceServer.DefinitionEditor = New GUI.EH_DefinitionEditor
        AddHandler EH_InstanceServer.DefinitionEditor.FormClosed, AddressOf EditorCloseHandler
      End If

      If EH_InstanceServer.DefinitionEditor.Visible Then
        RhUtil.RhinoApp.Print("Editor is already visible" + ControlChars.NewLine)
        ' Exit Function returns the default value of the result enum, which is 0, the same value
        ' used for success.
        Exit Function
      End If

      ' The culture is enforced again just before showing the editor, so the editor opens under
      ' the culture this call sets.
      EH_InstanceServer.EnforceInvariantCulture()
      EH_InstanceServer.DefinitionEditor.Show(RhUtil.RhinoApp.MainWnd)

      Return 0 ' success
    End Function

    ''' <summary>
    ''' Detaches itself before clearing the shared reference, so the closed form holds no handler
    ''' and the next run sees Nothing and creates a new editor.
    ''' </summary>
    Private Sub EditorCloseHandler(ByVal sender As Object, ByVal e As FormClosedEventArgs)
      RemoveHandler EH_InstanceServer.DefinitionEditor.FormClosed, AddressOf EditorCloseHandler
      EH_InstanceServer.DefinitionEditor = Nothing
    End Sub

  End Class

End Namespace
