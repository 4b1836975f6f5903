' Hosts an editable list of parameter rows and reports list changes to its owner through events.
' SetParams rebuilds the rows from a list, and the txtNewName box and lblAdd label ask the owner
' through ParamConstructor to build a new parameter before a row is added. Rows are kept in
' pnlContent, with each new one pushed to child index 0. SolveIndex turns that child order back
' into the order the rows were added. Rows forward delete, rename and focus requests here, and
' this class raises the public events.
Imports Grasshopper.Kernel

Namespace GUI
Public Class EH_ParamMenuManager


    Public Sub SetParams(ByVal list As List(Of IEH_Param))
        ' Rows are disposed from the end backwards, so each Dispose, which also takes the row out
        ' of the panel, leaves the lower indices valid.
        For i As Integer = pnlContent.Controls.Count - 1 To 0 Step -1
            pnlContent.Controls(i).Dispose()
        Next
        pnlContent.Controls.Clear()
        If (list.Count = 0) Then
            ' With no rows, AdjustHeight changes nothing, so an emptied list keeps the current
            ' height.
            Me.AdjustHeight()
            Exit Sub
        End If

        For Each P As IEH_Param In list
            Me.AddNewItem(P.NickName, P)
        Next
    End Sub
    Private Sub SetFocus()
        ' Gives GotFocus to this control whenever the user works with the text box, label or a
        ' row.
        If (Not Me.Focused) Then
            Dim a As New EventArgs
            Me.InvokeGotFocus(Me, a)
        End If
    End Sub

    Private Sub AdjustHeight()
        Dim clientHeight As Integer = pnlContent.ClientSize.Height
        ' The form grows only while the panel is at most 250 pixels tall; after that it stops
        ' growing.
        If (clientHeight > 250) Then Exit Sub
        If (pnlContent.Controls.Count = 0) Then Exit Sub
        ' New rows sit at child index 0 and dock at the top, so index 0 is the bottom row, and its
        ' Bottom edge is the content height.
        Dim contentHeight As Integer = pnlContent.Controls(0).Bottom

        ' Example: with a client height of 100 and a bottom row ending at 110, the control grows
        ' by 110 - 100 + 2 = 12 pixels.
        Me.Height = Me.Height + (contentHeight - clientHeight + 2)
    End Sub

    Private Function CreateItem(ByVal name As String, ByVal param As IEH_Param) As EH_ParamMenuItem
        ' Callers must pass a parameter, because ItemNameChanged writes the name back through
        ' sender.Param.
        ASSERT_Util.ASSERT(param IsNot Nothing, "ParamManager.CreateItem() should not be called with a null-reference")

        Dim N As New EH_ParamMenuItem
        N.Height = 22
        N.Dock = DockStyle.Top
        N.ParamName = name
        N.Param = param

        AddHandler N.ParamDeleteRequested, AddressOf ItemDeleteRequested
        AddHandler N.ParamNameChanged, AddressOf ItemNameChanged
        AddHandler N.GotFocus, AddressOf ItemGotFocus

        Return N
    End Function

    Private Function AddNewItem(ByVal name As String, ByVal param As IEH_Param) As EH_ParamMenuItem
        Dim N As EH_ParamMenuItem = CreateItem(name, param)

        pnlContent.Controls.Add(N)
        ' Top-docked controls stack in reverse child order, so putting the new row at index 0
        ' shows it below the existing rows.
        pnlContent.Controls.SetChildIndex(N, 0)

        Me.AdjustHeight()

        Return N
    End Function

    Private Function SolveIndex(ByVal item As EH_ParamMenuItem) As Integer
        ' Turns child order into the order the rows were added. Example: with three rows, the
        ' first row added is at child index 2, so 3 - 1 - 2 = 0.
        Return pnlContent.Controls.Count - 1 - pnlContent.Controls.IndexOf(item)
    End Function
    Private Sub ItemDeleteRequested(ByVal sender As EH_ParamMenuItem)
        Me.SetFocus()

        ' The index is worked out and the event raised before the row is removed, because removing
        ' it shifts the other rows' indices.
        Dim objArgs As New EH_UIParamEventArgs(sender, SolveIndex(sender))
        RaiseEvent ParamDeleted(Me, objArgs)

        pnlContent.Controls.Remove(sender)
        sender.Dispose()
    End Sub

#Region "Name manipulations"
    Private Sub ItemNameChanged(ByVal sender As EH_ParamMenuItem, ByVal nName As String)
        ' The new name is written to the parameter before ParamRenamed is raised, so handlers see
        ' the updated NickName.
        sender.Param.NickName = nName
        Dim objArgs As New EH_UIParamEventArgs(sender, SolveIndex(sender))
        RaiseEvent ParamRenamed(Me, objArgs)
    End Sub

    Private Sub ItemGotFocus(ByVal sender As Object, ByVal e As EventArgs)
        Me.SetFocus()
    End Sub
#End Region

    Private Sub txtNewName_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNewName.GotFocus
        Me.SetFocus()
        txtNewName.Text = ""
        txtNewName.ForeColor = SystemColors.WindowText
    End Sub
    Private Sub txtNewName_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNewName.LostFocus
        ' Leaving the box always puts back the grey placeholder, and RequestNewItem reads the
        ' ControlDark colour as "no name".
        txtNewName.Text = "<New Variable>"
        txtNewName.ForeColor = SystemColors.ControlDark
    End Sub

    Private Sub RequestNewItem()
        ' The grey placeholder text is no name.
        If (String.IsNullOrEmpty(txtNewName.Text) OrElse txtNewName.ForeColor = SystemColors.ControlDark) Then Exit Sub

        Dim args As New EH_UIParamConstructorEventArgs
        args.m_name = txtNewName.Text
        RaiseEvent ParamConstructor(Me, args)
        ' If no ParamConstructor handler supplies a parameter, no row is added.
        If (args.m_param Is Nothing) Then Exit Sub

        args.m_param.NickName = args.m_name
        Dim NItem As EH_ParamMenuItem = AddNewItem(args.m_name, args.m_param)
        ' The index is worked out after the row is added, so it equals the old row count.
        Dim nArgs As New EH_UIParamEventArgs(NItem, SolveIndex(NItem))
        RaiseEvent ParamCreated(Me, nArgs)
    End Sub

    Private Sub txtNewName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtNewName.KeyDown
        Me.SetFocus()

        Select Case (e.KeyCode)
            Case Keys.Enter, Keys.Enter
                RequestNewItem()
            Case Keys.Escape, Keys.Cancel
                ' Escape clears the box but keeps focus, so the placeholder stays away.
                txtNewName.Text = String.Empty
        End Select
    End Sub

    Private Sub lblAdd_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblAdd.MouseClick
        Me.SetFocus()
        If (e.Button = Windows.Forms.MouseButtons.Left) Then
            RequestNewItem()
        End If
    End Sub

#Region "Ui Events"
    Public Event ParamRenamed(ByVal sender As EH_ParamMenuManager, ByVal e As EH_UIParamEventArgs)
    Public Event ParamDeleted(ByVal sender As EH_ParamMenuManager, ByVal e As EH_UIParamEventArgs)
    Public Event ParamCreated(ByVal sender As EH_ParamMenuManager, ByVal e As EH_UIParamEventArgs)
    Public Event ParamConstructor(ByVal sender As EH_ParamMenuManager, ByVal e As EH_UIParamConstructorEventArgs)
#End Region

End Class
Public Class EH_UIParamConstructorEventArgs
    Public m_name As String
    Public m_param As IEH_Param = Nothing
    Public Sub New()

    End Sub
    Public Sub New(ByVal P As IEH_Param)
        m_param = P
    End Sub
End Class
Public Class EH_UIParamEventArgs
    Protected m_item As EH_ParamMenuItem
    Protected m_index As Integer

    Public Sub New(ByVal nItem As EH_ParamMenuItem, ByVal nIndex As Integer)
        m_item = nItem
        m_index = nIndex
    End Sub

    Public ReadOnly Property Item() As EH_ParamMenuItem
        Get
            Return m_item
        End Get
    End Property
    Public ReadOnly Property Index() As Integer
        Get
            Return m_index
        End Get
    End Property
End Class
End Namespace
