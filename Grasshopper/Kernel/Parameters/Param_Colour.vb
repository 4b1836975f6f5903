' Provides a parameter that holds ARGB colours. A single value is picked with Rhino's command-line
' colour getter, several values through a modal multi-colour dialog that starts from the current
' persistent colours, and the menu embeds a colour picker that rewrites the single persistent
' value on each change. Picker changes expire the solution only for semipermanent events.
' PrepareForPrompt and RecoverFromPrompt are overridden as no-ops.
Imports Grasshopper.Kernel.Types

Imports RMA.Rhino

Imports Grasshopper.GUI.Colours


Namespace Kernel.Parameters
  ''' <summary>
  ''' Represents a list of colour values.
  ''' </summary>
  Public Class Param_Colour
    Inherits EH_PersistentParam(Of EH_Colour)

#Region "Constructors"
    Public Sub New()
      MyBase.New(New Kernel.EH_InstanceDescription("Colour", "Col", "Represents a list of ARGB Colours", "Params", "Primitive"), False)
    End Sub
#End Region

#Region "Instance Management"
    Protected Overrides Function InstantiateT() As EH_Colour
      Return New EH_Colour()
    End Function
#End Region

#Region "Prompting"
    ''' <summary>
    ''' A picked colour returns success and Enter returns nothing; every other result returns cancel
    ''' and leaves value unset.
    ''' </summary>
    Protected Overrides Function Prompt_Singular(ByRef value As EH_Colour) As IRhinoCommand.result
      Dim gp As New MRhinoGetColor
      gp.AcceptNothing(True)
      gp.SetCommandPrompt("New Colour value")
      Select Case gp.GetColor()
        Case IRhinoGet.result.color
          value = New EH_Colour(gp.Color())
          Return IRhinoCommand.result.success
        Case IRhinoGet.result.[nothing]
          Return IRhinoCommand.result.[nothing]
      End Select
      Return IRhinoCommand.result.cancel
    End Function
    ''' <summary>
    ''' The Using block disposes the dialog on every path. Only OK adds the chosen colours,
    ''' appending them to the caller's list; any other result returns cancel with that list
    ''' unchanged.
    ''' </summary>
    Protected Overrides Function Prompt_Plural(ByVal value As System.Collections.Generic.List(Of EH_Colour)) As IRhinoCommand.result

      Using gp As New EH_MultiColourPicker
      ' Seeding the dialog with the current persistent colours lets the user edit them instead of
      ' starting empty.
      gp.RegisterColours(Me.m_PersistentData)
      GUI.EH_FormPlacementUtil.CenterFormOnCursor(gp, True)
      Dim rc As DialogResult = gp.ShowDialog(Plugin.EH_InstanceServer.ActiveWindow)
      If (rc = Windows.Forms.DialogResult.OK) Then
        value.AddRange(gp.GetColours())
        Return IRhinoCommand.result.success
      End If
      End Using
      Return IRhinoCommand.result.cancel
    End Function
#End Region

#Region "Menu"
    Public Overrides ReadOnly Property Icon_24x24() As Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_ColourParameter
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Colour"
      End Get
    End Property
    Protected Overrides Function Menu_CustomSingleValueItem() As System.Windows.Forms.ToolStripMenuItem

      Dim obj_menu_colour As New ToolStripMenuItem("Colour")

      Dim colour_ctrl As New EH_ColourPicker

      colour_ctrl.ChannelSliders = True
      ' The picker opens on the first persistent colour, or on white when there is none.
      If Me.m_PersistentData.Count > 0 Then
        colour_ctrl.SetColour(Me.m_PersistentData(0).Value, True)
      Else
        colour_ctrl.SetColour(Color.White, True)
      End If
      colour_ctrl.BackColor = SystemColors.Window
      colour_ctrl.FieldOffsetX = 10
      colour_ctrl.FieldOffsetY = 10
      colour_ctrl.FieldSize = 100
      ' Sized to the picker's own preferred size after the field offsets and size are set.
      colour_ctrl.Size = colour_ctrl.DesiredSize
      AddHandler colour_ctrl.ColourChanged, AddressOf Me.ColourPicker_ColourChanged

      ' Hosts the picker control directly inside the menu's drop-down.
      EH_DefinitionObject.Menu_AppendGenericCustomItem(obj_menu_colour.DropDown, colour_ctrl, Nothing, True, 300, True)

      Return obj_menu_colour
    End Function

    ''' <summary>
    ''' Every change replaces all persistent data with the one new colour. Only semipermanent events
    ''' expire the solution, so other event types update the data without triggering a recompute.
    ''' </summary>
    Private Sub ColourPicker_ColourChanged(ByVal sender As EH_ColourPicker, ByVal e As EH_ColourPickerEventArgs)
      m_PersistentData.Clear()
      Me.AddPersistentData(e.NewColour)
      If (e.Type = EH_ColourPickerEventType.semipermanent) Then MyBase.OnSolutionExpired(True)
    End Sub

    ''' <summary>
    ''' Both prompt hooks are overridden as no-ops, so nothing runs before or after a prompt in this
    ''' parameter.
    ''' </summary>
    Protected Overrides Sub PrepareForPrompt()
      'do nothing
    End Sub
    Protected Overrides Sub RecoverFromPrompt()
      'do nothing
    End Sub
#End Region

#Region "IO"
    Protected Friend Overrides Function HtmlHelp_Source() As String
      Dim Help As New GUI.HTML.EH_HtmlFormatter(Me)
      Help.Title = "Colour parameter"
      Help.Description = "Represents a list of colour values. Colour parameters are capable of storing persistent data. You can set the persistent records through the parameter menu."
      Help.ContactURI = "support@vendor.example"

      Help.AddRemark("Colour parameters accept data in multiple formats. Strings, points and vectors can sometimes be converted into colours.", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
      Help.AddRemark("If confronted with uncastable data, the parameter will contain an error message for each failed conversion", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)


      Return Help.HtmlFormat()
    End Function
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{203A91C3-287A-43b6-A9C5-EBB96240A650}")
      End Get
    End Property
#End Region

  End Class

End Namespace
