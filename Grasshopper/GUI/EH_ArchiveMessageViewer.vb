' Dialog that lists archive messages and version details in a ListView, one row per entry with a
' level label and an icon. Load adds the icons in the order no-message, warning, error, and
' LoadMessages and SetVersionMessage select them through image indices 0, 1 and 2.
Imports Grasshopper.Plugin
Imports Grasshopper.Archive

Namespace GUI
Public Class EH_ArchiveMessageViewer

  Private Sub ArchiveMessageViewer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)

    ' These three images must stay in this order, because rows pick their icons by position.
    Me.imgTypeIcons.Images.Add(My.Resources.NoRuntimeMessage)
    Me.imgTypeIcons.Images.Add(My.Resources.RuntimeWarning)
    Me.imgTypeIcons.Images.Add(My.Resources.RuntimeError)

  End Sub
  Private Sub EH_ArchiveMessageViewer_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    If e.KeyCode = Keys.Escape Then
      ' Setting DialogResult closes the form when it is shown modally.
      Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End If
  End Sub

  Public Sub LoadMessages(ByVal Messages As List(Of EH_ArchiveMessage))
    If Messages Is Nothing Then Return

    For Each AMES As EH_ArchiveMessage In Messages
      Dim LSTM As New ListViewItem

      ' A level outside these three leaves the row with empty text and the default image index.
      Select Case AMES.Type
        Case EH_ArchiveMessageLevel.Message
          LSTM.Text = "Info"
          LSTM.ImageIndex = 0
        Case EH_ArchiveMessageLevel.Warning
          LSTM.Text = "Warning"
          LSTM.ImageIndex = 1
        Case EH_ArchiveMessageLevel.Error
          LSTM.Text = "Error"
          LSTM.ImageIndex = 2
      End Select
      LSTM.SubItems.Add(AMES.Text)

      Me.lstMessages.Items.Add(LSTM)
    Next
  End Sub
  Public Sub SetVersionMessage(ByVal version As EH_Version)

    Dim v0 As New ListViewItem
    v0.Text = "Version"
    v0.ImageIndex = 0
    v0.SubItems.Add("Archive: " & version.StringFormat)
    Me.lstMessages.Items.Add(v0)

    Dim v1 As New ListViewItem
    v1.Text = "Version"
    v1.ImageIndex = 0
    v1.SubItems.Add("Plugin: " & EH_GrasshopperPlugin.CurrentVersion_WRMFORMAT.StringFormat)
    Me.lstMessages.Items.Add(v1)

  End Sub

End Class
End Namespace
