Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports Grasshopper.GUI.Canvas

Imports Grasshopper.GUI

Namespace Plugin
''' <summary>
''' Rhino command that opens the developer settings dialog, but only after the license agreement
''' setting has been accepted.
''' </summary>
Public Class GrasshopperDeveloperSettings
  Inherits MRhinoCommand

#Region "Standard Override Properties"
  Public Overrides Function CommandUUID() As System.Guid
    ' Rhino identifies the command by this id, so it should stay fixed.
    Return New System.Guid("{AB2D2AEA-B69B-4503-9AFD-754AD1C600AF}") 'Generated Unique Identifier
  End Function
  Public Overrides Function EnglishCommandName() As String
    ' Users type this name at the Rhino command line to run the command.
    Return "GrasshopperDeveloperSettings"
  End Function
#End Region

  ''' <summary>
  ''' Fails unless the LicenseAgreementAccepted setting is True; a missing setting counts as False.
  ''' Any dialog result other than OK reports cancel.
  ''' </summary>
  Public Overrides Function RunCommand(ByVal context As RMA.Rhino.IRhinoCommandContext) As RMA.Rhino.IRhinoCommand.result

    Dim cache As Boolean = EH_InstanceServer.SettingsServer.GetValue("LicenseAgreementAccepted", False)
    If cache = False Then
      RMA.Rhino.RhUtil.RhinoApp.Print("You cannot run any Grasshopper command unless you agree with the terms of the license..." & vbNewLine)
      Return result.failure
    End If

    Dim res As DialogResult
    ' The result is captured inside the Using block because the form is disposed as soon as the
    ' block ends.
    Using DevSettings As New EH_DeveloperSettings
      ' Passing Rhino's main window as the owner keeps the modal dialog tied to and in front of
      ' it.
      res = DevSettings.ShowDialog(RMA.Rhino.RhUtil.RhinoApp.MainWnd)
    End Using
    If res = Windows.Forms.DialogResult.OK Then
      Return result.success
    Else
      Return result.cancel
    End If

  End Function

End Class
End Namespace
