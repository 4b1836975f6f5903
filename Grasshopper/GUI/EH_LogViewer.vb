' A log dialog that renders the log as HTML in a lazily created web browser control, filtered by
' info, warning and error toggle buttons. Page creation is held back until the Load handler has
' run; after that, each toggle click rebuilds the page. Escape cancels and closes the dialog, and
' Save As writes a freshly built page with the same filters to a file.
Imports System.Windows.Forms.Design
Imports System.Windows.Forms
Imports Grasshopper.Kernel

Namespace GUI
  Public Class EH_LogViewer

    Private m_runtime_webbrowser As WebBrowser
    ''' <summary>
    ''' Creates the browser on first access and docks it to fill the form. It is moved to child
    ''' index 0, the front of the z-order, so it is docked last and takes the space other docked
    ''' controls leave.
    ''' </summary>
    Public ReadOnly Property BrowserControl() As WebBrowser
      Get
        If Not (m_runtime_webbrowser Is Nothing) Then Return m_runtime_webbrowser

        m_runtime_webbrowser = New WebBrowser()
        m_runtime_webbrowser.Dock = DockStyle.Fill
        m_runtime_webbrowser.AllowWebBrowserDrop = False
        Controls.Add(m_runtime_webbrowser)
        Controls.SetChildIndex(m_runtime_webbrowser, 0)

        Return m_runtime_webbrowser
      End Get
    End Property

    ''' <summary>
    ''' Stays True until Load has fixed text rendering, so CreateLog does nothing before then.
    ''' </summary>
    Protected m_preventcreation As Boolean = True

    Private Sub EH_LogViewer_Load(sender As Object, e As EventArgs) Handles MyBase.Load

      EH_ControlTextRenderingUtil.FixTextRenderingDefault(Controls)

      m_preventcreation = False
      CreateLog()

    End Sub
    Private Sub EH_LogViewer_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
      If (e.KeyCode = Keys.Escape) Then
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
      End If
    End Sub

    Protected Sub CreateLog()
      If (m_preventcreation) Then Return
      ' Each call rebuilds the whole page from the log server, using the current toggle states as
      ' filters.
      BrowserControl.DocumentText = EH_LogServer.CreateHTML(btnInfo.Checked, btnWarnings.Checked, btnErrors.Checked)
    End Sub

    Private Sub btnInfo_Click(sender As Object, e As EventArgs) Handles btnInfo.Click
      CreateLog()
    End Sub
    Private Sub btnWarnings_Click(sender As Object, e As EventArgs) Handles btnWarnings.Click
      CreateLog()
    End Sub
    Private Sub btnErrors_Click(sender As Object, e As EventArgs) Handles btnErrors.Click
      CreateLog()
    End Sub
    Private Sub btnSaveAs_Click(sender As Object, e As EventArgs) Handles btnSaveAs.Click

      Dim sfd As New SaveFileDialog
      sfd.Title = "Save Grasshopper log"
      sfd.FileName = "GrasshopperLog"
      sfd.Filter = "HTML document (*.html)|*.htm;*.html"


      Dim rc As DialogResult = sfd.ShowDialog()
      If (rc = System.Windows.Forms.DialogResult.OK) Then
        ' This writes the current filtered page, so only the kinds toggled on are saved (built anew:
        ' under Mono the browser's DocumentText reads back empty).
        Dim writer As New System.IO.StreamWriter(sfd.FileName)
        writer.Write(EH_LogServer.CreateHTML(btnInfo.Checked, btnWarnings.Checked, btnErrors.Checked))
        writer.Close()
      End If

    End Sub
  End Class
End Namespace
