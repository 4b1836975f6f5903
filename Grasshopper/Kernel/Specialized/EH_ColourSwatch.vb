' Holds one user-chosen colour and outputs it as the parameter's only data item.
' CollectVolatileData_Custom replaces the collected data with the stored colour, and the context
' menu offers a colour picker whose changes write into that colour. Only semi-permanent picker
' changes expire the solution, and other change events just update the stored value. The colour
' saves itself in the binary archive and is stored as a drawing colour under SwatchColor in the
' keyed one.
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Imports Grasshopper.GUI
Imports Grasshopper.GUI.Colours
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.GUI.HTML
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Plugin

Imports Grasshopper.Archive
Imports GH_IO.Serialization

Namespace Kernel.Specialized

  Public Class EH_ColourSwatch
    Inherits EH_Param(Of EH_Colour)

#Region "Constructor"

    Public Sub New()
      MyBase.New(New EH_InstanceDescription("Colour Swatch", "Swatch", "Colour (palette) swatch", "Params", "Special"), False)
    End Sub

#End Region

#Region "Attributes"

    Public Overrides Function CreateStandAloneAttributes() As Boolean
      ASSERT(Attributes Is Nothing, "Attributes already exist")
      Attributes = New EH_ColourSwatchAttributes(Me)
      Return True
    End Function

#End Region

#Region "Volatile Data Collection"

    Protected Overrides Sub CollectVolatileData_Custom()
      ' Clearing first leaves exactly one item, the stored colour.
      m_VolatileData.Clear()
      AddVolatileData(m_SwatchColour)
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

    ''' <summary>
    ''' Starts white, and the getter also falls back to white if this field is Nothing.
    ''' </summary>
    Private m_SwatchColour As New EH_Colour(Color.White)

    Public Property SwatchColour() As Color
      Get
        If (m_SwatchColour Is Nothing) Then Return Color.White
        Return m_SwatchColour.Value
      End Get
      Set(ByVal value As Color)
        m_SwatchColour.Value = value
      End Set
    End Property

#Region "Help System"

    Protected Friend Overrides Function HtmlHelp_Source() As String

      Dim html As New EH_HtmlFormatter(Me)
      html.Title = "Colour swatch"
      html.Description = "A swatch is a special interface object that allows for quick setting of individual colour values. You can change the colour of a swatch through the context menu."
      html.ContactURI = "support@plugin.example"

      html.AddRemark("Swatched are still an early concept. The UI will be expanded in future versions of Grasshopper.", EH_HtmlFormatterPalette.Red, EH_HtmlFormatterPalette.White)

      Return html.HtmlFormat()

    End Function

#End Region

#Region "Menu"

    Public Overrides Sub Menu_AppendDerivedItems(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)
      Menu_AppendSeparator(iMenu)

      Dim itm As New ToolStripMenuItem("Colour")
      Dim picker As New EH_ColourPicker
      picker.ChannelSliders = True
      picker.SetColour(Me.SwatchColour, True)
      picker.BackColor = SystemColors.Window
      picker.FieldOffsetX = 10
      picker.FieldOffsetY = 10
      picker.FieldSize = 100
      picker.Size = picker.DesiredSize()

      AddHandler picker.ColourChanged, AddressOf ColourPicker_ColourChanged

      ' The picker goes straight into the menu passed in, not into a submenu.
      Menu_AppendGenericCustomItem(iMenu, picker, Nothing, True, 300, False)
    End Sub

    Private Sub ColourPicker_ColourChanged(ByVal sender As EH_ColourPicker, ByVal e As EH_ColourPickerEventArgs)
      ' Every change is stored at once, but the solution is only expired for semi-permanent
      ' changes, and only then do downstream objects recompute.
      m_SwatchColour.Value = e.NewColour

      If (e.Type = EH_ColourPickerEventType.semipermanent) Then
        OnSolutionExpired(True)
      End If
    End Sub

#End Region

#Region "Icon properties"

    'Our icon
    Public Overrides ReadOnly Property Icon_24x24() As Bitmap
      Get
        Return My.Resources.Default_24x24_ColourConstant
      End Get
    End Property

#End Region

#Region "I/O"

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{9C53BAC0-BA66-40bd-8154-CE9829B9DB1A}")
      End Get
    End Property

    Public Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean
      Dim result As Boolean = MyBase.Write_WRM(iWriter)

      ' The colour object writes itself after the base data, and Read_WRM has the same object read
      ' itself back from that position.
      m_SwatchColour.Write_WRM(iWriter)

      Return result
    End Function

    Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean
      Dim result As Boolean = MyBase.Read_WRM(iReader)

      m_SwatchColour.Read_WRM(iReader)

      Return result
    End Function

    Public Overrides Function Write(ByVal writer As GH_IWriter) As Boolean
      If Not MyBase.Write(writer) Then Return False

      ' Stored under the key SwatchColor by converting the colour object to a drawing colour.
      writer.SetDrawingColor("SwatchColor", CType(m_SwatchColour, Color))

      Return True
    End Function

    Public Overrides Function Read(ByVal reader As GH_IReader) As Boolean
      If Not MyBase.Read(reader) Then Return False

      ' Reading replaces the colour object with a new one built from the stored colour, rather
      ' than setting the existing object's value.
      m_SwatchColour = New EH_Colour(reader.GetDrawingColor("SwatchColor"))

      Return True
    End Function

#End Region

  End Class

End Namespace
