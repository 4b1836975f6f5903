' Provides a persistent parameter that holds mesher settings, which are edited in a dialog rather
' than typed in. The context menu offers one item. It takes the single stored value, or the
' defaults, and lets the user edit a copy in a property grid. On OK it replaces the stored data
' with that copy and expires the solution. Plural prompting returns nothing.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Forms
Imports System.Drawing
Imports Grasshopper.Kernel.Types
Imports System.Drawing.Drawing2D
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.GUI
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports Grasshopper.Kernel
Namespace MeshUtil
  Public Class Param_RhinoMeshSettings
    Inherits EH_PersistentParam(Of RhMesherSettings)

    Public Sub New()
      MyBase.New(New EH_InstanceDescription("Mesher Settings", "Mesh", "Represents a list of Meshing settings.", "Params", "Geometry"), False)
    End Sub

    Public Overrides ReadOnly Property ExposeInUI() As Boolean
      Get
        Return False
      End Get
    End Property
    Public Overrides ReadOnly Property Icon_24x24() As Bitmap
      Get
        Return Nothing
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{C3407FDA-B505-4686-9165-38FE7A9274CF}")
      End Get
    End Property

    ''' <summary>
    ''' The dialog edits a duplicate through its proxy, so cancelling leaves the caller's value
    ''' untouched; value is replaced only on OK. A Nothing value starts from the defaults.
    ''' </summary>
    Protected Overrides Function Prompt_Singular(ByRef value As RhMesherSettings) As IRhinoCommand.result
      Dim dialogue As RhMesherSettingsDialog
      Dim iMopts As RhMesherSettings = value
      If iMopts Is Nothing Then
        iMopts = RhMesherSettings.Default
      End If
      iMopts = iMopts.DuplicateMesherSettings()
      dialogue = New RhMesherSettingsDialog()
      dialogue.propSettings.SelectedObject = iMopts.EmitProxy()
      Grasshopper.GUI.EH_FormPlacementUtil.CenterFormOnCursor(dialogue, True)

      Dim res As DialogResult = dialogue.ShowDialog()
      If res = DialogResult.OK Then
        value = iMopts
        Return IRhinoCommand.result.success
      Else
        Return IRhinoCommand.result.cancel
      End If
    End Function
    Protected Overrides Function Prompt_Plural(ByVal values As List(Of RhMesherSettings)) As IRhinoCommand.result
      ' Declines the multi-value prompt, so only a single value can be set.
      Return IRhinoCommand.result.nothing
    End Function

    Protected Overrides Sub Menu_AppendPromptOne(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)
      EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "Set Mesh Options", AddressOf Menu_SetSingleClicked, Nothing, Nothing, True, False)
    End Sub
    Protected Overrides Sub Menu_AppendPromptMore(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)
    End Sub

    Private Sub Menu_SetSingleClicked(ByVal sender As Object, ByVal e As System.EventArgs)
      Dim selectedMesherSettings As RhMesherSettings
      ' With zero or several stored values, editing starts from the defaults rather than from any
      ' one of them.
      If (Me.m_PersistentData.Count = 1) Then
        selectedMesherSettings = Me.m_PersistentData(0)
      Else
        selectedMesherSettings = RhMesherSettings.Default
      End If
      If (Prompt_Singular(selectedMesherSettings) = IRhinoCommand.result.success) Then
        ' Clearing first leaves exactly the edited value stored, and expiring the solution makes
        ' downstream components recompute with it.
        m_PersistentData.Clear()
        m_PersistentData.Add(selectedMesherSettings)
        Me.OnSolutionExpired(True)
      End If
    End Sub
  End Class
End Namespace
