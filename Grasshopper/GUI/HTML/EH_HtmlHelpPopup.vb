' Shows help for a canvas object in a popup window that the user drags by its bar label. Each
' popup adds itself to a shared list on Load and removes itself on FormClosed, which lets
' CloseAllPopupDialogs shut every open one at once. Content goes into a WebBrowser created on
' first use: LoadObject either loads an HTML string or navigates to an address, and the browser is
' disposed when the form closes.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing

Imports Grasshopper.GUI
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.Kernel

Namespace GUI.HTML
Public Class EH_HtmlHelpPopup

    ''' <summary>
    ''' Set only by a left-button press on the bar label; the two start points below mean something
    ''' only while it is True.
    ''' </summary>
    Protected m_Dragging As Boolean = False
    ''' <summary>
    ''' Kept in screen coordinates so the offset stays correct while the form itself moves under the
    ''' cursor.
    ''' </summary>
    Protected m_DragStart As Point
    Protected m_FormStart As Point

    Private m_runtime_webbrowser As System.Windows.Forms.WebBrowser

    Private Sub EH_HtmlHelpPopup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Register(Me)
        EH_ControlTextRenderingUtil.FixTextRenderingDefault(Controls)
    End Sub
    ''' <summary>
    ''' Disposing and clearing the field means any later access to BrowserControl builds a fresh
    ''' browser; unregistering keeps the shared list limited to open forms.
    ''' </summary>
    Private Sub EH_HTMLHelpPopup_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        BrowserControl.Dispose()
        m_runtime_webbrowser = Nothing
        UnRegister(Me)
    End Sub

    Private Sub lblClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblClose.Click
        ' The Cancel result is set before closing so a caller that showed the form modally sees it
        ' as dismissed.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
        Me.Close()
    End Sub

    Private Sub lblBar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblBar.MouseDown
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left
                m_Dragging = True
                ' Screen coordinates are used instead of e.Location, which is relative to the
                ' label and would shift as the form moves.
                m_DragStart = Control.MousePosition
                m_FormStart = Me.Location
            Case Else
                m_Dragging = False
        End Select
    End Sub
    Private Sub lblBar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblBar.MouseMove
        If m_Dragging = False Then Return
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left
                ' Example: pressed at screen (100,100) with the form at (50,50); moving to
                ' (130,90) gives dx 30 and dy -10, placing the form at (80,40).
                Dim delta As Point = Control.MousePosition
                Dim dx As Integer = delta.X - m_DragStart.X
                Dim dy As Integer = delta.Y - m_DragStart.Y
                Me.Location = New Point(m_FormStart.X + dx, m_FormStart.Y + dy)
            Case Else
                ' Any other button held during the move ends the drag.
                m_Dragging = False
        End Select
    End Sub
    Private Sub lblBar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblBar.MouseUp
        m_Dragging = False
    End Sub

    Public Sub SetLocation(ByVal pt As Point)
        EH_FormPlacementUtil.CenterFormOnCursor(Me, True)
    End Sub

#Region "Static Registration"
    '// STATIC Registration system.
    Protected Shared m_help_forms As New List(Of EH_HtmlHelpPopup)
    Protected Shared Sub Register(ByVal nForm As EH_HtmlHelpPopup)
        m_help_forms.Add(nForm)
    End Sub
    Protected Shared Sub UnRegister(ByVal nForm As EH_HtmlHelpPopup)
        m_help_forms.Remove(nForm)
    End Sub
    Public Shared ReadOnly Property RegisteredForms() As List(Of EH_HtmlHelpPopup)
        Get
            Return m_help_forms
        End Get
    End Property
    ''' <summary>
    ''' Iterates over a copy because Close raises FormClosed, whose handler removes the form from
    ''' m_help_forms, and changing a list while enumerating it throws. Null or disposed entries are
    ''' skipped, and the shared list is emptied afterwards in every case.
    ''' </summary>
    Public Shared Sub CloseAllPopupDialogs()
        Dim l As New List(Of EH_HtmlHelpPopup)
        l.AddRange(m_help_forms)

        For Each form As EH_HtmlHelpPopup In l
            If (form Is Nothing) Then Continue For
            If (form.IsDisposed) Then Continue For
            form.Hide()
            form.Close()
        Next
        m_help_forms.Clear()
        l.Clear()
    End Sub
#End Region

    Public ReadOnly Property BrowserControl() As System.Windows.Forms.WebBrowser
        Get
            ' Created once per open form and reused for every later load.
            If (m_runtime_webbrowser IsNot Nothing) Then Return m_runtime_webbrowser

            m_runtime_webbrowser = New System.Windows.Forms.WebBrowser
            m_runtime_webbrowser.Dock = DockStyle.Fill
            m_runtime_webbrowser.AllowWebBrowserDrop = False
            pnlContent.Controls.Add(m_runtime_webbrowser)
            ' Index 0 is the top of the panel's z-order, so the Fill-docked browser is laid out
            ' after any other docked children and takes the space they leave.
            pnlContent.Controls.SetChildIndex(m_runtime_webbrowser, 0)

            Return m_runtime_webbrowser
        End Get
    End Property

    ''' <summary>
    ''' Returns False after a message box when the object has no help text. A source starting with
    ''' "GOTO:" in any letter case is treated as an address: the five prefix characters are removed
    ''' and the rest is navigated to, so "goto:help.html" becomes "help.html". Anything else is
    ''' shown as raw HTML.
    ''' </summary>
    Public Function LoadObject(ByVal obj As EH_DefinitionObject) As Boolean
        Dim help As String = obj.HtmlHelp_Source()
        ' Nothing compared with an Integer means zero, so this rejects both null and empty help
        ' strings.
        If (help Is Nothing OrElse help.Length = Nothing) Then
            MsgBox("We're sorry. Help is not yet available for this object", vbInformation, "Help: " & Me.Name)
            Return False
        End If
        If help.ToUpperInvariant.StartsWith("GOTO:") Then
            help = help.Substring(5)
            LoadRemoteHTML(help)
        Else
            LoadHTML(help)
        End If
        Return True
    End Function
    Public Sub LoadHTML(ByVal syntax As String)
        BrowserControl.DocumentText = syntax
    End Sub
    ''' <summary>
    ''' Renders the formatter's full page and shows it as document text.
    ''' </summary>
    Public Sub LoadHTML(ByVal syntax As EH_HtmlFormatter)
        LoadHTML(syntax.HtmlFormat)
    End Sub
    Public Sub LoadRemoteHTML(ByVal uri As String)
        BrowserControl.Navigate(uri)
    End Sub

End Class
End Namespace
