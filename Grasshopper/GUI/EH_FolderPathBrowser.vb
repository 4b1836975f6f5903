' A folder picker control made of a path text box and a browse button. Path reads and writes the
' text box directly, so the text box holds the only copy of the path. Any change to the text,
' typed or set in code, recolors it to show whether that directory exists. Changes to the
' control's Enabled and BackColor are passed down to the child controls.
Imports System.IO

Namespace GUI
Public Class EH_FolderPathBrowser

  Public Sub New()
    Me.InitializeComponent()
  End Sub

#Region "Default Properties"

  Public Property Path() As String
    Get
      Return Me.txtPath.Text
    End Get
    Set(ByVal Value As String)
      Me.txtPath.Text = Value
    End Set
  End Property

  ''' <summary>
  ''' Shown as the dialog's description when browsing; callers can replace it before the button is
  ''' clicked.
  ''' </summary>
  Protected m_BrowseText As String = "Set a Grasshopper component library search path."
  Public Property BrowseText() As String
    Get
      Return Me.m_BrowseText
    End Get
    Set(ByVal Value As String)
      Me.m_BrowseText = Value
    End Set
  End Property

#End Region

#Region "Event Handlers"

  ''' <summary>
  ''' This handler also runs when Path is assigned, including after the dialog returns, so every
  ''' route into the box is checked.
  ''' </summary>
  Private Sub txtPath_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtPath.TextChanged
    If System.IO.Directory.Exists(Me.txtPath.Text) Then
      Me.txtPath.ForeColor = SystemColors.ControlText
    Else
      Me.txtPath.ForeColor = Color.Red
    End If
  End Sub
  Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowse.Click
    Using fBrowser As New FolderBrowserDialog
    fBrowser.Description = m_BrowseText
    fBrowser.ShowNewFolderButton = True
    ' Starts the dialog at the current text, even when that text is not an existing folder.
    fBrowser.SelectedPath = Me.Path


    Dim RES As DialogResult = fBrowser.ShowDialog()
    ' On Cancel the existing path is left untouched.
    If RES = DialogResult.OK Then
      Me.Path = fBrowser.SelectedPath
    End If
    End Using
  End Sub

  Private Sub EH_FolderPathBrowser_EnabledChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.EnabledChanged
    Me.txtPath.Enabled = Me.Enabled
    Me.btnBrowse.Enabled = Me.Enabled
  End Sub

  Private Sub EH_FolderPathBrowser_BackColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.BackColorChanged
    Me.txtPath.BackColor = Me.BackColor
  End Sub

#End Region

End Class
End Namespace
