Imports Grasshopper.Kernel

Namespace GUI

  ''' <summary>
  ''' One row of EH_ParamMenuManager: the nickname of a script variable, editable in place, and a
  ''' button that asks for the variable to be deleted.
  ''' </summary>
  Public Class EH_ParamMenuItem
    Inherits UserControl

    ''' <summary>
    ''' The item only asks; the owner has to remove the row and the variable.
    ''' </summary>
    Public Event ParamDeleteRequested(ByVal sender As EH_ParamMenuItem)
    Public Event ParamNameChanged(ByVal sender As EH_ParamMenuItem, ByVal nName As String)

    Protected WithEvents txtName As TextBox
    Protected WithEvents lblDelete As Label
    ''' <summary>
    ''' Stored for the owner only; nothing in this control reads it.
    ''' </summary>
    Protected m_param As IEH_Param
    ''' <summary>
    ''' The last committed name, which Escape and an empty entry restore.
    ''' </summary>
    Protected m_name As String = String.Empty

    Public Sub New()
      lblDelete = New Label() With {.Text = "X", .Dock = DockStyle.Right, .Width = 20, .TextAlign = ContentAlignment.MiddleCenter, .Cursor = Cursors.Hand, .ForeColor = SystemColors.ControlDark}
      txtName = New TextBox() With {.Dock = DockStyle.Fill, .BorderStyle = BorderStyle.FixedSingle}
      ' txtName is added first as Fill, so lblDelete is docked on the right before it.
      Controls.Add(txtName)
      Controls.Add(lblDelete)
    End Sub

    Public Property Param() As IEH_Param
      Get
        Return m_param
      End Get
      Set(ByVal value As IEH_Param)
        m_param = value
      End Set
    End Property

    Public Property ParamName() As String
      Get
        Return m_name
      End Get
      Set(ByVal value As String)
        ' Setting the name from code does not raise ParamNameChanged.
        If value Is Nothing Then value = String.Empty
        m_name = value
        txtName.Text = value
      End Set
    End Property

    ''' <summary>
    ''' A changed, non-empty name is reported when editing ends (Enter or leaving the box).
    ''' Escape or an empty name restores the old one.
    ''' </summary>
    Protected Sub CommitName()
      ' Trimmed before comparing: " a " against "a" raises nothing, and " b " commits "b" while
      ' the box still shows the spaces.
      Dim nName As String = txtName.Text.Trim()
      If nName.Length = 0 Then
        txtName.Text = m_name
        Return
      End If
      If nName = m_name Then Return
      ' m_name is updated before the event, so Enter followed by Leave reports the change only
      ' once.
      m_name = nName
      RaiseEvent ParamNameChanged(Me, nName)
    End Sub

    Private Sub txtName_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtName.KeyDown
      Select Case e.KeyCode
        Case Keys.Enter
          CommitName()
          ' Suppressing the key keeps Enter out of the single-line box.
          e.SuppressKeyPress = True
        Case Keys.Escape
          ' Escape reverts without an event, and the Leave that follows finds the name unchanged.
          txtName.Text = m_name
          e.SuppressKeyPress = True
      End Select
    End Sub
    Private Sub txtName_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles txtName.Leave
      CommitName()
    End Sub
    Private Sub txtName_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtName.GotFocus
      ' A click into the box is reported as focus of the whole row.
      OnGotFocus(e)
    End Sub

    Private Sub lblDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblDelete.Click
      RaiseEvent ParamDeleteRequested(Me)
    End Sub
    Private Sub lblDelete_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles lblDelete.MouseEnter
      lblDelete.ForeColor = Color.Red
    End Sub
    Private Sub lblDelete_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles lblDelete.MouseLeave
      lblDelete.ForeColor = SystemColors.ControlDark
    End Sub

  End Class

End Namespace
