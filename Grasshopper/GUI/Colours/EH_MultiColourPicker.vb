Imports Grasshopper.Kernel.Types

Namespace GUI.Colours

  ''' <summary>
  ''' A dialog for editing a list of colours: the palette shows the list, the picker edits the
  ''' active colours, Add and Remove change the list.
  ''' </summary>
  Public Class EH_MultiColourPicker
    Inherits Form

    Friend WithEvents Palette As EH_MultiColourPalette
    Friend WithEvents Picker As EH_ColourPicker
    Friend WithEvents btnAdd As Button
    Friend WithEvents btnRemove As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button

    Public Sub New()
      Palette = New EH_MultiColourPalette() With {.Dock = DockStyle.Top}
      Picker = New EH_ColourPicker() With {.Dock = DockStyle.Fill, .FieldSize = 100, .FieldOffsetX = 10, .FieldOffsetY = 10}

      Dim pnlButtons As New Panel() With {.Dock = DockStyle.Bottom, .Height = 32}
      btnAdd = New Button() With {.Text = "Add"}
      btnRemove = New Button() With {.Text = "Remove"}
      ' Setting DialogResult on a button lets a click close the form with that result when it is
      ' shown with ShowDialog.
      btnOK = New Button() With {.Text = "OK", .DialogResult = DialogResult.OK}
      btnCancel = New Button() With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
      btnAdd.SetBounds(4, 4, 60, 24)
      btnRemove.SetBounds(68, 4, 60, 24)
      btnOK.SetBounds(156, 4, 60, 24)
      btnCancel.SetBounds(220, 4, 60, 24)
      pnlButtons.Controls.AddRange(New Control() {btnAdd, btnRemove, btnOK, btnCancel})

      ' The picker, set to Fill, is added first because docking works from the last-added control
      ' back, so the button panel and palette take their edges before the picker fills what
      ' remains.
      Controls.Add(Picker)
      Controls.Add(Palette)
      Controls.Add(pnlButtons)
      AcceptButton = btnOK
      CancelButton = btnCancel
      ClientSize = New Size(284, 360)
      MinimizeBox = False
      MaximizeBox = False
      ShowInTaskbar = False
      ' With manual placement, the form opens at whatever Location the caller sets before showing
      ' it.
      StartPosition = FormStartPosition.Manual
      Text = "Colours"
    End Sub

    ''' <summary>
    ''' Replaces the palette's contents. A Nothing list leaves the palette empty and Nothing entries
    ''' are skipped, so the palette can end up with fewer colours than the list.
    ''' </summary>
    Public Sub RegisterColours(ByVal colours As List(Of EH_Colour))
      Palette.ClearBuckets()
      If colours IsNot Nothing Then
        For Each c As EH_Colour In colours
          If c IsNot Nothing Then Palette.AddColour(c.Value)
        Next
      End If
      RefreshPalette()
    End Sub
    ''' <summary>
    ''' Builds new EH_Colour objects from the palette colours.
    ''' </summary>
    Public Function GetColours() As List(Of EH_Colour)
      Dim rc As New List(Of EH_Colour)
      For Each c As Color In Palette.Colours
        rc.Add(New EH_Colour(c))
      Next
      Return rc
    End Function

    ''' <summary>
    ''' Runs after every change to the bucket list; the palette is docked to the top, so changing
    ''' its height also resizes the picker that fills the rest.
    ''' </summary>
    Protected Sub RefreshPalette()
      Palette.LayoutBuckets()
      Palette.Height = Palette.DesiredHeight()
      Palette.Invalidate()
    End Sub

    ''' <summary>
    ''' Only the first active bucket's colour is loaded; with none active, the picker keeps its
    ''' current colour.
    ''' </summary>
    Private Sub Palette_SelectionChanged(ByVal sender As EH_MultiColourPalette, ByVal e As EH_MultiColourPaletteEventArgs) Handles Palette.SelectionChanged
      Dim active As List(Of EH_ColourBucket) = Palette.ActiveBuckets()
      If active.Count > 0 Then Picker.SetColour(active(0).Colour, True)
    End Sub
    ''' <summary>
    ''' The event type is not checked, so buckets follow the picker while dragging too, and every
    ''' active bucket gets the same colour.
    ''' </summary>
    Private Sub Picker_ColourChanged(ByVal sender As EH_ColourPicker, ByVal e As EH_ColourPickerEventArgs) Handles Picker.ColourChanged
      For Each b As EH_ColourBucket In Palette.ActiveBuckets()
        b.Colour = e.NewColour
      Next
      Palette.Invalidate()
    End Sub
    ''' <summary>
    ''' Blanking first leaves the new bucket, holding the picker's current colour, as the only
    ''' active one.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAdd.Click
      Palette.BlankAllBuckets()
      Palette.AddColour(Picker.Colour).State = EH_ColourBucketState.Active
      RefreshPalette()
    End Sub
    Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRemove.Click
      Palette.RemoveSelected()
      RefreshPalette()
    End Sub

  End Class

End Namespace
