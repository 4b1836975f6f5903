' Places a form so its centre sits on the mouse cursor, the active editor window or the middle of
' the screen under the cursor. Each public method finds that centre and hands it to CenterForm,
' which sets the top-left corner and can clamp it to that screen's working area.
Imports System.Windows.Forms.Screen

Namespace GUI
  Public NotInheritable Class EH_FormPlacementUtil

#Region " private constructor"
    Private Sub New()

    End Sub
#End Region

#Region " form placement "
    Private Shared Sub CenterForm(ByVal F As Form, ByVal cx As Integer, ByVal cy As Integer, ByVal bLimitToScreen As Boolean)
      Dim wdt As Integer = CInt(0.5 * F.Width)
      Dim hgt As Integer = CInt(0.5 * F.Height)

      Dim x0 As Integer = cx - wdt
      Dim y0 As Integer = cy - hgt

      If bLimitToScreen Then

        Dim WA As Rectangle = FromPoint(Cursor.Position).WorkingArea

        ' Left and top limits are applied first and right and bottom limits last, so a form wider
        ' than the working area ends flush with its right edge. Example: area 0 to 1000, width
        ' 400, centre 950 gives x0 = 750, which is then clamped to 600.
        x0 = Math.Max(x0, WA.Left)
        y0 = Math.Max(y0, WA.Top)

        x0 = Math.Min(x0, WA.Right - F.Width)
        y0 = Math.Min(y0, WA.Bottom - F.Height)

      End If

      F.Location = New Point(x0, y0)
      Exit Sub
    End Sub
    Public Shared Sub CenterFormOnCursor(ByVal F As Form, ByVal bLimitToScreen As Boolean)
      Dim x0 As Integer = Cursor.Position.X
      Dim y0 As Integer = Cursor.Position.Y
      CenterForm(F, x0, y0, bLimitToScreen)
    End Sub
    Public Shared Sub CenterFormOnEditor(ByVal F As Form, ByVal bLimitToScreen As Boolean)
      Dim D As EH_DefinitionEditor = Plugin.EH_InstanceServer.ActiveWindow

      ' With no active editor, or a hidden one, the form is centred on the screen instead.
      If D Is Nothing Then CenterFormOnScreen(F, bLimitToScreen) : Exit Sub
      If Not D.Visible Then CenterFormOnScreen(F, bLimitToScreen) : Exit Sub

      Dim x0, y0 As Integer

      x0 = CInt(D.Left + 0.5 * D.Width)
      y0 = CInt(D.Top + 0.5 * D.Height)

      CenterForm(F, x0, y0, bLimitToScreen)
      Exit Sub

    End Sub
    Public Shared Sub CenterFormOnScreen(ByVal F As Form, ByVal bLimitToScreen As Boolean)
      Dim WA As Rectangle = FromPoint(Cursor.Position).WorkingArea

      Dim x0 As Integer = CInt(0.5 * (WA.Left + WA.Right))
      Dim y0 As Integer = CInt(0.5 * (WA.Top + WA.Bottom))

      CenterForm(F, x0, y0, bLimitToScreen)
      Exit Sub

    End Sub
#End Region

  End Class
End Namespace
