Namespace GUI

  ''' <summary>
  ''' Shared-only helper that runs a menu command from a key press by searching a menu tree for an
  ''' item whose shortcut matches and clicking it.
  ''' </summary>
  Public NotInheritable Class EH_MenuShortcutWrapper

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Only the first match in item order is clicked, so a duplicate shortcut deeper in the menu
    ''' never fires. Disabled or hidden top-level items are skipped together with their whole
    ''' submenu. Nested items are not filtered here.
    ''' </summary>
    Public Shared Function GenerateShortcutCommand(ByVal iKeys As Keys, ByVal iBase As ToolStrip) As Boolean

      For Each item As ToolStripItem In iBase.Items
        If Not item.Enabled Then Continue For
        If Not item.Visible Then Continue For
        If TypeOf item Is ToolStripMenuItem Then
          If EH_MenuShortcutWrapper.GenerateShortcutCommand(iKeys, DirectCast(item, ToolStripMenuItem)) Then
            Return True
          End If
        End If
      Next

      Return False

    End Function

    ''' <summary>
    ''' Depth-first search: the item's own ShortcutKeys, then its display-string fallback, then its
    ''' children.
    ''' </summary>
    Protected Shared Function GenerateShortcutCommand(ByVal iKeys As Keys, ByVal iItem As ToolStripMenuItem) As Boolean

      If iItem.ShortcutKeys = iKeys Then
        iItem.PerformClick()
        Return True
      End If

      ' Fallback for items that show Home, End, Page Up or Page Down as display text instead of
      ' holding them in ShortcutKeys. Only the bare key matches: Shift+Home is not equal to
      ' Keys.Home.
      Dim _sc As String = iItem.ShortcutKeyDisplayString
      If Not String.IsNullOrEmpty(_sc) Then

        ' Invariant upper-casing makes the comparison case-insensitive and independent of the
        ' current culture.
        Select Case _sc.ToUpperInvariant
          Case "HOME"
            If iKeys = Keys.Home Then
              iItem.PerformClick()
              Return True
            End If

          Case "END"
            If iKeys = Keys.End Then
              iItem.PerformClick()
              Return True
            End If

          Case "PGUP", "PG UP", "PAGE UP"
            If iKeys = Keys.PageUp Then
              iItem.PerformClick()
              Return True
            End If

          Case "PGDN", "PG DN", "PAGE DOWN"
            If iKeys = Keys.PageDown Then
              iItem.PerformClick()
              Return True
            End If
        End Select

      End If

      For Each item As ToolStripItem In iItem.DropDownItems
        If TypeOf item Is ToolStripMenuItem Then
          If EH_MenuShortcutWrapper.GenerateShortcutCommand(iKeys, DirectCast(item, ToolStripMenuItem)) Then
            Return True
          End If
        End If
      Next

      Return False

    End Function

  End Class

  ''' <summary>
  ''' Puts an editable text box into a drop-down. With bLockFocus, Commit and Cancel entries are
  ''' placed directly below it and the ancestor menus are disabled while editing.
  ''' </summary>
  Public Class EH_MenuTextBoxCollection

    Public Delegate Sub TextChangedEventHandler(ByVal sender As EH_MenuTextBoxCollection, ByVal nText As String)
    Public Event TextChanged As TextChangedEventHandler

    Public Delegate Sub KeyDownEventHandler(ByVal sender As EH_MenuTextBoxCollection, ByVal e As KeyEventArgs)
    Public Event KeyDown As KeyDownEventHandler

    Protected m_OriginalText As String
    ''' <summary>
    ''' Stays -1 until the text box is added. The Commit and Cancel inserts rely on the real index.
    ''' </summary>
    Protected m_ItemIndex As Integer = -1
    Protected m_TextItem As ToolStripTextBox
    Protected m_CommitItem As ToolStripMenuItem
    Protected m_CancelItem As ToolStripMenuItem
    Protected m_DropDown As ToolStripDropDown
    Protected m_LockFocus As Boolean

    Public Sub New(ByVal nDropDown As ToolStripDropDown, ByVal nText As String, ByVal bLockFocus As Boolean)

      m_OriginalText = nText
      m_DropDown = nDropDown

      m_TextItem = New ToolStripTextBox
      m_TextItem.Text = nText
      m_TextItem.BorderStyle = BorderStyle.FixedSingle

      AddHandler m_TextItem.GotFocus, AddressOf TextItemGotFocus
      AddHandler m_TextItem.TextChanged, AddressOf TextItemTextChanged
      AddHandler m_TextItem.KeyDown, AddressOf TextKeyDown
      AddHandler m_TextItem.TextBox.PreviewKeyDown, AddressOf TextPreviewKeyDown
      AddHandler nDropDown.PreviewKeyDown, AddressOf TextPreviewKeyDown

      m_LockFocus = bLockFocus

      ' Must happen before CreateCommitCancelItems, which inserts at this index + 1 and + 2 to get
      ' the order: text box, Commit, Cancel.
      m_ItemIndex = nDropDown.Items.Add(m_TextItem)

      ' The entries start disabled and are enabled when the text box gets focus.
      CreateCommitCancelItems(False)

    End Sub

    Public Property Width() As Integer
      Get
        Return m_TextItem.TextBox.Width
      End Get
      Set(ByVal value As Integer)
        ' Zero or negative widths are ignored and the current width is kept.
        If value <= 0 Then Return
        m_TextItem.TextBox.Width = value
      End Set
    End Property

    Public Property OriginalText() As String
      Get
        Return m_OriginalText
      End Get
      Set(ByVal value As String)
        m_OriginalText = value
      End Set
    End Property

    Public Property Text() As String
      Get
        If m_TextItem Is Nothing Then
          Return m_OriginalText
        Else
          Return m_TextItem.Text
        End If
      End Get
      Set(ByVal value As String)
        If m_TextItem Is Nothing Then Return
        m_TextItem.Text = value
      End Set
    End Property

    Public ReadOnly Property TextBoxItem() As ToolStripTextBox
      Get
        Return m_TextItem
      End Get
    End Property

    ''' <summary>
    ''' Returns the ToolStrip of every ancestor menu, nearest first. The list is empty when the
    ''' drop-down has no owner item.
    ''' </summary>
    Protected Function CascadingDropdowns() As List(Of ToolStrip)

      Dim _items As New List(Of ToolStrip)
      Dim _parent_item As ToolStripItem = m_DropDown.OwnerItem

      If _parent_item Is Nothing Then Return _items

      Do
        _items.Add(_parent_item.Owner)
        _parent_item = _parent_item.OwnerItem
      Loop While _parent_item IsNot Nothing

      Return _items

    End Function

    Private Sub CreateCommitCancelItems(ByVal bEnabled As Boolean)

      ' Without focus locking the entries are never created, so m_CommitItem and m_CancelItem stay
      ' Nothing. The null checks in the focus handler depend on this.
      If Not m_LockFocus Then Return

      If m_CommitItem Is Nothing Then
        m_CommitItem = New ToolStripMenuItem("Commit changes", My.Resources.Log_Check, AddressOf CommitItemClick)
        m_CommitItem.Enabled = bEnabled
        AddHandler m_CommitItem.MouseEnter, AddressOf CommitMouseEnter
        m_DropDown.Items.Insert(m_ItemIndex + 1, m_CommitItem)
      End If

      If m_CancelItem Is Nothing Then
        m_CancelItem = New ToolStripMenuItem("Cancel changes", My.Resources.Log_Error, AddressOf CancelItemClick)
        m_CancelItem.Enabled = bEnabled
        AddHandler m_CancelItem.MouseEnter, AddressOf CancelMouseEnter
        m_DropDown.Items.Insert(m_ItemIndex + 2, m_CancelItem)
      End If

    End Sub

    Private Sub TextItemGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

      If Not m_LockFocus Then Return

      ' Disabling every ancestor keeps the parent menus from reacting while typing. This leaves
      ' Commit and Cancel as the way to finish the edit.
      Dim parents As List(Of ToolStrip) = Me.CascadingDropdowns()
      For Each parent As ToolStrip In parents
        parent.Enabled = False
      Next

      CreateCommitCancelItems(False)

      If m_CommitItem IsNot Nothing Then m_CommitItem.Enabled = True
      If m_CancelItem IsNot Nothing Then m_CancelItem.Enabled = True

    End Sub

    Private Sub TextItemTextChanged(ByVal sender As Object, ByVal e As EventArgs)

      RaiseEvent TextChanged(Me, m_TextItem.Text)

    End Sub

    Private Sub TextKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)

      RaiseEvent KeyDown(Me, e)

    End Sub

    ''' <summary>
    ''' Under Mono the drop-down, and then the text box, take Enter and Escape as dialog keys that
    ''' close the menu. Marked as input keys they reach KeyDown.
    ''' </summary>
    Private Sub TextPreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs)
      If (e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Escape) AndAlso m_TextItem.Focused Then e.IsInputKey = True
    End Sub

    Private Sub CommitMouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
      m_CommitItem.Select()
    End Sub

    Private Sub CancelMouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
      m_CancelItem.Select()
    End Sub

    Private Sub CommitItemClick(ByVal sender As Object, ByVal e As System.EventArgs)

      ' Commit reaches listeners as a synthesized Enter key, so they handle it like Enter pressed
      ' in the box.
      TextKeyDown(m_TextItem, New KeyEventArgs(Keys.Enter))
      CloseEntireMenuStructure()

    End Sub

    Private Sub CancelItemClick(ByVal sender As Object, ByVal e As System.EventArgs)

      ' The text is restored before Enter is sent. This raises TextChanged, so listeners take the
      ' original value as the committed one.
      m_TextItem.Text = m_OriginalText
      TextKeyDown(m_TextItem, New KeyEventArgs(Keys.Enter))
      CloseEntireMenuStructure()

    End Sub

    Public Sub CloseEntireMenuStructure()
      m_DropDown.Hide()
      Dim _parents As List(Of ToolStrip) = Me.CascadingDropdowns()
      For Each _parent As ToolStrip In _parents
        _parent.Hide()
      Next
    End Sub

  End Class

  ''' <summary>
  ''' Same pattern for an arbitrary hosted control. Here the Commit and Cancel entries are always
  ''' created and only hidden when focus is not locked.
  ''' </summary>
  Public Class EH_MenuCustomControlCollection

    Public Delegate Sub KeyDownEventHandler(ByVal sender As EH_MenuCustomControlCollection, ByVal e As KeyEventArgs)
    Public Event KeyDown As KeyDownEventHandler

    Protected m_CustomItem As Control
    Protected m_CommitItem As ToolStripMenuItem
    Protected m_CancelItem As ToolStripMenuItem
    Protected m_DropDown As ToolStripDropDown
    Protected m_ItemIndex As Integer
    Protected m_LockFocus As Boolean
    Protected m_NumberBoxes As New List(Of NumericUpDown)

    Public Sub New(ByVal nDropDown As ToolStripDropDown, ByVal nControl As Control, ByVal bLockFocus As Boolean, ByVal bWidth As Integer)

      m_DropDown = nDropDown
      m_CustomItem = nControl

      Dim _item As New ToolStripControlHost(nControl)
      ' A positive width turns off AutoSize so the host keeps that width. Zero or less leaves the
      ' host sized to the control.
      If bWidth > 0 Then
        _item.AutoSize = False
        _item.Width = bWidth
        nControl.Width = bWidth
        ' Mono lays the drop-down out by the control's preferred size, which for a container is
        ' that of its children, and scales the control to the menu's larger font on the way. The
        ' control keeps its own font, and its size is made its minimum.
        nControl.Font = nControl.Font
        nControl.MinimumSize = nControl.Size
        nControl.Dock = DockStyle.Fill
      End If

      AddHandler m_CustomItem.KeyDown, AddressOf TextKeyDown
      AddHandler nDropDown.PreviewKeyDown, AddressOf DropDownPreviewKeyDown
      HookControl(nControl)

      m_LockFocus = bLockFocus

      m_ItemIndex = nDropDown.Items.Add(_item)
      CreateCommitCancelItems(False)

    End Sub

    Public ReadOnly Property Control() As Control
      Get
        Return m_CustomItem
      End Get
    End Property

    Public ReadOnly Property CommitItem() As ToolStripMenuItem
      Get
        Return m_CommitItem
      End Get
    End Property

    Public ReadOnly Property CancelItem() As ToolStripMenuItem
      Get
        Return m_CancelItem
      End Get
    End Property

    Protected Function CascadingDropdowns() As List(Of ToolStrip)

      Dim _items As New List(Of ToolStrip)
      Dim _parent_item As ToolStripItem = m_DropDown.OwnerItem

      If _parent_item Is Nothing Then Return _items

      Do
        _items.Add(_parent_item.Owner)
        _parent_item = _parent_item.OwnerItem
      Loop While _parent_item IsNot Nothing

      Return _items

    End Function

    Private Sub CreateCommitCancelItems(ByVal bEnabled As Boolean)
      If m_CommitItem Is Nothing Then
        m_CommitItem = New ToolStripMenuItem("Commit changes", My.Resources.Log_Check, AddressOf CommitItemClick)
        m_CommitItem.Enabled = bEnabled
        AddHandler m_CommitItem.MouseEnter, AddressOf CommitMouseEnter
        m_DropDown.Items.Insert(m_ItemIndex + 1, m_CommitItem)
      End If

      If m_CancelItem Is Nothing Then
        m_CancelItem = New ToolStripMenuItem("Cancel changes", My.Resources.Log_Error, AddressOf CancelItemClick)
        m_CancelItem.Enabled = bEnabled
        AddHandler m_CancelItem.MouseEnter, AddressOf CancelMouseEnter
        m_DropDown.Items.Insert(m_ItemIndex + 2, m_CancelItem)
      End If

      ' Because the entries always exist, CommitItem and CancelItem are non-null after
      ' construction even without focus locking.
      If Not m_LockFocus Then
        m_CommitItem.Visible = False
        m_CancelItem.Visible = False
      End If

    End Sub

    Private Sub ItemGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

      If Not m_LockFocus Then Return

      Dim parents As List(Of ToolStrip) = Me.CascadingDropdowns()
      For Each parent As ToolStrip In parents
        parent.Enabled = False
      Next

      CreateCommitCancelItems(True)

      If m_CommitItem IsNot Nothing Then m_CommitItem.Enabled = True
      If m_CancelItem IsNot Nothing Then m_CancelItem.Enabled = True

    End Sub

    ''' <summary>
    ''' Focus, clicks and keys go to the control's children (check boxes, text boxes, spin
    ''' buttons), so they are hooked too. A spin button takes neither focus nor MouseDown; the
    ''' text it changes tells of the edit.
    ''' </summary>
    Private Sub HookControl(ByVal nControl As Control)
      AddHandler nControl.GotFocus, AddressOf ItemGotFocus
      AddHandler nControl.MouseDown, AddressOf ItemGotFocus
      AddHandler nControl.TextChanged, AddressOf ItemGotFocus
      AddHandler nControl.PreviewKeyDown, AddressOf ItemPreviewKeyDown
      If TypeOf nControl Is NumericUpDown Then m_NumberBoxes.Add(DirectCast(nControl, NumericUpDown))
      For Each _child As Control In nControl.Controls
        HookControl(_child)
      Next
    End Sub

    Private Sub TextKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
      RaiseEvent KeyDown(Me, e)
    End Sub

    ''' <summary>
    ''' Under Mono a key that a control on a drop-down does not take as input is offered to every
    ''' menu item with a shortcut, which throws. Every key in the control is input.
    ''' </summary>
    Private Sub ItemPreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs)
      e.IsInputKey = True
    End Sub

    ''' <summary>
    ''' Under Mono the drop-down takes Escape as a dialog key and closes only itself, and the
    ''' control, which holds no focus there, never gets it. Once Cancel is offered, Escape does
    ''' what Cancel does; with only Close offered, what Close does. Enter, which the drop-down
    ''' takes as a click on the control's item that closes the menu, goes on to the control once
    ''' its number boxes have read their text, and reaches the listeners from here when the focus
    ''' is in a child, whose keys they don't get, or is outside the edited control (a check box or
    ''' list clicked in a drop-down takes no focus) while neither Commit nor Cancel is picked.
    ''' </summary>
    Private Sub DropDownPreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs)
      If e.KeyCode = Keys.Escape AndAlso m_CancelItem.Available AndAlso m_CancelItem.Enabled Then CancelItemClick(sender, e)
      If e.KeyCode = Keys.Escape AndAlso Not m_CancelItem.Available AndAlso m_CommitItem.Available AndAlso m_CommitItem.Enabled Then CommitItemClick(sender, e)
      If e.KeyCode <> Keys.Enter OrElse Not m_CommitItem.Available Then Return
      If Not m_CustomItem.ContainsFocus AndAlso (Not m_CommitItem.Enabled OrElse m_CommitItem.Selected OrElse m_CancelItem.Selected) Then Return
      e.IsInputKey = True
      ReadNumberBoxes()
      If Not m_CustomItem.Focused Then TextKeyDown(m_CustomItem, New KeyEventArgs(Keys.Enter))
    End Sub

    ''' <summary>
    ''' Under Mono a number box takes typed text only after its KeyDown, or once it loses the focus,
    ''' which stays in the menu when it hides, and a box whose DecimalPlaces was set again to the same
    ''' value takes the next text change as its own and never parses it. A number the box shows other
    ''' than its Value, as rounded for display, is taken now, within its Minimum and Maximum, so that
    ''' its ValueChanged, and what the control does on it, run first; other text is left to the box.
    ''' </summary>
    Private Sub ReadNumberBoxes()
      For Each _box As NumericUpDown In m_NumberBoxes
        Dim _typed As Decimal
        If Decimal.TryParse(_box.Text, _typed) AndAlso _typed <> Decimal.Round(_box.Value, _box.DecimalPlaces, MidpointRounding.AwayFromZero) Then
          _box.Value = Math.Max(_box.Minimum, Math.Min(_box.Maximum, _typed))
        Else
          _typed = _box.Value
        End If
      Next
    End Sub

    Private Sub CommitMouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
      m_CommitItem.Select()
    End Sub

    Private Sub CancelMouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
      m_CancelItem.Select()
    End Sub

    Private Sub CommitItemClick(ByVal sender As Object, ByVal e As System.EventArgs)

      ' The focus goes back to the canvas, as when a menu closes on Windows, so that a control that
      ' reports its edits once it loses the focus (the interval picker) does so now.
      ReadNumberBoxes()
      If m_CustomItem.ContainsFocus AndAlso Plugin.EH_InstanceServer.ActiveCanvas IsNot Nothing Then Plugin.EH_InstanceServer.ActiveCanvas.Focus()
      TextKeyDown(m_CustomItem, New KeyEventArgs(Keys.Enter))
      CloseEntireMenuStructure()

    End Sub

    Private Sub CancelItemClick(ByVal sender As Object, ByVal e As System.EventArgs)

      ' Unlike the text box version, nothing is restored here. Listeners receive Escape and must
      ' undo their own changes, typed ones too, which are read first so none is left to arrive later.
      ReadNumberBoxes()
      TextKeyDown(m_CustomItem, New KeyEventArgs(Keys.Escape))
      CloseEntireMenuStructure()

    End Sub

    Public Sub CloseEntireMenuStructure()
      m_DropDown.Hide()
      Dim _parents As List(Of ToolStrip) = Me.CascadingDropdowns()
      For Each _parent As ToolStrip In _parents
        _parent.Hide()
      Next
      ' Hide alone is followed by an explicit Close that reports AppClicked as the reason.
      m_DropDown.Close(ToolStripDropDownCloseReason.AppClicked)
    End Sub

  End Class

End Namespace
