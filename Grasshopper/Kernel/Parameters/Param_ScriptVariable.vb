' Script-component parameter that stores script variables and lets the user pick a type hint from
' a semicolon-separated list. Hints supplies the list, ShowHints decides whether the hint submenu
' appears, and TypeHint holds the current choice. The menu handlers change state, raise a named
' param event and expire the solution. The hint and the show flag are saved after the base data in
' both archive formats, and a set hint is prefixed to the instance description.
Imports System.Windows.Forms

Imports Grasshopper.Archive

Imports System.Drawing
Imports System

Namespace Kernel.Parameters
Public Class Param_ScriptVariable : Inherits EH_Param(Of Types.EH_ScriptVariable)

#Region "members"
  Protected m_type_hint As String
  Protected m_show_hints As Boolean
  ''' <summary>
  ''' Entries are separated by ';', empty entries are dropped, and an entry of exactly "----"
  ''' becomes a menu separator. It starts as Nothing, so no hint submenu appears until it is set.
  ''' </summary>
  Protected m_hints As String
#End Region

  Public Sub New()
    MyBase.New(New EH_InstanceDescription("Variable", "var", "Represents a list of script variable types", "Logic", "Script"), False)
    m_type_hint = String.Empty
    m_show_hints = False
    m_hints = Nothing
  End Sub

  Protected Overrides Function InstantiateT() As Types.EH_ScriptVariable
    Return New Types.EH_ScriptVariable
  End Function

  ''' <summary>
  ''' Optional parameter Type Hint
  ''' </summary>
  ''' <remarks>
  ''' If not empty, the Type Hint will contain
  ''' the usercode's suggestion of what data type the content should
  ''' be.
  ''' </remarks>
  Public Property TypeHint() As String
    Get
      If m_type_hint Is Nothing Then Return String.Empty
      Return m_type_hint
    End Get
    Set(value As String)
      If value Is Nothing Then
        m_type_hint = String.Empty
      Else
        m_type_hint = value
      End If
    End Set
  End Property

  Public Property ShowHints() As Boolean
    Get
      Return m_show_hints
    End Get
    Set(value As Boolean)
      m_show_hints = value
    End Set
  End Property

  Public Property Hints() As String
    Get
      Return m_hints
    End Get
    Set(value As String)
      m_hints = value
    End Set
  End Property

  ''' <summary>
  ''' Concatenation makes each ";----;" piece yield a standalone "----" entry, giving three groups
  ''' split by two separators.
  ''' </summary>
  Public Shared ReadOnly Property Default_VBDotNET_Hints() As String
    Get
      Dim hint_string As String = String.Empty
      hint_string += "Boolean;Integer;Double;String;DateTime;Color"
      hint_string += ";----;"
      hint_string += "On3dPoint;On3dVector;OnPlane;OnInterval;OnXForm"
      hint_string += ";----;"
      hint_string += "OnLine;OnCircle;OnArc;OnCurve;OnSurface;OnBrep;OnMesh"
      Return hint_string
    End Get
  End Property

  ''' <summary>
  ''' Same layout as the VB list, using C# keyword names for the primitive types.
  ''' </summary>
  Public Shared ReadOnly Property Default_CSDotNET_Hints() As String
    Get
      Dim hint_string As String = String.Empty
      hint_string += "bool;int;double;string;DateTime;Color"
      hint_string += ";----;"
      hint_string += "On3dPoint;On3dVector;OnPlane;OnInterval;OnXForm"
      hint_string += ";----;"
      hint_string += "OnLine;OnCircle;OnArc;OnCurve;OnSurface;OnBrep;OnMesh"
      Return hint_string
    End Get
  End Property

  Public Overrides ReadOnly Property PreviewCapable() As Boolean
    Get
      Return False
    End Get
  End Property

  ''' <summary>
  ''' The doubled braces are String.Format escapes. For example, hint "Double" produces "{Type hint:
  ''' Double}", then a newline, then the base description.
  ''' </summary>
  Public Overrides ReadOnly Property InstanceDescription() As String
    Get
      If TypeHint.Length = 0 Then Return MyBase.InstanceDescription
      Return String.Format("{{Type hint: {0}}}", TypeHint) & _
             ControlChars.NewLine & _
             MyBase.InstanceDescription
    End Get
  End Property

#Region "XML documentation"
  Protected Friend Overrides Function HtmlHelp_Source() As String
    Dim html As New GUI.HTML.EH_HtmlFormatter(Me)
    html.Title = "Script parameter"
    html.Description = "Represents a list of Script variables. This parameter type is used in Script components in order to simplify input data. All data in Grasshopper is stored in special classes that make it harder to use the data directly. This parameter type converts a number of Grasshopper types into the corresponding primitive type: (integers, floating point numbers, strings, On3dPoints, OnCircles etc.). <BR><BR> Esoteric types are not converted and will be exposed without translation. Use the utility methods of the scripting language to gain more information regarding input data."
    html.ContactURI = "author@plugin.example"
    html.AddRemark("By default, all data that flows through a Script parameter is stored as a Variant (System.Object in DotNET), however some languages allow you to specify a type hint which will cause data to be stored as a non-generic type. Only override the type hint when you are certain the hint is correct, and when the script fails to run without it.", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
    Return html.HtmlFormat()
  End Function
#End Region

  Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Default_24x24_ScriptParameter
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{84FA917C-1ED8-4db3-8BE1-7BDC4A6495A2}")
    End Get
  End Property

  ''' <summary>
  ''' Output parameters get only the base menu items. Inputs also get a List toggle, and they get
  ''' the Type hint submenu only when Hints is non-empty and ShowHints is True. "No hint" is checked
  ''' when TypeHint is empty, and a hint is checked when it equals TypeHint ignoring case.
  ''' </summary>
  Public Overrides Sub Menu_AppendDerivedItems(ByVal iMenu As ToolStripDropDown)
    MyBase.Menu_AppendDerivedItems(iMenu)

    If Kind = EH_ParamKind.Output Then Exit Sub
    'Hints
    Menu_AppendGenericMenuItem(iMenu, "List", AddressOf Menu_ListClicked, Nothing, Nothing, True, Me.IsListParameter)

    If String.IsNullOrEmpty(Hints) Then Exit Sub
    If Not ShowHints Then Exit Sub
    Dim ud_types_item As ToolStripMenuItem = Menu_AppendGenericMenuItem(iMenu, "Type hint", Nothing, Nothing, Nothing, Me.ShowHints, False)
    Menu_AppendGenericMenuItem(ud_types_item.DropDown, "No hint", AddressOf Menu_NoHintClicked, Nothing, Nothing, True, String.IsNullOrEmpty(TypeHint))
    Menu_AppendSeparator(ud_types_item.DropDown)
    Dim hint_list() As String = Me.Hints.Split(";".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
    If hint_list Is Nothing Then Exit Sub
    For Each hint As String In hint_list
      If hint = "----" Then
        Menu_AppendSeparator(ud_types_item.DropDown)
      Else
        Menu_AppendGenericMenuItem(ud_types_item.DropDown, hint, AddressOf Menu_HintClicked, Nothing, Nothing, True, hint.Equals(TypeHint, StringComparison.OrdinalIgnoreCase))
      End If
    Next
  End Sub

  ''' <summary>
  ''' Toggles list mode, then notifies listeners and expires the solution so the change takes
  ''' effect.
  ''' </summary>
  Private Sub Menu_ListClicked(ByVal sender As Object, ByVal e As EventArgs)
    Me.IsListParameter = Not Me.IsListParameter
    OnParamEvent("list_changed")
    OnSolutionExpired(True)
  End Sub

  ''' <summary>
  ''' Does nothing when there is already no hint, so no event or expiry fires needlessly.
  ''' </summary>
  Private Sub Menu_NoHintClicked(ByVal sender As Object, ByVal e As EventArgs)
    If m_type_hint = Nothing Then m_type_hint = String.Empty
    If m_type_hint.Length = 0 Then Exit Sub
    Me.TypeHint = String.Empty
    OnParamEvent("hint_changed")
    OnSolutionExpired(True)
  End Sub

  ''' <summary>
  ''' The clicked item's text becomes the hint. Re-clicking the current hint exits without raising
  ''' an event.
  ''' </summary>
  Private Sub Menu_HintClicked(ByVal sender As Object, ByVal e As EventArgs)
    Dim itm As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
    If m_type_hint = itm.Text Then Exit Sub
    Me.TypeHint = itm.Text
    OnParamEvent("hint_changed")
    OnSolutionExpired(True)
  End Sub

  ''' <summary>
  ''' Writes the base data first, then the hint, then the flag. Read_WRM must read them in this same
  ''' order. Only the base result is returned.
  ''' </summary>
  Public Overrides Function Write_WRM(ByVal iWriter As IEH_ArchiveWriter) As Boolean
    Dim WRM As Boolean = MyBase.Write_WRM(iWriter)
    iWriter.WriteString(Me.TypeHint)
    iWriter.WriteBoolean(Me.ShowHints)
    Return WRM
  End Function

  Public Overrides Function Read_WRM(ByVal iReader As IEH_ArchiveReader) As Boolean
    Dim RRM As Boolean = MyBase.Read_WRM(iReader)
    Me.TypeHint = iReader.ReadString()
    Me.ShowHints = iReader.ReadBoolean()
    Return RRM
  End Function

  ''' <summary>
  ''' Unlike the WRM pair, values here are keyed by name. Read must use the same keys.
  ''' </summary>
  Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
    Dim rc As Boolean = MyBase.Write(writer)
    writer.SetString("TypeHint", m_type_hint)
    writer.SetBoolean("ShowTypeHints", m_show_hints)
    Return rc
  End Function

  Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
    Dim rc As Boolean = MyBase.Read(reader)
    m_type_hint = reader.GetString("TypeHint")
    m_show_hints = reader.GetBoolean("ShowTypeHints")
    Return rc
  End Function

End Class
End Namespace
