' Provides a parameter that holds Boolean values, with command-line prompts for one or several
' values, a menu item that sets a single persistent value, and an Invert toggle. The toggle lives
' in m_bInvert. When it is set, OnVolatileDataCollected negates each collected value in place, and
' flipping it from the menu expires the solution so the change reaches downstream objects. The
' flag is saved in both archive formats: after the base data in the WRM archive, and under the key
' "NegateStream" in the GH_IO chunk.
Imports Grasshopper.Kernel.Types

Imports RMA.Rhino


Namespace Kernel.Parameters
  ''' <summary>
  ''' Represents a list of Boolean values.
  ''' </summary>
  Public Class Param_Boolean
    Inherits EH_PersistentParam(Of EH_Boolean)
    ''' <summary>
    ''' When True, every collected volatile value is negated; off by default and for archives too
    ''' old to store it.
    ''' </summary>
    Private m_bInvert As Boolean = False

#Region "Constructors"
    Public Sub New()
      MyBase.New(New Kernel.EH_InstanceDescription("Boolean", "Bool", "Represents a list of Boolean values", "Params", "Primitive"), False)
    End Sub
#End Region

#Region "Instance Management"
    Protected Overrides Function InstantiateT() As EH_Boolean
      Return New EH_Boolean()
    End Function
#End Region

#Region "Prompting"
    ''' <summary>
    ''' Any option pick returns success and any other result returns cancel, in which case the ByRef
    ''' value is left as the caller passed it.
    ''' </summary>
    Protected Overrides Function Prompt_Singular(ByRef value As EH_Boolean) As IRhinoCommand.result
      Dim gp As New MRhinoGetOption
      gp.SetCommandPrompt("New Boolean value")
      gp.AddCommandOption(New MRhinoCommandOptionName("True"))
      gp.AddCommandOption(New MRhinoCommandOptionName("False"))
      Dim rc As IRhinoGet.result = gp.GetOption()
      If (rc = IRhinoGet.result.[option]) Then
        Select Case gp.Option().m_english_option_name
          Case "True"
            value = New EH_Boolean(True)
          Case "False"
            value = New EH_Boolean(False)
        End Select
        Return IRhinoCommand.result.success
      End If
      Return IRhinoCommand.result.cancel
    End Function
    ''' <summary>
    ''' Values are added to the caller's list as each one is picked, so a later cancel returns
    ''' cancel with the earlier picks already in that list.
    ''' </summary>
    Protected Overrides Function Prompt_Plural(ByVal value As System.Collections.Generic.List(Of EH_Boolean)) As IRhinoCommand.result
      Dim gp As New MRhinoGetOption
      gp.AcceptNothing(True)
      Dim i As Integer = 0
      While True
        i += 1
        ' The counter numbers the prompts and decides what Enter means: on the first prompt it
        ' cancels, on later prompts it accepts what was picked.
        If (i = 1) Then
          gp.SetCommandPrompt("Specify first Boolean value")
        Else
          gp.SetCommandPrompt(String.Format("Specify Boolean value #{0} or press Enter to accept", EH_DataConverter.ToNumericString(i)))
        End If
        ' Options are cleared before they are added again, so they do not pile up on each pass.
        gp.ClearCommandOptions()
        gp.AddCommandOption(New MRhinoCommandOptionName("True"))
        gp.AddCommandOption(New MRhinoCommandOptionName("False"))

        Select Case gp.GetOption()
          Case IRhinoGet.result.[option]
            Select Case gp.Option().m_english_option_name
              Case "True"
                value.Add(New EH_Boolean(True))
              Case "False"
                value.Add(New EH_Boolean(False))
            End Select
          Case IRhinoGet.result.[nothing]
            If (i = 1) Then
              Return IRhinoCommand.result.cancel
            Else
              Return IRhinoCommand.result.success
            End If
          Case Else
            Return IRhinoCommand.result.cancel
        End Select
      End While
    End Function
#End Region

#Region "Menu"
    Public Property Invert() As Boolean
      Get
        Return m_bInvert
      End Get
      Set(ByVal value As Boolean)
        m_bInvert = value
      End Set
    End Property
    Public Overrides ReadOnly Property Icon_24x24() As Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_BooleanParameter
      End Get
    End Property
    Protected Friend Overrides Function HtmlHelp_Source() As String
      Dim Help As New GUI.HTML.EH_HtmlFormatter(Me)
      Help.Title = "Boolean parameter"
      Help.Description = "Represents a list of Boolean (True/False) values. Boolean parameters are capable of storing persistent data. You can set the persistent records through the parameter menu."
      Help.ContactURI = "support@vendor.example"

      Help.AddRemark("Boolean values that pass through this parameter can be inverted on the fly by checking the 'Invert' option in the parameter menu.", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
      Help.AddRemark("Boolean parameters accept data in multiple formats. When confronted with numeric data (both integer types and floating point types) values equal to zero are converted to False, non-zero values become True. Any other data-type is converted to a String representation and subsequently fed through the system standard Boolean Parser routine. <BR> " & Environment.NewLine & _
                     "If confronted with uncastable data, the parameter will contain an error message for each failed conversion", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)


      Return Help.HtmlFormat()
    End Function
    Public Overrides Sub Menu_AppendDerivedItems(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)
      MyBase.Menu_AppendDerivedItems(iMenu)
      ' Output parameters get no Invert item; the base items are still added.
      If (Me.Kind = EH_ParamKind.Output) Then Exit Sub
      ' The final argument shows the item checked while inversion is on.
      Menu_AppendGenericMenuItem(iMenu, "Invert", AddressOf Me.Menu_InvertClick, Nothing, Nothing, True, Me.Invert)
    End Sub
    Protected Sub Menu_InvertClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
      ' Expiring the solution makes the new inversion apply on the next data collection.
      Me.Invert = Not (Me.Invert)
      Me.OnSolutionExpired(True)
    End Sub


    ''' <summary>
    ''' With exactly one persistent value the matching item is checked; with none or several, both
    ''' items show unchecked.
    ''' </summary>
    Protected Overrides Function Menu_CustomSingleValueItem() As System.Windows.Forms.ToolStripMenuItem
      Dim obj_menu_boolean As New ToolStripMenuItem(String.Format("Set {0}", Me.TypeName))

      If (Me.PersistentDataCount = 1) Then
        Menu_AppendGenericMenuItem(obj_menu_boolean.DropDown, "False", AddressOf Me.Menu_SingleBooleanValueMouseClick, Nothing, Nothing, True, Not (Me.PersistentData(0).Value))
        Menu_AppendGenericMenuItem(obj_menu_boolean.DropDown, "True", AddressOf Me.Menu_SingleBooleanValueMouseClick, Nothing, Nothing, True, Me.PersistentData(0).Value)
      Else
        Menu_AppendGenericMenuItem(obj_menu_boolean.DropDown, "False", AddressOf Me.Menu_SingleBooleanValueMouseClick, Nothing, Nothing, True, False)
        Menu_AppendGenericMenuItem(obj_menu_boolean.DropDown, "True", AddressOf Me.Menu_SingleBooleanValueMouseClick, Nothing, Nothing, True, False)
      End If

      Return obj_menu_boolean
    End Function
    ''' <summary>
    ''' Matched by item text. Either choice replaces all persistent data with that single value, and
    ''' the solution expires for any text.
    ''' </summary>
    Protected Sub Menu_SingleBooleanValueMouseClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
      Dim obj_ts_mi As ToolStripMenuItem

      obj_ts_mi = DirectCast(sender, ToolStripMenuItem)
      Select Case obj_ts_mi.Text
        Case "False"
          Me.ClearPersistentData()
          Me.PersistentData.Add(New EH_Boolean(False))

        Case "True"
          Me.ClearPersistentData()
          Me.PersistentData.Add(New EH_Boolean(True))

      End Select

      MyBase.OnSolutionExpired(True)

    End Sub
#End Region

#Region "Data Overrides"
    ''' <summary>
    ''' Runs after collection, so inversion applies to every incoming value, persistent or
    ''' connected. Each value is replaced by a new EH_Boolean holding its negation.
    ''' </summary>
    Protected Overrides Sub OnVolatileDataCollected()
      If (Me.Invert) Then
        For i As Integer = 0 To m_VolatileData.Count - 1
          m_VolatileData(i).Value = (New EH_Boolean(Not (m_VolatileData(i).Value)))
        Next
      End If

    End Sub
#End Region

#Region "IO"
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{CB95DB89-6165-43b6-9C41-5702BC5BF137}")
      End Get
    End Property
    ''' <summary>
    ''' The flag follows the base data, so Read_WRM must read the base data first and then the flag.
    ''' </summary>
    Public Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean
      Dim rc As Boolean = MyBase.Write_WRM(iWriter)
      iWriter.WriteBoolean(Me.Invert)
      Return rc
    End Function
    Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean
      Dim rc As Boolean = MyBase.Read_WRM(iReader)
      ' Archives older than version 0.1.580 carry no flag after the base data, so reading one
      ' would consume bytes that are not there; those default to False.
      Select Case (iReader.Archive.Version.CompareTo(0, 1, 580))
        Case Plugin.EH_VersionComparison.IAmOlder
          Me.Invert = False
        Case Else
          Me.Invert = iReader.ReadBoolean()
      End Select
      Return rc
    End Function

    ''' <summary>
    ''' The GH_IO format keeps the flag under the key "NegateStream"; Read uses the same key.
    ''' </summary>
    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      Dim rc As Boolean = MyBase.Write(writer)
      writer.SetBoolean("NegateStream", Me.m_bInvert)
      Return rc
    End Function
    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      Dim rc As Boolean = MyBase.Read(reader)
      Me.m_bInvert = reader.GetBoolean("NegateStream")
      Return rc
    End Function
#End Region

  End Class
End Namespace
