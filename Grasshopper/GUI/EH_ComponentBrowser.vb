' A pop-up search box lets the user type a component name, lists up to ten matches beneath the
' text box, and places the chosen component on the active canvas at BasePoint. Load builds the
' results panel: a separator, a message label and ten hit labels. Typing refills these labels from
' the component server's search, and the window is resized after each change. Insertion is
' attempted at most once, guarded by b_inserted, and can be triggered by Enter, by the text box
' losing focus, or by clicking a hit. BasePoint should be set before Load, because ResizeToFit and
' InsertComponent both read it.
Imports Grasshopper.Plugin
Imports Grasshopper.Kernel

Namespace GUI
Public Class EH_ComponentBrowser
	Inherits Form
	' UI elements
	Protected m_messagelabel As Label = Nothing
	''' <summary>
	''' The ten result labels in creation order; ShowHits fills them by index from the hit list.
	''' </summary>
	Protected m_hitlabels As List(Of Label) = New List(Of Label)

	' Private data
	Protected m_basepoint As Point
	''' <summary>
	''' Set once insertion has been attempted or the box cancelled, so later Enter, focus loss or
	''' clicks do nothing.
	''' </summary>
	Private b_inserted As Boolean = False
	''' <summary>
	''' Guid of a clicked hit; when it is not empty, InsertComponent uses it instead of matching the
	''' typed text.
	''' </summary>
	Private b_guid_override As Guid = Guid.Empty

	Public Sub New()
		InitializeComponent()
	End Sub
	Private Sub EH_ComponentBrowser_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		Call EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)

		' Build UI elements
		Call CreateSeparator()
		Call CreateMessageLabel()
		Call CreateHitLabels()
		' Runs after the labels exist, since it sets their heights and resizes the window around
		' them.
		Call SetDefaultMessage()

	End Sub
	Private Sub EH_ComponentBrowser_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		If e.KeyCode = Keys.Escape Then
			' Hide the window.
			Call FadeOut()
			Call Me.Close()
		End If
	End Sub

	Public Property BasePoint() As Point
		Get
			Return m_basepoint
		End Get
		Set(ByVal value As Point)
			m_basepoint = value
		End Set
	End Property

	''' <summary>
	''' A 1-pixel line at the top of the results panel; ResizeToFit counts its height.
	''' </summary>
	Protected Sub CreateSeparator()
		Dim separator As New Label
		separator.Dock = DockStyle.Top
		separator.AutoSize = False
		separator.Height = 1
		separator.Text = ""
		separator.BackColor = SystemColors.ControlText
		Call pnlResults.Controls.Add(separator)
	End Sub

	Protected Sub CreateMessageLabel()
		' Guards against creating a second message label if called again.
		If (m_messagelabel IsNot Nothing) Then Exit Sub

		m_messagelabel = New Label
		m_messagelabel.Dock = DockStyle.Top
		m_messagelabel.AutoSize = False
		' Visibility is toggled through Height rather than Visible: ResizeToFit sums control
		' heights, so a zero-height label adds nothing.
		m_messagelabel.Height = 0
		m_messagelabel.TextAlign = ContentAlignment.MiddleCenter
		m_messagelabel.Text = ""
		m_messagelabel.BackColor = SystemColors.Control
		m_messagelabel.ForeColor = SystemColors.ControlDarkDark
		m_messagelabel.UseCompatibleTextRendering = False
		Call pnlResults.Controls.Add(m_messagelabel)
	End Sub
	Protected Sub CreateHitLabels()
		' Ten labels, matching the limit of 10 passed to FindComponents; even and odd rows get
		' alternating shades of blue.
		For i As Integer = 1 To 10
			Dim hitlabel As New Label
			hitlabel.Dock = DockStyle.Top
			hitlabel.Height = 0
			If i Mod 2 = 0 Then
				hitlabel.BackColor = Color.FromArgb(195, 215, 245)
			Else
				hitlabel.BackColor = Color.FromArgb(165, 200, 240)
			End If
			hitlabel.ImageAlign = ContentAlignment.MiddleLeft
			hitlabel.TextAlign = ContentAlignment.MiddleLeft
			hitlabel.UseCompatibleTextRendering = False

			AddHandler hitlabel.MouseEnter, AddressOf Label_MouseEnter
			AddHandler hitlabel.MouseLeave, AddressOf Label_MouseLeave
			AddHandler hitlabel.MouseClick, AddressOf Label_MouseClick

			m_hitlabels.Add(hitlabel)
			Call pnlResults.Controls.Add(hitlabel)
		Next
	End Sub

	Private Sub Label_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
		Dim hitlabel As Label = CType(sender, Label)
		hitlabel.Font = New Font(Me.Font, FontStyle.Italic)
		hitlabel.Refresh()
	End Sub
	Private Sub Label_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
		Dim hitlabel As Label = CType(sender, Label)
		Dim oldFont As Font = hitlabel.Font
		hitlabel.Font = Me.Font
		' MouseEnter creates a new italic font on every entry, so that font is disposed here; the
		' form's shared font is never disposed.
		If oldFont IsNot Me.Font AndAlso oldFont.Italic Then oldFont.Dispose()
		hitlabel.Refresh()
	End Sub
	Private Sub Label_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs)
		Dim hitlabel As Label = CType(sender, Label)
		' Hidden labels have no Tag, so clicking one does nothing.
		If hitlabel.Tag Is Nothing Then Exit Sub
		Dim proxy As EH_ObjectProxy = CType(hitlabel.Tag, EH_ObjectProxy)
		b_guid_override = proxy.Guid
		Call InsertComponent()
	End Sub

	Protected Sub ShowMessage(ByVal message As String)
		Call HideHits()
		m_messagelabel.Text = message
		m_messagelabel.Height = 22
		Call ResizeToFit()
	End Sub
	Protected Sub HideMessage()
		m_messagelabel.Height = 0
	End Sub

	Protected Sub ShowHits(ByVal hits As List(Of EH_ObjectProxy))
		Call HideMessage()

		For i As Integer = 0 To m_hitlabels.Count - 1
			Dim lbl As Label = m_hitlabels(i)
			' Labels past the hit count are collapsed and untagged. With 3 hits, labels 0 to 2 get
			' a height of 26 and labels 3 to 9 get 0.
			If i >= hits.Count Then
				lbl.Height = 0
				lbl.Tag = Nothing
			Else
				Dim proxy As EH_ObjectProxy = hits(i)
				lbl.Image = proxy.Icon
				' Both image and text align MiddleLeft, so twelve leading spaces push the name
				' clear of the icon.
				lbl.Text = StrDup(12, " ") + proxy.Name
				lbl.Tag = proxy
				lbl.Height = 26
			End If
		Next
		Call ResizeToFit()
	End Sub
	Protected Sub HideHits()
		For Each lbl As Label In m_hitlabels
			lbl.Tag = Nothing
			lbl.Height = 0
		Next
	End Sub

	Protected Sub ResizeToFit()
		Dim currentHeight As Integer = 0
		For Each obj As Control In pnlResults.Controls
			currentHeight += obj.Height
		Next
		Dim difference As Integer = pnlResults.Height - currentHeight
		' The box grows or shrinks upward so its bottom edge stays put. With a 23-pixel panel and
		' three hits showing (1 + 0 + 3 × 26 = 79), the difference is -56, so Top moves up 56 and
		' Height grows by 56. Top is clamped at the working area's top, after which the bottom edge moves instead.
		Me.SetBounds(Me.Left, Math.Max(Me.Top + difference, Screen.FromPoint(m_basepoint).WorkingArea.Top), Me.Width, Me.Height - difference)
		Call Me.Refresh()
	End Sub

	Protected Sub SetDefaultMessage()
		Call ShowMessage("Enter a search keyword…")
	End Sub
	Protected Sub SetNoResultsMessage()
		Call ShowMessage("No search results…")
	End Sub

	Private Sub FadeOut()
		Call Me.Hide()

		' After hiding, the active main window is brought forward.
		Dim window As Control = EH_InstanceServer.ActiveWindow
		If window IsNot Nothing Then
			Call window.BringToFront()
		End If
	End Sub
	Private Sub InsertComponent()
		If b_inserted = True Then Exit Sub
		b_inserted = True

		Call FadeOut()

		If EH_InstanceServer.ActiveCanvas Is Nothing Then
			Call Me.Close()
			Exit Sub
		End If
		' Converts the screen point to canvas client coordinates, then through the viewport into
		' canvas space.
		Dim client_pt As Point = EH_InstanceServer.ActiveCanvas.PointToClient(m_basepoint)
		Dim canvas_pt As PointF = EH_InstanceServer.ActiveCanvas.Viewport.UnprojectPoint(client_pt)

		' This Guid is set when the component is selected by mouse.
		If (b_guid_override <> Guid.Empty) Then
			Call EH_InstanceServer.ActiveCanvas.InstantiateNewObject(b_guid_override, canvas_pt, True)
			Call Me.Close()
			Exit Sub
		End If

		' This Guid is set when a search by name is executed.
		Dim search_string As String = txtSearch.Text
		' Exact case-insensitive match; the first match in cache order wins. For example,
		' "ADDITION" matches a proxy named "Addition".
		For Each proxy As EH_ObjectProxy In EH_InstanceServer.ComponentServer.ObjectProxyCache
			If proxy.Name.Equals(search_string, StringComparison.OrdinalIgnoreCase) Then
				Call EH_InstanceServer.ActiveCanvas.InstantiateNewObject(proxy.Guid, canvas_pt, True)
				Call Me.Close()
				Exit Sub
			End If
		Next

		' When no name matches, the unknown name is printed to the Rhino command line and the box
		' closes.
		Call RMA.Rhino.RhUtil.RhinoApp.Print( _
			String.Format("Unknown component name: {0}", search_string) + Environment.NewLine)
		Call FadeOut()
		Call Me.Close()
	End Sub

	Private Sub txtSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSearch.KeyDown
		Select Case e.KeyCode
			Case Keys.Enter, Keys.Return
				Call InsertComponent()

			Case Keys.Cancel, Keys.Escape
				' Marks the box as done so that any later LostFocus or Enter cannot insert a
				' component.
				b_inserted = True
				Call FadeOut()
				Call Me.Close()

		End Select
	End Sub
	Private Sub txtSearch_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSearch.LostFocus
		' Leaving the text box counts as confirming the current text.
		Call InsertComponent()
	End Sub
	Private Sub txtSearch_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSearch.TextChanged
		' Empty text restores the prompt instead of searching.
		If String.IsNullOrEmpty(txtSearch.Text) = True Then
			Call SetDefaultMessage()
			Exit Sub
		End If

		' At most 10 hits are requested, one per hit label.
		Dim hits As List(Of EH_ObjectProxy) = EH_InstanceServer.ComponentServer.FindComponents(txtSearch.Text, 10)
		If hits.Count = 0 Then
			Call SetNoResultsMessage()
			Exit Sub
		End If

		Call ShowHits(hits)
	End Sub
End Class
End Namespace
