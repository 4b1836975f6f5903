Imports System.IO

Imports Grasshopper.GUI
Imports Grasshopper.GUI.Base
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.Plugin

Imports Grasshopper.Kernel.Types

Imports GH_IO.Serialization

Namespace Kernel.Specialized

  ''' <summary>
  ''' A panel parameter that either shows free text typed by the user or, once wired to sources,
  ''' displays their incoming string data, and can write that data to a text file. When nothing is
  ''' connected, OnVolatileDataCollected turns UserText into the panel's only data item; when
  ''' sources exist, their values are collected instead. The text editor, the font and stream menu
  ''' items, and the mouse handlers all change state stored here and then ask the attributes and
  ''' canvas to redraw. Dragging is split across the mouse handlers: RespondToMouseDown picks a
  ''' scroll or resize operation and records its start state, and RespondToMouseMove applies it
  ''' while the left button is held. Two serialization paths are kept: Write_WRM/Read_WRM write
  ''' fields in a fixed order, while Write/Read use named items that may be missing.
  ''' </summary>
  Public Class EH_Panel : Inherits EH_Param(Of EH_String)

    ''' <summary>
    ''' Records which drag RespondToMouseDown started, so RespondToMouseMove knows whether to move
    ''' the scroll ratio or resize the extents.
    ''' </summary>
    Public Enum EH_PanelMouseOperation As UInt32
      None = 0
      Scroll = 1
      Resize = 2
    End Enum

#Region "Constructor"
    ''' <summary>
    ''' The panel begins with empty text rather than Nothing, so comparisons and serialization of
    ''' m_usertext need no null check.
    ''' </summary>
    Public Sub New()
      MyBase.New(New EH_InstanceDescription("Panel", "Panel", "A panel for custom notes and text values", "Params", "Special"), False)
      m_usertext = String.Empty
    End Sub
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{59E0B89A-E487-49f8-BAB8-B5BAB16BE14C}")
      End Get
    End Property
    ''' <summary>
    ''' Panels use their own attribute type, whose scroll grip rectangle is read by the mouse
    ''' handlers below; calling this twice trips the assertion.
    ''' </summary>
    Public Overrides Function CreateStandAloneAttributes() As Boolean
      ASSERT(m_Attributes Is Nothing, "Attributes already exist")
      m_Attributes = New EH_PanelAttributes(Me)
      Return True
    End Function
#End Region

#Region "Fields"
    ''' <summary>
    ''' The notes text; the UserText setter turns Nothing into an empty string, so it stays non-null
    ''' after construction.
    ''' </summary>
    Private m_usertext As String
    Private m_numbercontent As Boolean

    ''' <summary>
    ''' Vertical scroll position as a fraction, kept in [0, 1] by the ScrollRatio setter.
    ''' </summary>
    Private m_scrollratio As Double

    Private m_MouseOp As EH_PanelMouseOperation
    Private WithEvents m_Size_Border As EH_ResizeBorderComponent
    ''' <summary>
    ''' Canvas point where a scroll drag started; the move handler measures the vertical distance
    ''' from here.
    ''' </summary>
    Private m_Scroll_Drag As System.Drawing.PointF
    ''' <summary>
    ''' ScrollRatio at the start of a scroll drag; each move adds the new offset to this value
    ''' instead of adding up small steps.
    ''' </summary>
    Private m_Scroll_Init As Double
#End Region

#Region "Properties"
    Public Property UserText As String
      Get
        Return m_usertext
      End Get
      Set(ByVal value As String)
        If (value Is Nothing) Then
          m_usertext = ""
        Else
          m_usertext = value
        End If
      End Set
    End Property
    ''' <summary>
    ''' Does nothing when the text is unchanged; otherwise it stores the text, redraws, expires the
    ''' solution so the new text is collected again, and raises a user-solution change event.
    ''' </summary>
    Public Sub SetUserText(ByVal nText As String)
      If (m_usertext Is Nothing) AndAlso (nText Is Nothing) Then Return
      If (m_usertext = nText) Then Return

      UserText = nText
      Attributes.OnDisplayExpired()

      MyBase.OnSolutionExpired(True)
      OnObjectChanged_Direct(EH_ObjectEventType.user_solution)
    End Sub

    Private m_font As System.Drawing.Font
    ''' <summary>
    ''' When no custom font is set, the default depends on wiring: the script font for notes with no
    ''' sources, a small monospaced font for connected data.
    ''' </summary>
    Public Property Font() As System.Drawing.Font
      Get
        If (m_font Is Nothing) Then
          If (SourceCount = 0) Then Return EH_FontServer.Script
          Return EH_FontServer.MonospacedSmall
        Else
          Return m_font
        End If
      End Get
      Set(ByVal value As System.Drawing.Font)
        ' The panel owns m_font, so the old custom font is disposed before it is replaced; callers
        ' must hand over a font that is not used elsewhere.
        If Not (m_font Is Nothing) Then
          m_font.Dispose()
          m_font = Nothing
        End If
        m_font = value
      End Set
    End Property

    Public Property EntryNumbers() As Boolean
      Get
        Return m_numbercontent
      End Get
      Set(ByVal value As Boolean)
        m_numbercontent = value
      End Set
    End Property
    ''' <summary>
    ''' Values outside the range are clamped, so 1.3 is stored as 1.0 and -0.2 as 0.0.
    ''' </summary>
    Public Property ScrollRatio() As Double
      Get
        Return m_scrollratio
      End Get
      Set(ByVal value As Double)
        m_scrollratio = value
        m_scrollratio = Math.Min(m_scrollratio, 1.0)
        m_scrollratio = Math.Max(m_scrollratio, 0.0)
      End Set
    End Property

    Private m_stream_contents As Boolean
    Private m_stream_path As String
    ''' <summary>
    ''' Turning streaming on writes the current data right away; turning it off deletes the file at
    ''' the stored path.
    ''' </summary>
    Public Property StreamContents() As Boolean
      Get
        Return m_stream_contents
      End Get
      Set(ByVal value As Boolean)
        m_stream_contents = value

        If (value) Then
          StreamCurrentContent()
        Else
          DestroyStreamDestination()
        End If
      End Set
    End Property
    ''' <summary>
    ''' Setting a path writes at once, but StreamCurrentContent only writes while streaming is
    ''' enabled.
    ''' </summary>
    Public Property StreamDestination() As String
      Get
        Return m_stream_path
      End Get
      Set(ByVal value As String)
        m_stream_path = value
        StreamCurrentContent()
      End Set
    End Property
    ''' <summary>
    ''' With no path there is nothing to delete, which counts as success; any failure to delete
    ''' returns False without a message.
    ''' </summary>
    Public Function DestroyStreamDestination() As Boolean
      If (String.IsNullOrEmpty(m_stream_path)) Then Return True

      Try
        System.IO.File.Delete(m_stream_path)
        Return True

      Catch ex As Exception
        Return False

      End Try
    End Function

    ''' <summary>
    ''' Returns True without writing when streaming is off or no path is set. Empty or missing data
    ''' deletes the file so it does not keep stale content. Otherwise FileMode.Create replaces the
    ''' whole file and writes one line per non-null item, and any failure becomes an error runtime
    ''' message.
    ''' </summary>
    Public Function StreamCurrentContent() As Boolean

      If Not (StreamContents) Then
        Return True
      End If
      If (String.IsNullOrEmpty(m_stream_path)) Then Return True
      If (m_VolatileData Is Nothing) Then Return DestroyStreamDestination()
      If (m_VolatileData.Count = 0) Then Return DestroyStreamDestination()

      Try
        Dim fs As System.IO.FileStream = New FileStream(m_stream_path, FileMode.Create)
        Using sw As System.IO.StreamWriter = New StreamWriter(fs)
        For Each item As EH_String In m_VolatileData
          If (item Is Nothing) Then Continue For
          sw.WriteLine(item.Value)
        Next
        sw.Close()
        End Using

        Return True

      Catch ex As Exception
        AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Cannot stream contents: " & ex.Message)
        Return False

      End Try

    End Function

#End Region

#Region "Param Properties"
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_PostIt
      End Get
    End Property
    ''' <summary>
    ''' Floating, so the panel is treated as a free parameter that can take inputs and also hold its
    ''' own value.
    ''' </summary>
    Public Overrides ReadOnly Property Kind(Optional ByVal bForceRecompute As Boolean = False) As EH_ParamKind
      Get
        Return EH_ParamKind.Floating
      End Get
    End Property
#End Region

#Region "Description"
    ''' <summary>
    ''' Edit Notes is enabled only while nothing is connected, and Entry numbers only while
    ''' something is; Entry numbers is shown checked when EntryNumbers is set.
    ''' </summary>
    Public Overrides Function AppendToInstanceMenu(ByVal iMenu As ToolStripDropDown) As Boolean
      Menu_AppendGenericMenuItem(iMenu, "Edit Notes…", New System.EventHandler(AddressOf Menu_EditNotesClick), My.Resources.Edit_Notes, Nothing, SourceCount = 0, False)
      Menu_AppendGenericMenuItem(iMenu, "Entry numbers", New System.EventHandler(AddressOf Menu_EntryNumbersClick), Nothing, Nothing, SourceCount > 0, EntryNumbers)
      Menu_AppendSeparator(iMenu)
      Menu_AppendStreamItems(iMenu)
      Menu_AppendSeparator(iMenu)

      Menu_AppendFontPickerItems(iMenu)
      Menu_AppendSeparator(iMenu)

      Menu_AppendDisconnectAll(iMenu)
      Menu_AppendDisconnectIndividual(iMenu)

      Menu_AppendSeparator(iMenu)
      Menu_AppendObjectHelp(iMenu)

      Return True
    End Function
    ''' <summary>
    ''' Opens the notes editor on the current text and applies the result through SetUserText only
    ''' on OK, so cancelling leaves text and solution untouched.
    ''' </summary>
    Private Sub Menu_EditNotesClick(ByVal sender As Object, ByVal e As System.EventArgs)
      Dim formNotes As New EH_NotesEditor()

      formNotes.txtNotes.Text = m_usertext
      EH_FormPlacementUtil.CenterFormOnCursor(formNotes, True)
      Dim dialogResult As Windows.Forms.DialogResult = formNotes.ShowDialog()
      If dialogResult = Windows.Forms.DialogResult.OK Then
        SetUserText(formNotes.txtNotes.Text)
      End If

    End Sub
    ''' <summary>
    ''' Toggling entry numbers only changes how the panel is drawn, so it redraws and does not
    ''' expire the solution.
    ''' </summary>
    Private Sub Menu_EntryNumbersClick(ByVal sender As Object, ByVal e As System.EventArgs)
      EntryNumbers = Not EntryNumbers
      Attributes.OnDisplayExpired()
      EH_InstanceServer.RegenCanvas()
    End Sub

    Private Sub Menu_AppendFontPickerItems(ByVal iMenu As ToolStripDropDown)
      Menu_AppendGenericMenuItem(iMenu, "Script", New System.EventHandler(AddressOf Menu_Font_ScriptOnClick), My.Resources.FontFamily_Comic, Nothing, True, False)
      Menu_AppendGenericMenuItem(iMenu, "Monospace", New System.EventHandler(AddressOf Menu_Font_MonospaceOnClick), My.Resources.FontFamily_Courier, Nothing, True, False)
      Menu_AppendGenericMenuItem(iMenu, "Serif", New System.EventHandler(AddressOf Menu_Font_SerifOnClick), My.Resources.FontFamily_TimesNewRoman, Nothing, True, False)
      Menu_AppendGenericMenuItem(iMenu, "Sans Serif", New System.EventHandler(AddressOf Menu_Font_SansSerifOnClick), My.Resources.FontFamily_MsSansSerif, Nothing, True, False)
      Menu_AppendGenericMenuItem(iMenu, "Sans Serif (humanist)", New System.EventHandler(AddressOf Menu_Font_TrebuchetOnClick), My.Resources.FontFamily_Trebuchet, Nothing, True, False)
      Menu_AppendGenericMenuItem(iMenu, "Custom Font…", New System.EventHandler(AddressOf Menu_Font_CustomOnClick), Nothing, Nothing, True, False)

    End Sub
    ''' <summary>
    ''' If the font family cannot be created, the exception is caught, an assertion fires, and the
    ''' current font is kept; the panel is redrawn either way.
    ''' </summary>
    Private Sub Menu_Font_ScriptOnClick(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        Font = New Drawing.Font(New Drawing.FontFamily("Comic Sans MS"), 10, Drawing.FontStyle.Italic, Drawing.GraphicsUnit.Point)
      Catch ex As System.Exception
        ASSERT(False, "Font ""Comic Sans MS"" could not be found on the current system")
      End Try
      Attributes.OnDisplayExpired()
      EH_InstanceServer.RegenCanvas()
    End Sub
    Private Sub Menu_Font_MonospaceOnClick(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        Font = New Drawing.Font(New Drawing.FontFamily("Courier New"), 8, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point)
      Catch ex As System.Exception
        ASSERT(False, "Font ""Courier New"" could not be found on the current system")
      End Try
      Attributes.OnDisplayExpired()
      EH_InstanceServer.RegenCanvas()
    End Sub
    Private Sub Menu_Font_SerifOnClick(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        Font = New Drawing.Font(New Drawing.FontFamily("Times New Roman"), 12, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point)
      Catch ex As System.Exception
        ASSERT(False, "Font ""Times New Roman"" could not be found on the current system")
      End Try
      Attributes.OnDisplayExpired()
      EH_InstanceServer.RegenCanvas()
    End Sub
    Private Sub Menu_Font_SansSerifOnClick(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        Font = New Drawing.Font(New Drawing.FontFamily("Microsoft Sans Serif"), 10, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point)
      Catch ex As System.Exception
        ASSERT(False, "Font ""Microsoft Sans Serif"" could not be found on the current system")
      End Try
      Attributes.OnDisplayExpired()
      EH_InstanceServer.RegenCanvas()
    End Sub
    Private Sub Menu_Font_TrebuchetOnClick(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        Font = New Drawing.Font(New Drawing.FontFamily("Trebuchet MS"), 10, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point)
      Catch ex As System.Exception
        ASSERT(False, "Font ""Trebuchet MS"" could not be found on the current system")
      End Try
      Attributes.OnDisplayExpired()
      EH_InstanceServer.RegenCanvas()
    End Sub
    ''' <summary>
    ''' The dialog allows sizes from 6 to 20 points and starts on the current font, whether that is
    ''' custom or the default.
    ''' </summary>
    Private Sub Menu_Font_CustomOnClick(ByVal sender As Object, ByVal e As System.EventArgs)

      Dim fdialog As New System.Windows.Forms.FontDialog()
      fdialog.Font = Font
      fdialog.MaxSize = 20
      fdialog.MinSize = 6
      fdialog.AllowVerticalFonts = False
      fdialog.Color = Drawing.SystemColors.ControlText
      fdialog.ShowApply = True
      fdialog.ShowColor = True
      fdialog.ShowEffects = False

      ' Apply lets the user preview a font before pressing OK, through Menu_FontDialogApply.
      AddHandler fdialog.Apply, AddressOf Menu_FontDialogApply
      Dim Result As Windows.Forms.DialogResult = fdialog.ShowDialog()
      If Result = Windows.Forms.DialogResult.OK Then
        ' A clone gives the panel its own Font instance, because the Font setter disposes the
        ' previous font when it is replaced later.
        Font = CType(fdialog.Font.Clone(), System.Drawing.Font)
        Attributes.OnDisplayExpired()
        EH_InstanceServer.RegenCanvas()
      End If

    End Sub
    ''' <summary>
    ''' Same as the OK branch of the custom font dialog: it takes a clone of the dialog's font and
    ''' redraws.
    ''' </summary>
    Private Sub Menu_FontDialogApply(ByVal sender As Object, ByVal e As System.EventArgs)

      Font = CType(CType(sender, System.Windows.Forms.FontDialog).Font.Clone(), System.Drawing.Font)
      Attributes.OnDisplayExpired()
      EH_InstanceServer.RegenCanvas()

    End Sub

    ''' <summary>
    ''' The file path item is enabled only while streaming is on, and the stream item shows the
    ''' current streaming state as its check mark.
    ''' </summary>
    Private Sub Menu_AppendStreamItems(ByVal iMenu As ToolStripDropDown)
      Menu_AppendGenericMenuItem(iMenu, "Stream contents", New System.EventHandler(AddressOf Menu_StreamContentsClicked), Nothing, Nothing, True, m_stream_contents)
      Menu_AppendGenericMenuItem(iMenu, "Stream filepath", New System.EventHandler(AddressOf Menu_StreamPathClicked), Nothing, Nothing, m_stream_contents, False)
    End Sub
    ''' <summary>
    ''' Pre-fills the dialog with the current path. Cancelling leaves StreamDestination unchanged;
    ''' the filter only sets the dialog's listed extensions, and the file is always written as plain
    ''' lines.
    ''' </summary>
    Private Sub DisplayStreamDestinationBrowser()
      Dim q As New System.Windows.Forms.SaveFileDialog()
      q.Title = "Grasshopper Panel stream"
      q.Filter = "All files (*.*)|*.*" _
               & "|Text files (*.txt)|*.txt" _
               & "|Comma Separated Value files (*.csv)|*.csv" _
               & "|Data files (*.dat)|*.dat" _
               & "|XYZ files (*.xyz)|*.xyz" _
               & "|Database Text files (*.dbt)|*.dbt" _
               & "|Log files (*.log)|*.log"

      If Not (String.IsNullOrEmpty(m_stream_path)) Then
        q.FileName = m_stream_path
      End If

      If q.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return
      StreamDestination = q.FileName
    End Sub
    ''' <summary>
    ''' When streaming is switched on with no path, the user is asked for one. If they cancel,
    ''' streaming is switched back off, and that delete step returns at once because the path is
    ''' empty.
    ''' </summary>
    Private Sub Menu_StreamContentsClicked(ByVal sender As Object, ByVal e As System.EventArgs)
      StreamContents = Not StreamContents
      If Not (StreamContents) Then Return

      If (String.IsNullOrEmpty(StreamDestination)) Then
        DisplayStreamDestinationBrowser()
        If (String.IsNullOrEmpty(StreamDestination)) Then
          StreamContents = False
        End If
      End If
    End Sub
    Private Sub Menu_StreamPathClicked(ByVal sender As Object, ByVal e As System.EventArgs)
      DisplayStreamDestinationBrowser()
    End Sub

    ''' <summary>
    ''' Text for notes panels only, trimmed for display. For example, 15 lines become the first 10
    ''' joined with CrLf plus the ellipsis marker, and a single 600-character line becomes its first
    ''' 500 characters plus the marker. Panels with sources return Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property InstanceDescription() As String
      Get
        If (SourceCount = 0) Then
          Dim text As String = UserText

          Dim isTrimmed As Boolean = False
          If String.IsNullOrEmpty(text) Then Return String.Empty

          ' Splitting on CrLf first stops a Windows line break from being counted as two breaks.
          Dim lines() As String = text.Split(New String() {vbCrLf, vbLf, vbCr}, StringSplitOptions.None)
          If Not lines Is Nothing Then
            If (lines.Length > 10) Then
              isTrimmed = True
              text = lines(0)
              For i As Integer = 1 To 10 - 1
                text = text & vbCrLf & lines(i)
              Next
            End If
          End If
          If text.Length > 500 Then
            isTrimmed = True
            text = text.Substring(0, 500)
          End If
          If (isTrimmed) Then
            text = text & "… … …"
          End If

          Return text
        Else
          Return Nothing
        End If
      End Get
    End Property
#End Region

#Region "Component Interactions"
    ''' <summary>
    ''' Only a left double-click on an unconnected panel opens the editor, since connected panels
    ''' show incoming data. Unlike the menu path, the editor also gets the panel's font.
    ''' </summary>
    Public Overrides Function RespondToMouseDoubleClick(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      If (e.Button <> Windows.Forms.MouseButtons.Left) Then Return EH_ObjectResponse.Ignore
      If SourceCount > 0 Then Return EH_ObjectResponse.Ignore

      Dim formNotes As New EH_NotesEditor()

      formNotes.txtNotes.Text = m_usertext
      formNotes.txtNotes.Font = Font
      EH_FormPlacementUtil.CenterFormOnCursor(formNotes, True)
      Dim dialogResult As Windows.Forms.DialogResult = formNotes.ShowDialog()
      If dialogResult = Windows.Forms.DialogResult.OK Then
        SetUserText(formNotes.txtNotes.Text)
      End If

      Return EH_ObjectResponse.HandledButNoCaptureRequired
    End Function
    ''' <summary>
    ''' Only the left button starts a drag, and never on referenced attributes. The scroll grip is
    ''' tested before the borders, so a grip inside a border strip still scrolls.
    ''' </summary>
    Public Overrides Function RespondToMouseDown(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      Select Case e.Button

        Case Windows.Forms.MouseButtons.Left
          If (Attributes.Referenced) Then Return EH_ObjectResponse.Ignore

          Dim scroll_grip As RectangleF = CType(m_Attributes, EH_PanelAttributes).m_scroll_grip
          If Not (scroll_grip.IsEmpty) Then
            If (scroll_grip.Contains(e.CanvasLocation)) Then
              m_Scroll_Drag = e.CanvasLocation
              m_Scroll_Init = ScrollRatio
              m_MouseOp = EH_PanelMouseOperation.Scroll
              Return EH_ObjectResponse.Capture
            End If
          End If

          ' Border hit regions are built 6 units wide around the current extents; the first region
          ' containing the cursor starts a resize, with 40 by 20 passed to Size_Start as its size
          ' argument.
          Dim brds As List(Of EH_BorderComponent) = EH_BorderComponent.CreateBorderComponents(Attributes.Extents, 6)
          For Each bc As EH_BorderComponent In brds
            If Not (bc.Region.Contains(e.CanvasLocation)) Then Continue For
            m_Size_Border = New EH_ResizeBorderComponent(bc)
            m_Size_Border.Size_Start(Attributes.Extents, e.CanvasLocation, New Size(40, 20))
            m_MouseOp = EH_PanelMouseOperation.Resize
            Return EH_ObjectResponse.Capture
          Next

          ' A left click that hits neither the grip nor a border clears any earlier operation, so
          ' a later move with the button down does nothing.
          m_MouseOp = EH_PanelMouseOperation.None

      End Select

      Return EH_ObjectResponse.Ignore
    End Function
    ''' <summary>
    ''' Without a button pressed, this only sets the hover cursor. With the left button held, it
    ''' continues the operation RespondToMouseDown recorded.
    ''' </summary>
    Public Overrides Function RespondToMouseMove(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      If Attributes.Referenced Then Return EH_ObjectResponse.Ignore

      Select Case e.Button
        Case Windows.Forms.MouseButtons.None

          Dim scroll_grip As RectangleF = CType(m_Attributes, EH_PanelAttributes).m_scroll_grip
          If Not (scroll_grip.IsEmpty) Then
            If (scroll_grip.Contains(e.CanvasLocation)) Then
              sender.Cursor = Windows.Forms.Cursors.Default
              Return EH_ObjectResponse.HandledButNoCaptureRequired
            End If
          End If

          Dim brds As List(Of EH_BorderComponent) = EH_BorderComponent.CreateBorderComponents(Attributes.Extents, 6)
          For Each bc As EH_BorderComponent In brds
            If Not (bc.Region.Contains(e.CanvasLocation)) Then Continue For

            sender.Cursor = bc.Size_Cursor
            ' Regions with a None index still set the cursor, but return Ignore so the canvas can
            ' handle the event itself.
            If Not (bc.Index = EH_BorderIndex.None) Then
              Return EH_ObjectResponse.HandledButNoCaptureRequired
            Else
              Return EH_ObjectResponse.Ignore
            End If

          Next

        Case Windows.Forms.MouseButtons.Left
          ' Scrolling maps vertical canvas distance onto the track left after the grip. For
          ' example, a box 200 high with a 40-high grip gives a 160 range, so dragging down 40
          ' adds 0.25: a start ratio of 0.5 becomes 0.75, and ScrollRatio clamps the result.
          If (m_MouseOp = EH_PanelMouseOperation.Scroll) AndAlso Not (Single.IsNaN(m_Scroll_Drag.X)) Then
            Dim scroll_grip As Rectangle = CType(Attributes, EH_PanelAttributes).m_scroll_grip
            Dim scroll_delta_canvas As Single = e.CanvasY - m_Scroll_Drag.Y
            Dim scroll_range As Single = Attributes.ObjectBox.Height - scroll_grip.Height
            Dim scroll_delta As Single = scroll_delta_canvas / scroll_range
            ScrollRatio = (m_Scroll_Init + scroll_delta)
            Attributes.OnDisplayExpired()
            sender.Regen()

            Return EH_ObjectResponse.Ignore
          End If
          If (m_MouseOp = EH_PanelMouseOperation.Resize) AndAlso Not (m_Size_Border Is Nothing) Then

            ' The resize helper returns the new rectangle; the pivot moves to its corner so the
            ' panel stays anchored at the new top-left.
            Dim rc As RectangleF = m_Size_Border.Size_Solve(e.CanvasLocation)
            Attributes.Pivot = rc.Location
            Attributes.Extents = rc
            sender.Regen()

            Return EH_ObjectResponse.Ignore
          End If

      End Select

      Return EH_ObjectResponse.Ignore
    End Function
#End Region

#Region "Menu capture routines"
    ''' <summary>
    ''' Builds the HTML help page from a title, a description and several remarks, and returns it as
    ''' formatted text.
    ''' </summary>
    Protected Friend Overrides Function HtmlHelp_Source() As String
      Dim build As New GUI.HTML.EH_HtmlFormatter(Me)

      build.Title = "Text Panel"

      build.Description = _
        "A Panel is like a Post-It™ sticker. " & _
        "It is typically an inactive object that allows you to add little remarks or explanations to a Definition. " & _
        "You can change the text through the menu or by double-clicking the panel surface. " & _
        "<BR><BR> " & vbCrLf & _
        "You can change the font that a Panel uses through the menu. There are some predefined fonts, but you can also specify a custom font. " & _
        "Be aware that if you pick a non-standard Font, the note might not display correctly when loaded on a system which lacks that font. " & _
        "<BR><BR> " & _
        "Panels can be resized along all edges."

      build.ContactURI = "contact@support.example"

      build.AddRemark("Panels can also receive their information from elsewhere. If you plug an output into a Panel, you can see the contents of that parameter in realtime. All data in Grasshopper can be viewed in this way.", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
      build.AddRemark("If you display a list of values in a Panel, you have the option to insert the data index number before the entry. You can enable/disable Entry numbers through the Panel menu.", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
      build.AddRemark("Panels can also stream their content to a textfile. You can enable/disable streaming through the Panel menu. Be aware that the textfile will be overwritten whenever the Panel content updates. You should not open these textfiles in applications which set readonly attributes while the source Panel is still active.", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
      build.AddRemark("Content streaming always creates a simple textfile, the different extensions that are available in the Stream Path window do not affect in any way the content of the file. If you need formatting, you should consider running your data through an Expression or Script component first.", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)

      Return build.HtmlFormat()
    End Function
#End Region

#Region "Component Functionality"
    ''' <summary>
    ''' With no sources, the user text is added as the one data item; streaming runs after
    ''' collection in both cases, so the file follows each new solution.
    ''' </summary>
    Protected Overrides Sub OnVolatileDataCollected()
      If (SourceCount = 0) Then
        AddVolatileData(UserText)
      End If
      StreamCurrentContent()
    End Sub
#End Region

#Region "IO Methods"
    ''' <summary>
    ''' The field order here must match Read_WRM exactly: text, font flag, font family, size, bold,
    ''' italic, entry numbers, scroll ratio. A null text is written as an empty string.
    ''' </summary>
    Public Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean
      Dim bResult As Boolean = MyBase.Write_WRM(iWriter)

      If (m_usertext Is Nothing) Then m_usertext = String.Empty
      iWriter.WriteString(m_usertext)
      If (m_font Is Nothing) Then
        iWriter.WriteBoolean(False)
      Else
        iWriter.WriteBoolean(True)
        iWriter.WriteString(m_font.FontFamily.Name)
        iWriter.WriteSingle(m_font.SizeInPoints)
        iWriter.WriteBoolean(m_font.Bold)
        iWriter.WriteBoolean(m_font.Italic)
      End If
      iWriter.WriteBoolean(EntryNumbers)
      iWriter.WriteDouble(m_scrollratio)

      Return bResult
    End Function
    Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean
      Dim bResult As Boolean = MyBase.Read_WRM(iReader)

      m_usertext = iReader.ReadString()
      ' Any custom font is disposed before reading, so a failed or absent font entry leaves the
      ' default fonts in place.
      If Not (m_font Is Nothing) Then
        m_font.Dispose()
        m_font = Nothing
      End If
      If (iReader.ReadBoolean()) Then
        Dim sFamily As String = iReader.ReadString()
        Dim fSize As Single = iReader.ReadSingle()
        Dim fBold As Boolean = iReader.ReadBoolean()
        Dim fItalic As Boolean = iReader.ReadBoolean()

        Dim Style As Drawing.FontStyle = Drawing.FontStyle.Regular
        If fBold Then Style = Style Or Drawing.FontStyle.Bold
        If fItalic Then Style = Style Or Drawing.FontStyle.Italic

        Try
          m_font = New Drawing.Font(New Drawing.FontFamily(sFamily), fSize, Style, Drawing.GraphicsUnit.Point)
        Catch ex As Exception
          iReader.Archive.AddMessage("Font could not be instantiated: " & sFamily, Archive.EH_ArchiveMessageLevel.Warning)
          m_font = Nothing
        End Try
      Else
        m_font = Nothing
      End If

      EntryNumbers = iReader.ReadBoolean()
      ' Only archives newer than the compared version contain the scroll ratio; older ones start
      ' at the top.
      If (iReader.Archive.Version.CompareTo(0, 4, 1) = EH_VersionComparison.IAmNewer) Then
        m_scrollratio = iReader.ReadDouble()
      Else
        m_scrollratio = 0
      End If

      Return bResult
    End Function

    ''' <summary>
    ''' Named items let Read accept files that lack some of them. The Font chunk is written only
    ''' when a custom font is set, so a missing chunk means the default font.
    ''' </summary>
    Public Overrides Function Write(ByVal writer As GH_IWriter) As Boolean
      Dim rc As Boolean = MyBase.Write(writer)

      writer.SetString("UserText", m_usertext)
      writer.SetBoolean("EntryNumbers", EntryNumbers)
      writer.SetDouble("ScrollRatio", ScrollRatio)
      writer.SetBoolean("StreamContents", StreamContents)
      writer.SetString("StreamDestination", StreamDestination)

      If Not (m_font Is Nothing) Then
        Dim w2 As GH_IWriter = writer.CreateChunk("Font")
        w2.SetString("Family", m_font.FontFamily.Name)
        w2.SetSingle("Size", m_font.SizeInPoints)
        w2.SetBoolean("Bold", m_font.Bold)
        w2.SetBoolean("Italic", m_font.Italic)
      End If

      Return rc
    End Function
    Public Overrides Function Read(ByVal reader As GH_IReader) As Boolean
      ' Each missing item falls back to a default; entry numbers default to on, and the text to
      ' empty.
      If Not (MyBase.Read(reader)) Then Return False

      If reader.ItemExists("UserText") Then
        m_usertext = reader.GetString("UserText")
      Else
        m_usertext = String.Empty
      End If

      If reader.ItemExists("EntryNumbers") Then
        m_numbercontent = reader.GetBoolean("EntryNumbers")
      Else
        m_numbercontent = True
      End If

      If reader.ItemExists("ScrollRatio") Then
        m_scrollratio = reader.GetDouble("ScrollRatio")
      Else
        m_scrollratio = 0
      End If

      ' The stream fields are set directly rather than through the properties, so loading a file
      ' neither writes nor deletes the stream file.
      If reader.ItemExists("StreamContents") Then
        m_stream_contents = reader.GetBoolean("StreamContents")
      Else
        m_stream_contents = False
      End If
      If reader.ItemExists("StreamDestination") Then
        m_stream_path = reader.GetString("StreamDestination")
      Else
        m_stream_path = String.Empty
      End If

      ' The setter disposes any existing custom font, so a file without a Font chunk resets the
      ' panel to the wiring-based default.
      Font = Nothing
      Dim r2 As GH_IReader = reader.FindChunk("Font")
      If Not r2 Is Nothing Then
        Dim sFamily As String = r2.GetString("Family")
        Dim fSize As Single = r2.GetSingle("Size")
        Dim fBold As Boolean = r2.GetBoolean("Bold")
        Dim fItalic As Boolean = r2.GetBoolean("Italic")

        Dim Style As Drawing.FontStyle = Drawing.FontStyle.Regular
        If fBold Then Style = Style Or Drawing.FontStyle.Bold
        If fItalic Then Style = Style Or Drawing.FontStyle.Italic

        Try
          ' A family not installed on this system causes a warning in the reader's messages, and
          ' the panel falls back to the default font.
          m_font = New Drawing.Font(New Drawing.FontFamily(sFamily), fSize, Style, Drawing.GraphicsUnit.Point)
        Catch ex As Exception
          reader.AddMessage("Font could not be instantiated: " & sFamily, GH_IO.Serialization.GH_Message_Type.warning)
          m_font = Nothing
        End Try
      End If

      Return True
    End Function
#End Region

  End Class

End Namespace
