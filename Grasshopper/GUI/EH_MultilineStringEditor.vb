Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Proxy

Namespace GUI

  ''' <summary>
  ''' Edits a list of values as text, one value per line. Each line stands for one proxy; lines
  ''' that changed are parsed again into new values of the target type.
  ''' </summary>
  Public Class EH_MultilineStringEditor
    Inherits UserControl

    ''' <summary>
    ''' ScrollState and SelectionState use this: Store saves a line number, and Restore moves the
    ''' caret back to it.
    ''' </summary>
    Public Enum EH_StateAction
      Store = 0
      Restore = 1
    End Enum

    ''' <summary>
    ''' Raised when setup receives Nothing, either as the target or as the list.
    ''' </summary>
    Public Event EditorGotBusted(ByVal sender As EH_MultilineStringEditor)
    Public Event SelectionChanged(ByVal sender As EH_MultilineStringEditor, ByVal value As IEH_GooProxy)

    Protected WithEvents txtLines As TextBox
    Protected m_target As IEH_Goo
    ''' <summary>
    ''' Line i of the box belongs to proxy i as long as the text is unchanged; GetProxyList rebuilds
    ''' this list from the text.
    ''' </summary>
    Protected m_proxies As New List(Of IEH_GooProxy)
    ''' <summary>
    ''' -1 means no line; only UpdateSelection changes it, so SelectionChanged fires once per
    ''' change.
    ''' </summary>
    Protected m_index As Integer = -1
    ''' <summary>
    ''' Both caches hold line numbers, not character positions.
    ''' </summary>
    Protected m_scroll_cache As Integer
    Protected m_selection_cache As Integer

    Public Sub New()
      txtLines = New TextBox() With {.Multiline = True, .AcceptsReturn = True, .WordWrap = False, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .BorderStyle = BorderStyle.None, .HideSelection = False}
      Controls.Add(txtLines)
    End Sub

#Region "Setup"
    ''' <summary>
    ''' The type new lines are parsed into. Without one the editor cannot work.
    ''' </summary>
    Public Sub SetTargetType(ByVal target As IEH_Goo)
      ' m_target is cleared even for Nothing, so GetProxyList then keeps only unchanged lines and
      ' AddItem does nothing.
      m_target = target
      If target Is Nothing Then
        RaiseEvent EditorGotBusted(Me)
        Return
      End If
      Dim probe As IEH_GooProxy = target.EmitProxy()
      ' When the target emits no proxy, or one that is not parsable, the box is read-only and the
      ' values can only be viewed.
      txtLines.ReadOnly = (probe Is Nothing OrElse Not probe.IsParsable)
    End Sub
    Public Sub SetProxyList(ByVal proxies As List(Of IEH_GooProxy))
      If proxies Is Nothing Then
        RaiseEvent EditorGotBusted(Me)
        Return
      End If
      ' A copy, so AddItem and DeleteItem never change the caller's list.
      m_proxies = New List(Of IEH_GooProxy)(proxies)
      ListToBox()
      ' With no lines this is clamped to -1.
      SelectedIndex = 0
    End Sub
#End Region

#Region "List and text"
    Protected Shared Function LineOf(ByVal proxy As IEH_GooProxy) As String
      If proxy Is Nothing Then Return String.Empty
      Dim s As String = proxy.FormatInstance()
      If s Is Nothing Then Return String.Empty
      ' Line breaks become spaces so each proxy fills exactly one line; otherwise one value would
      ' shift every later line off its proxy.
      Return s.Replace(vbCr, " ").Replace(vbLf, " ")
    End Function

    ''' <summary>
    ''' Writes one line per proxy into the text box.
    ''' </summary>
    Public Sub ListToBox()
      Dim lines As New List(Of String)
      For Each p As IEH_GooProxy In m_proxies
        lines.Add(LineOf(p))
      Next
      txtLines.Lines = lines.ToArray()
    End Sub

    ''' <summary>
    ''' Reads the text box back: unchanged lines keep their proxy, other non-empty lines become new
    ''' values of the target type.
    ''' </summary>
    Public Function GetProxyList() As List(Of IEH_GooProxy)
      Dim rc As New List(Of IEH_GooProxy)
      Dim lines() As String = txtLines.Lines
      For i As Integer = 0 To lines.Length - 1
        Dim line As String = lines(i)
        ' Matching is by position and uses the same formatting as ListToBox. Deleting a line in
        ' the text shifts the later lines, so they no longer match and are parsed again as new
        ' values.
        If i < m_proxies.Count AndAlso line = LineOf(m_proxies(i)) Then
          rc.Add(m_proxies(i))
          Continue For
        End If
        ' Blank lines are dropped, so the result can be shorter than the line count.
        If line.Trim().Length = 0 Then Continue For
        If m_target Is Nothing Then Continue For
        ' Duplicate gives each new value its own instance instead of the shared target.
        Dim p As IEH_GooProxy = m_target.Duplicate().EmitProxy()
        If p Is Nothing Then Continue For
        p.FromString(line)
        rc.Add(p)
      Next
      ' The rebuilt list replaces the old one, so later index lookups and comparisons follow the
      ' current text.
      m_proxies = rc
      Return rc
    End Function

    Public Sub AddItem(ByVal bSelect As Boolean)
      If m_target Is Nothing Then Return
      ' Typed changes are synchronized first, because ListToBox rewrites the box and would discard
      ' them.
      GetProxyList()
      m_proxies.Add(m_target.Duplicate().EmitProxy())
      ListToBox()
      If bSelect Then SelectedIndex = m_proxies.Count - 1
    End Sub
    Public Sub DeleteItem(ByVal index As Integer)
      GetProxyList()
      ' The index is checked against the synchronized list, from which blank lines have already
      ' been removed.
      If index < 0 OrElse index >= m_proxies.Count Then Return
      m_proxies.RemoveAt(index)
      ListToBox()
      ' Selects the line that moved into the removed slot, or the new last line; -1 once the list
      ' is empty.
      SelectedIndex = Math.Min(index, m_proxies.Count - 1)
    End Sub
#End Region

#Region "Selection and scrolling"
    ''' <summary>
    ''' The line of the caret; -1 when there are no lines.
    ''' </summary>
    Public Property SelectedIndex() As Integer
      Get
        Return m_index
      End Get
      Set(ByVal value As Integer)
        If txtLines.Lines.Length = 0 Then value = -1
        ' For example, value 9 with 5 lines becomes 4, and any value with no lines becomes -1.
        value = Math.Min(value, txtLines.Lines.Length - 1)
        If value >= 0 Then
          txtLines.SelectionStart = txtLines.GetFirstCharIndexFromLine(value)
          txtLines.SelectionLength = 0
        End If
        UpdateSelection(value)
      End Set
    End Property
    Protected Sub UpdateSelection(ByVal index As Integer)
      ' Returning early keeps an unchanged index from raising SelectionChanged again.
      If index = m_index Then Return
      m_index = index
      If index >= 0 AndAlso index < m_proxies.Count Then
        RaiseEvent SelectionChanged(Me, m_proxies(index))
      Else
        RaiseEvent SelectionChanged(Me, Nothing)
      End If
    End Sub
    ''' <summary>
    ''' The caret is read only after key and mouse releases; programmatic moves go through the
    ''' SelectedIndex setter.
    ''' </summary>
    Private Sub txtLines_SelectionMoved(ByVal sender As Object, ByVal e As EventArgs) Handles txtLines.KeyUp, txtLines.MouseUp
      If txtLines.Lines.Length = 0 Then
        UpdateSelection(-1)
      Else
        UpdateSelection(txtLines.GetLineFromCharIndex(txtLines.SelectionStart))
      End If
    End Sub

    Public Sub ScrollState(ByVal action As EH_StateAction)
      If action = EH_StateAction.Store Then
        ' The character under client point (1,1) gives the first visible line.
        m_scroll_cache = txtLines.GetLineFromCharIndex(txtLines.GetCharIndexFromPosition(New Point(1, 1)))
      Else
        ' A line that no longer exists, for example after a delete, is not restored.
        If m_scroll_cache < 0 OrElse m_scroll_cache >= txtLines.Lines.Length Then Return
        txtLines.SelectionStart = txtLines.GetFirstCharIndexFromLine(m_scroll_cache)
        txtLines.ScrollToCaret()
      End If
    End Sub
    Public Sub SelectionState(ByVal action As EH_StateAction)
      If action = EH_StateAction.Store Then
        m_selection_cache = m_index
      Else
        ' Only the caret is moved; m_index stays as it is and SelectionChanged is not raised.
        If m_selection_cache < 0 OrElse m_selection_cache >= txtLines.Lines.Length Then Return
        txtLines.SelectionStart = txtLines.GetFirstCharIndexFromLine(m_selection_cache)
        txtLines.SelectionLength = 0
      End If
    End Sub
#End Region

  End Class

End Namespace
