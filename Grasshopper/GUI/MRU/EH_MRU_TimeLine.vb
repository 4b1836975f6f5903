' Builds the recent-files timeline. CreatePanels splits the past into consecutive date spans,
' newest first, and PopulatePanels places one label per recorded file into the first span that
' contains its date. Each span then resizes to its content. SetupTimeline runs these steps in that
' order, because placing labels needs the spans and sizing needs the labels. A click on a label is
' raised again as MRU_BrowserFilePicked with the label's path.
Imports Grasshopper.Plugin

Namespace GUI.MRU
Public Class EH_MRU_TimeLine
  Inherits System.Windows.Forms.UserControl

  Protected m_span_panels As New List(Of EH_MRU_SpanPanel)
  Public Event MRU_BrowserFilePicked(ByVal sender As EH_MRU_TimeLine, ByVal path As String)

  Sub SetupTimeline()
    Me.CreatePanels()
    Me.PopulatePanels()
    For Each Rim As EH_MRU_SpanPanel In m_span_panels
      Rim.ContentResize()
    Next

  End Sub

  Protected Sub CreatePanels()
    m_span_panels.Clear()
    Dim CurrentSpan As EH_MRU_SpanPanel = Nothing

    Dim d0 As DateTime = DateTime.Today
    Dim d1 As DateTime = DateTime.Now

    ' After 3 AM the last hour gets its own panel; for example, at 14:25 'Just now' spans 13:25 to
    ' 14:25 and 'Today' shrinks to midnight to 13:25.
    If (d1 - d0).TotalHours > 3 Then
      d0 = New DateTime(d1.Year, d1.Month, d1.Day, d1.Hour - 1, d1.Minute, 0)
      AddPanel("Just now", d0, d1)
      d1 = d0
      d0 = DateTime.Today
    End If

    AddPanel("Today", d0, d1)

    ' Steps back one day at a time to this week's Monday and names each panel by weekday; on a
    ' Wednesday this adds Tuesday and Monday, and on a Monday it adds nothing.
    Do Until d0.DayOfWeek = DayOfWeek.Monday
      d1 = d0
      d0 = d0 - New TimeSpan(24, 0, 0)
      AddPanel(String.Format("{0}", d0.DayOfWeek), d0, d1)
    Loop

    d1 = d0
    d0 = d0 - New TimeSpan(7, 0, 0, 0)
    AddPanel("Last week", d0, d1)

    d1 = d0
    ' If d0 already falls on the 1st, the span is empty and AddPanel skips it.
    d0 = New DateTime(d0.Year, d0.Month, 1)
    AddPanel("This month", d0, d1)
    For i As Integer = 1 To 6
      d1 = d0
      If d0.Month > 1 Then
        d0 = New DateTime(d0.Year, d0.Month - 1, 1)
      Else
        d0 = New DateTime(d0.Year - 1, 12, 1)
      End If
      AddPanel(d0.ToString("MMMM"), d0, d1)
    Next
    AddPanel("Time immemorial", DateTime.MinValue, d0)

    Me.Controls.Clear()
    For Each spanPanel As EH_MRU_SpanPanel In m_span_panels
      Me.Controls.Add(spanPanel)
      ' Each panel goes to index 0, so the first and newest span ends at the highest index, which
      ' docks first and lands at the top.
      Me.Controls.SetChildIndex(spanPanel, 0)
    Next

  End Sub
  Protected Function AddPanel(ByVal tag As String, ByVal t0 As DateTime, ByVal t1 As DateTime) As Boolean
    ' Empty or reversed spans are rejected rather than shown.
    If t1 <= t0 Then Return False
    Dim npStamp As New EH_MRU_SpanPanel
    npStamp.SpanStart = t0
    npStamp.SpanEnd = t1
    npStamp.SpanTag = tag
    npStamp.Dock = DockStyle.Top

    ' The colour alternates by position in the list, starting with the lighter shade.
    If m_span_panels.Count Mod 2 = 0 Then
      npStamp.BackColor = Drawing.Color.FromArgb(250, 250, 250)
    Else
      npStamp.BackColor = Drawing.Color.FromArgb(240, 240, 240)
    End If

    m_span_panels.Add(npStamp)
    Return True
  End Function
  Protected Sub PopulatePanels()
    Dim MruList As Generic.SortedList(Of DateTime, String) = EH_InstanceServer.MRU_Server.Records

    If MruList Is Nothing Then Return
    If MruList.Count = 0 Then Return

    For i As Integer = 0 To MruList.Count - 1
      Dim nDate As DateTime = MruList.Keys(i)
      Dim nPath As String = MruList.Values(i)
      If String.IsNullOrEmpty(nPath) Then Continue For
      Dim nItem As New EH_MRU_Label
      nItem.Dock = DockStyle.Top
      Call nItem.SetFilePathAndDate(nPath, nDate)

      nItem.Font = Me.Font
      AddHandler nItem.MouseClick, AddressOf Label_MouseClick

      ' Panels are tested newest first, so a boundary date goes to the newer span; a date matching
      ' no span, such as one later than the moment the panels were built, leaves its label
      ' unshown.
      For Each spanPanel As EH_MRU_SpanPanel In m_span_panels
        If spanPanel.ContainsDate(nDate) Then
          spanPanel.Controls.Add(nItem)
          Exit For
        End If
      Next

    Next

  End Sub
  Private Sub Label_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Try
      ' Any exception is swallowed here, including one thrown by a handler of the event.
      RaiseEvent MRU_BrowserFilePicked(Me, DirectCast(sender, EH_MRU_Label).FilePath)
    Catch

    End Try
  End Sub

End Class
End Namespace
