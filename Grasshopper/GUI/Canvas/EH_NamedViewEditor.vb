' Edits the name, anchor and zoom of one named view in place, writing each change straight into
' the object given to LoadNamedView; until then every handler returns early. Zoom and anchor edits
' raise NamedViewChanged, while name edits only update the object. Enter and Escape in the name
' box go to the OK and Cancel buttons.
Imports System.Windows.Forms

Namespace GUI.Canvas
Public Class EH_NamedViewEditor

  'Fields
  Protected m_View As EH_NamedView
  Public Event NamedViewChanged(ByVal sender As EH_NamedViewEditor, ByVal nView As EH_NamedView)

  'Methods
  Private Sub EH_NamedViewEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)
    txtName.Select()
    txtName.SelectAll()
  End Sub
  Private Sub EH_NamedViewEditor_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    Select Case e.KeyCode
      Case Keys.Escape
        Me.DialogResult = DialogResult.Cancel
    End Select
  End Sub
  ''' <summary>
  ''' m_View is set before the controls are filled, so their change handlers run during loading and
  ''' write the shown values back into the view.
  ''' </summary>
  Public Sub LoadNamedView(ByVal nView As EH_NamedView)
    Me.m_View = nView
    Me.txtName.Text = nView.Name
    Me.txtAnchor.Text = String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:0.0}, {1:0.0}", nView.Anchor.X, nView.Anchor.Y)
    ' Zoom is shown as a percentage clamped to 5..1000, so 1.5 shows 150 and 0.02 shows 5, which
    ' the zoom handler stores back as 0.05.
    Dim z As Double = nView.Zoom * 100.0F
    z = Math.Min(z, 1000.0)
    z = Math.Max(z, 5.0)
    Me.numZoom.Value = Convert.ToDecimal(z)
  End Sub
  Public Sub OnNamedViewChanged()
    RaiseEvent NamedViewChanged(Me, Me.m_View)
  End Sub

  Private Sub numZoom_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numZoom.ValueChanged
    If (Me.m_View Is Nothing) Then Return
    Me.m_View.Zoom = 0.01F * Convert.ToSingle(numZoom.Value)
    Me.OnNamedViewChanged()
  End Sub
  Private Sub txtName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
    If (Me.m_View Is Nothing) Then Return
    Me.m_View.Name = Me.txtName.Text
    ' An empty box stores "unnamed" in the view while the text box itself stays empty.
    If (Me.m_View.Name.Length = 0) Then
      Me.m_View.Name = "unnamed"
    End If
  End Sub
  Private Sub txtName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtName.KeyDown
    Select Case e.KeyCode
      Case Keys.Enter, Keys.Return
        Me.btnOK.Select()
        Me.btnOK.PerformClick()
        e.Handled = True
      Case Keys.Escape, Keys.Cancel
        Me.btnCancel.Select()
        Me.btnCancel.PerformClick()
        e.Handled = True
    End Select
  End Sub
  Private Sub txtAnchor_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtAnchor.KeyDown
    Select Case e.KeyCode
      Case Keys.Enter, Keys.Return
        Me.ParseNewAnchor()
    End Select
  End Sub
  Private Sub txtAnchor_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAnchor.LostFocus
    Me.ParseNewAnchor()
  End Sub
  Private Sub ParseNewAnchor()
    If (Me.m_View Is Nothing) Then Return
    If (txtAnchor.Text.Length = 0) Then Return
    ' Expects exactly two comma-separated invariant-culture numbers, e.g. "12.5, -3"; any other
    ' count or an unparsable part turns the box red and leaves the anchor unchanged.
    Dim segs() As String = txtAnchor.Text.Split(",".ToCharArray, System.StringSplitOptions.RemoveEmptyEntries)
    If (segs.Length = 2) Then
      Dim x As Single = 0.0F
      Dim y As Single = 0.0F
      If (Not Single.TryParse(segs(0), System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, x)) Then
        txtAnchor.BackColor = System.Drawing.Color.Red
        Return
      End If
      If (Not Single.TryParse(segs(1), System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, y)) Then
        txtAnchor.BackColor = System.Drawing.Color.Red
        Return
      End If
      m_View.Anchor = New System.Drawing.PointF(x, y)
      ' The text is rewritten with one decimal while the anchor keeps full precision, so "1.26,2"
      ' stores (1.26, 2) but shows "1.3, 2.0".
      txtAnchor.Text = String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:0.0}, {1:0.0}", x, y)
    Else
      txtAnchor.BackColor = System.Drawing.Color.Red
      Return
    End If
    txtAnchor.BackColor = System.Drawing.SystemColors.Window
    Me.OnNamedViewChanged()
  End Sub

End Class
End Namespace
