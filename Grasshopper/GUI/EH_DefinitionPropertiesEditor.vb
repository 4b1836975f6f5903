Namespace GUI
Public Class EH_DefinitionPropertiesEditor
    ''' <summary>
    ''' Set by SetDefinitionProperties. The list, add and OK handlers all dereference it, so they
    ''' assume it is already set.
    ''' </summary>
    Protected m_ActiveProperties As Kernel.EH_DefinitionProperties

    Private Sub EH_DefinitionPropertiesEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)
    End Sub

    Private Sub EH_DefinitionPropertiesEditor_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Setting DialogResult on a modal form closes it, so Escape cancels without a dedicated
        ' button.
        If (e.KeyCode = Windows.Forms.Keys.Escape) Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Public Sub SetDefinitionProperties(ByVal Props As Kernel.EH_DefinitionProperties)
        Me.m_ActiveProperties = Props

        Me.Text = String.Format("Properties for {0}", Props.ProjectName)
        Me.txtProjectName.Text = Props.ProjectName
        ' The date is display-only: btnOK_Click never copies it back.
        Me.txtDate.Text = String.Format("{0} {1}", Props.[Date].ToLongDateString, Props.[Date].ToShortTimeString)
        Me.txtCopyright.Text = Props.CopyRight
        Me.txtDescription.Text = Props.Description

        Me.ReloadRevisionList()
    End Sub

    Private Sub ReloadRevisionList()
        ' The list holds the revision objects themselves, so removing the selected item removes
        ' that same instance from the collection.
        Me.lstRevisions.Items.Clear()
        For Each rv As Kernel.EH_DefinitionRevision In Me.m_ActiveProperties.Revisions
            Me.lstRevisions.Items.Add(rv)
        Next
    End Sub
    Private Sub lstRevisions_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstRevisions.SelectedIndexChanged
        If (Me.lstRevisions.SelectedItem Is Nothing) Then
            Me.txtRevisionTag.Text = ""
            Return
        End If

        Dim rv As Grasshopper.Kernel.EH_DefinitionRevision = Me.lstRevisions.SelectedItem
        Me.txtRevisionTag.Text = rv.Description
    End Sub
    Private Sub lstRevisions_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstRevisions.KeyDown
        If (Me.lstRevisions.SelectedItem Is Nothing) Then Return

        Select Case e.KeyCode
            Case Windows.Forms.Keys.Delete, Windows.Forms.Keys.Back
                ' The two style values combine to 2 Or 1 = 3, which is YesNoCancel, so only the
                ' Yes button deletes the tag.
                Dim sure As MsgBoxResult = MsgBox("Are you sure you want to delete" & vbCrLf & "the selected revision tag?", MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "Grasshopper Revision Manager")
                If (sure = MsgBoxResult.Yes) Then
                    Me.m_ActiveProperties.Revisions.Remove(Me.lstRevisions.SelectedItem)
                    Me.ReloadRevisionList()
                End If
        End Select
    End Sub

    Private Sub btnAddRevision_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddRevision.Click
        ' The revision is created before the dialog opens so that its date can be shown in the
        ' editor.
        Dim rv As New Kernel.EH_DefinitionRevision
        Dim dlg As New EH_RevisionEditor
        dlg.lblDate.Text = String.Format("Date: {0} {1}", rv.[Date].ToLongDateString, rv.[Date].ToShortTimeString)
        dlg.txtRevision.Text = "<Enter revision information here...>"

        EH_FormPlacementUtil.CenterFormOnCursor(dlg, True)

        Select Case dlg.ShowDialog(Me)
            Case Windows.Forms.DialogResult.OK
                rv.Description = dlg.txtRevision.Text
                Me.m_ActiveProperties.Revisions.Add(rv)
                Me.ReloadRevisionList()
        End Select
        ' Called after the text has been read, because a form shown with ShowDialog is not
        ' disposed when it closes.
        dlg.Dispose()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.m_ActiveProperties.ProjectName = Me.txtProjectName.Text
        Me.m_ActiveProperties.CopyRight = Me.txtCopyright.Text
        Me.m_ActiveProperties.Description = Me.txtDescription.Text

        ' Clearing and refilling from the list keeps the collection in the same order as the list.
        Me.m_ActiveProperties.Revisions.Clear()
        For Each rv As Kernel.EH_DefinitionRevision In Me.lstRevisions.Items
            Me.m_ActiveProperties.Revisions.Add(rv)
        Next

        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
End Namespace
