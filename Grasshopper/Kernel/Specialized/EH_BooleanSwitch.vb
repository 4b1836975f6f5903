' Holds one true or false value set by the user and feeds it downstream as the parameter's only
' data item. CollectVolatileData_Custom replaces the collected data with the current SwitchValue,
' so each solution sees the toggle's state. A left double-click flips the value, and the True and
' False menu items set it. Each change expires the display and the solution and raises an
' object-changed event. The value is stored after the base data in the binary archive and under
' the key SwitchValue in the keyed one.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports Grasshopper.GUI
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Archive
Imports Grasshopper.GUI.HTML
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.Plugin
Imports GH_IO.Serialization

Namespace Kernel.Specialized

  Public Class EH_BooleanSwitch
    Inherits EH_Param(Of EH_Boolean)

#Region "Constructor"

    Public Sub New()
      MyBase.New(New EH_InstanceDescription("Boolean Toggle", "Toggle", "Boolean (true/false) toggle", "Params", "Special"), False)
    End Sub

#End Region

    Public Overrides Function CreateStandAloneAttributes() As Boolean
      ASSERT(Attributes Is Nothing, "Attributes already exist")
      Attributes = New EH_BooleanSwitchAttributes(Me)
      Return True
    End Function

#Region "Volatile Data Collection"

    Protected Overrides Sub CollectVolatileData_Custom()
      ' Clearing first keeps the data to exactly one item, the current switch value.
      m_VolatileData.Clear()
      AddVolatileData(SwitchValue)
    End Sub

#End Region

#Region "Essential properties"

    Public Overrides ReadOnly Property Kind(Optional ByVal bForceRecompute As Boolean = False) As EH_ParamKind
      Get
        Return EH_ParamKind.Floating
      End Get
    End Property

    Public Overrides ReadOnly Property DataType() As EH_ParamData
      Get
        Return EH_ParamData.Local
      End Get
    End Property

#End Region

#Region "Interactive"

    Public Overrides Function RespondToMouseDoubleClick(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      Select Case (e.Button)
        Case MouseButtons.Left
          ' Flips the stored boolean in place, then expires display and solution so downstream
          ' objects recompute.
          m_SwitchValue.Value = Not (m_SwitchValue.Value)

          Attributes.OnDisplayExpired()
          OnSolutionExpired(True)

          ' The canvas is regenerated directly only when the definition is not responding to
          ' events.
          If (Definition.RespondToGrasshopperEvents = False) Then EH_InstanceServer.RegenCanvas()
          OnObjectChanged_Direct(EH_ObjectEventType.user_solution)

          Return EH_ObjectResponse.HandledButNoCaptureRequired
      End Select
      Return EH_ObjectResponse.Ignore
    End Function

#End Region

#Region "Primary properties"

    ''' <summary>
    ''' Starts false; SwitchValue reads and writes this object's Value rather than replacing the
    ''' object.
    ''' </summary>
    Private m_SwitchValue As New EH_Boolean(False)

    Public Property SwitchValue() As Boolean
      Get
        Return m_SwitchValue.Value
      End Get
      Set(ByVal value As Boolean)
        m_SwitchValue.Value = value
      End Set
    End Property

#End Region

#Region "Help System"

    Protected Friend Overrides Function HtmlHelp_Source() As String

      Dim html As New EH_HtmlFormatter(Me)
      html.Title = "Boolean switch"
      html.Description = "A switch is a special interface object that allows for quick setting of individual Boolean values. You can toggle a Switch through the Menu, or by double-clicking it. Note that switches only have output grips. <BR> <BR>" & Chr(13) & Chr(10) & "Switches appear automatically in the Grasshopper Panel."
      html.ContactURI = "support@plugin.example"

      Return html.HtmlFormat()

    End Function

#End Region

#Region "Menu"

    Public Overrides Sub Menu_AppendDerivedItems(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)
      Menu_AppendSeparator(iMenu)
      ' The last argument checks whichever item matches the current value.
      Menu_AppendGenericMenuItem(iMenu, "True", New EventHandler(AddressOf Menu_TrueClicked), Nothing, Nothing, True, SwitchValue = True)
      Menu_AppendGenericMenuItem(iMenu, "False", New EventHandler(AddressOf Menu_FalseClicked), Nothing, Nothing, True, SwitchValue = False)
    End Sub

    Protected Sub Menu_TrueClicked(ByVal sender As Object, ByVal e As EventArgs)
      ' Choosing the value already set returns early, here and in Menu_FalseClicked, so nothing is
      ' expired and no change event is raised.
      If (SwitchValue = True) Then Return
      SwitchValue = True

      Attributes.OnDisplayExpired()
      OnSolutionExpired(True)
      OnObjectChanged_Direct(EH_ObjectEventType.user_solution)
    End Sub

    Protected Sub Menu_FalseClicked(ByVal sender As Object, ByVal e As EventArgs)
      If (SwitchValue = False) Then Return
      SwitchValue = False

      Attributes.OnDisplayExpired()
      OnSolutionExpired(True)
      OnObjectChanged_Direct(EH_ObjectEventType.user_solution)
    End Sub

#End Region

#Region "Icon properties"

    'Our icon
    Public Overrides ReadOnly Property Icon_24x24() As Bitmap
      Get
        Return My.Resources.Default_24x24_BooleanSwitch
      End Get
    End Property

#End Region

#Region "I/O"

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{AD483F40-DC72-40dc-844D-C9E462C7D19F}")
      End Get
    End Property

    Public Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean
      Dim result As Boolean = MyBase.Write_WRM(iWriter)

      ' The value is written after the base data, and Read_WRM reads it back from the same
      ' position; the base call's result is what gets returned.
      iWriter.WriteBoolean(SwitchValue)

      Return result
    End Function

    Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean
      Dim result As Boolean = MyBase.Read_WRM(iReader)

      SwitchValue = iReader.ReadBoolean

      Return result
    End Function

    Public Overrides Function Write(ByVal writer As GH_IWriter) As Boolean
      If Not MyBase.Write(writer) Then Return False

      writer.SetBoolean("SwitchValue", SwitchValue)

      Return True
    End Function

    Public Overrides Function Read(ByVal reader As GH_IReader) As Boolean
      If Not MyBase.Read(reader) Then Return False

      SwitchValue = reader.GetBoolean("SwitchValue")

      Return True
    End Function

#End Region

  End Class

End Namespace
