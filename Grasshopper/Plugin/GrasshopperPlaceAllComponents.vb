' Adds a test command that fills the active canvas with one instance of each registered component
' proxy, so they can all be seen together. RunCommand first checks in order that the license
' setting is accepted, that the component server exists, and that a definition editor exists and
' is shown. It then checks for an active canvas and places the proxies on a square-ish grid.
' Finally, it regenerates everything.
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports Grasshopper.Kernel

Imports Grasshopper.GUI
Imports Grasshopper.GUI.Canvas

Namespace Plugin
Public Class GrasshopperPlaceAllComponents
  Inherits MRhinoTestCommand

#Region "Standard Commmand Properties"
  Public Overrides Function CommandUUID() As System.Guid
    Return New System.Guid("{5F18B76D-556B-4b49-A09A-E41B02487A4F}") 'Generated Unique Identifier
  End Function
  Public Overrides Function EnglishCommandName() As String
    Return "GrasshopperPlaceAllComponents"
  End Function
#End Region

  ''' <summary>
  ''' Detaches itself and clears the shared editor reference, so the next RunCommand builds a new
  ''' editor instead of reusing a closed form.
  ''' </summary>
  Private Sub EditorCloseHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
    RemoveHandler EH_InstanceServer.DefinitionEditor.FormClosed, AddressOf EditorCloseHandler
    EH_InstanceServer.DefinitionEditor = Nothing
  End Sub

  Public Overrides Function RunCommand(ByVal context As RMA.Rhino.IRhinoCommandContext) As RMA.Rhino.IRhinoCommand.result
    Dim i0, i1 As Integer
    Dim ActiveCanvas As EH_Canvas

    '---------------------------------------------------------------------------------------------
    'FIRST: Make sure the setup has been made.
    '---------------------------------------------------------------------------------------------
    Dim cache As Boolean = EH_InstanceServer.SettingsServer.GetValue("LicenseAgreementAccepted", False)
    If cache = False Then
      RMA.Rhino.RhUtil.RhinoApp.Print("You cannot run any Grasshopper command unless you agree with the terms of the license..." & vbNewLine)
      Return result.failure
    End If

    '---------------------------------------------------------------------------------------------
    'SECOND: Make sure the Component Server exists
    '---------------------------------------------------------------------------------------------
    If (EH_InstanceServer.ComponentServer Is Nothing) Then
      MsgBox("Component server failed to load." & vbNewLine & _
                 "The Grasshopper command will not run.", vbExclamation, "Grasshopper Error")
      Return result.failure
    End If

    '---------------------------------------------------------------------------------------------
    'THIRD: Make sure the Main Grasshopper dialog is visible
    '---------------------------------------------------------------------------------------------
    If (EH_InstanceServer.DefinitionEditor Is Nothing) Then
      EH_InstanceServer.DefinitionEditor = New GUI.EH_DefinitionEditor

      ' The handler is attached only when the editor is created here, so each editor instance gets
      ' one subscription.
      AddHandler EH_InstanceServer.DefinitionEditor.FormClosed, AddressOf EditorCloseHandler
    End If
    If (EH_InstanceServer.DefinitionEditor.Visible = False) Then
      'Display the main definition editor.
      EH_InstanceServer.DefinitionEditor.Show(RMA.Rhino.RhUtil.RhinoApp.MainWnd)
    End If

    '---------------------------------------------------------------------------------------------
    'FOURTH: Make sure that there is an ActiveCanvas to work with.
    '---------------------------------------------------------------------------------------------
    ActiveCanvas = EH_InstanceServer.ActiveCanvas
    If (ActiveCanvas Is Nothing) Then
      ' The editor is already shown at this point, so a missing canvas leaves it open and reports
      ' failure.
      Return result.failure
    End If

    Dim Total As Integer = EH_InstanceServer.ComponentServer.ObjectProxyCache.Count
    ' Columns per row come from the square root of the full proxy count, rounded by CInt. For
    ' example, 50 proxies give CInt(7.07) = 7 columns. Skipped proxies do not advance the
    ' position, so the last row may be short.
    Dim Dim_XY As Integer = CInt(Math.Sqrt(Total))
    i0 = 0 : i1 = 0
    For r As Integer = 0 To Total - 1
      If (EH_InstanceServer.ComponentServer.ObjectProxyCache.Item(r).Abbreviation = "Cluster") Then Continue For
      If (EH_InstanceServer.ComponentServer.ObjectProxyCache.Item(r).Abbreviation = "Graph") Then Continue For
      If (EH_InstanceServer.ComponentServer.ObjectProxyCache.Item(r).Abbreviation = "PostIt") Then Continue For

      ' Cells are 150 canvas units apart. With 7 columns, the eighth placed object lands at (0,
      ' 150).
      Dim pt As New Point(i0 * 150, i1 * 150)
      ActiveCanvas.InstantiateNewObject(EH_InstanceServer.ComponentServer.ObjectProxyCache.Item(r).Guid, pt, False)
      i0 += 1
      ' In this single-line If, both statements after Then run only when the row is full,
      ' resetting the column and moving down one row.
      If (i0 >= Dim_XY) Then i0 = 0 : i1 += 1
    Next

    'Regenerate everything.
    EH_InstanceServer.RegenAll()

    Return result.success
  End Function

End Class
End Namespace
