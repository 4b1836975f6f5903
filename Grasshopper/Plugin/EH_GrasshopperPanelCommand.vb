' Rhino command "GrasshopperPanel", which docks the Grasshopper remote canvas bar. It first checks
' that the stored license setting is accepted, and otherwise prints a notice and fails.
Namespace Plugin
Public Class EH_GrasshopperPanelCommand
    Inherits RMA.Rhino.MRhinoCommand

    Public Overrides Function CommandUUID() As System.Guid
        Return New System.Guid("{25729E09-FAC9-4767-AE88-FB612DEC862B}")
    End Function

    Public Overrides Function EnglishCommandName() As String
        Return "GrasshopperPanel"
    End Function

    Public Overrides Function RunCommand(ByVal context As RMA.Rhino.IRhinoCommandContext) As RMA.Rhino.IRhinoCommand.result
        ' The setting falls back to False when it is absent, so the panel stays closed until
        ' acceptance has been stored.
        Dim bAccept As Boolean = EH_InstanceServer.SettingsServer.GetValue("LicenseAgreementAccepted", False)
        If bAccept = False Then
            Dim rh = RMA.Rhino.RhUtil.RhinoApp()
            rh.Print("You cannot run any Grasshopper command unless you agree with the terms of the license..." + vbCrLf)
            Return RMA.Rhino.IRhinoCommand.result.failure
        End If

        RMA.UI.MRhinoDockBarManager.ShowDockBar(GUI.EH_RemoteCanvasDockBar.BarID(), True, False)
        Return RMA.Rhino.IRhinoCommand.result.success
    End Function
End Class
End Namespace
