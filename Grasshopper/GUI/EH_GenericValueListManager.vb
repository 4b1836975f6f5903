' Dialog for editing a list of goo proxies of one type. LoadValues passes the target type and the
' caller's list to the multiline list editor; if the editor raises EditorGotBusted at any point, a
' flag is set, the remaining load steps stop, and the Load handler warns and closes the form with
' Cancel. Selecting an item shows it in the property grid, and grid edits trigger a redraw of the
' editor text. OK empties the caller's list and refills it with the valid, non-null proxies from
' the editor, so the result is written back into the same list object that was passed in.
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports Grasshopper.Kernel.Types
Imports Grasshopper.GUI.Base
Imports Grasshopper.GUI.HTML
Imports Grasshopper.Plugin

Namespace GUI
Public Class EH_GenericValueListManager

  Sub New()


      ' Dieser Aufruf ist für den Designer erforderlich.
      InitializeComponent()

  End Sub

  ''' <summary>
  ''' The caller's list, kept so OK can write the edited result back into it; assigned only when
  ''' both editor setup calls finish without the failure flag being raised.
  ''' </summary>
  Protected m_list_ref As List(Of IEH_GooProxy)
  ''' <summary>
  ''' Raised by the editor's EditorGotBusted event and never reset, so one failure marks this
  ''' instance as unusable.
  ''' </summary>
  Private m_faulty_setup As Boolean = False

  ''' <summary>
  ''' LoadValues runs before the form is shown, so a failure during setup is already recorded here
  ''' and the dialog closes with Cancel before any editing can happen.
  ''' </summary>
  Private Sub EH_GenericValueListManager_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    'Probably doesn't need this, but peri? I want to clean up :-)
    If m_faulty_setup Then

      MessageBox.Show("An error occured while populating the Generic Value List Manager." + vbCrLf + "The editor will be closed immediately in order to avoid further problems.", "Generic Editor Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)

      Me.DialogResult = Windows.Forms.DialogResult.Cancel
      Me.Close()

      Exit Sub

    End If

    'Fix FUBAR text rendering
    EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)

  End Sub
  Private Sub EH_GenericValueListManager_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

    ' On a modal form, assigning DialogResult also closes it, so Escape acts as a cancel.
    If e.KeyCode = Keys.Escape Then Me.DialogResult = Windows.Forms.DialogResult.Cancel

  End Sub

  Public Sub LoadValues(ByVal Values As List(Of IEH_GooProxy), ByVal TypeInstance As IEH_Goo)

    ' The flag is checked after each editor call because the editor can raise EditorGotBusted
    ' during that call, and the remaining steps must then be skipped.
    Me.ListEditor.SetTargetType(TypeInstance)

    If m_faulty_setup Then

      Exit Sub

    Else

      Me.ListEditor.SetProxyList(Values)

      If m_faulty_setup Then

        Exit Sub

      End If

      m_list_ref = Values
      ' For example, a TypeName of "Number" produces the caption "Number value manager".
      Me.Text = String.Format("{0} value manager", TypeInstance.TypeName)

    End If

  End Sub

#Region "List Editor"
  Private Sub ListEditor_EditorGotBusted(ByVal sender As EH_MultilineStringEditor) Handles ListEditor.EditorGotBusted

    m_faulty_setup = True

  End Sub
  Private Sub ListEditor_SelectionChanged(ByVal sender As EH_MultilineStringEditor, ByVal value As IEH_GooProxy) Handles ListEditor.SelectionChanged

    ' Nothing is treated as no single selection, so the grid is emptied and disabled rather than
    ' left showing a stale item.
    If value Is Nothing Then

      propGrid.SelectedObject = Nothing
      propGrid.Enabled = False

    Else

      propGrid.SelectedObject = value
      propGrid.Enabled = True
      propGrid.ExpandAllGridItems()

    End If

  End Sub
#End Region
#Region "Property Grid"
  ''' <summary>
  ''' The grid changes the selected proxy object itself, so the editor text must be regenerated;
  ''' scroll and selection are stored first and restored afterwards so ListToBox does not reset the
  ''' view.
  ''' </summary>
  Private Sub propGrid_PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles propGrid.PropertyValueChanged

    Me.ListEditor.ScrollState(EH_MultilineStringEditor.EH_StateAction.Store)
    Me.ListEditor.SelectionState(EH_MultilineStringEditor.EH_StateAction.Store)
    Me.ListEditor.ListToBox()
    Me.ListEditor.ScrollState(EH_MultilineStringEditor.EH_StateAction.Restore)
    Me.ListEditor.SelectionState(EH_MultilineStringEditor.EH_StateAction.Restore)

  End Sub
#End Region
#Region "Buttons"
  Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click

    ' Clearing first means the result replaces the old contents instead of being appended; for
    ' example, three editor proxies with one invalid leave two items.
    m_list_ref.Clear()

    Dim ipl As List(Of IEH_GooProxy) = Me.ListEditor.GetProxyList
    If ipl IsNot Nothing Then

      If ipl.Count > 0 Then

        For Each p As IEH_GooProxy In ipl

          ' Nothing entries fall into this empty branch, so Valid is only read on real proxies.
          If p Is Nothing Then

          ElseIf p.Valid Then

            m_list_ref.Add(p)

          End If

        Next

      End If

    End If

    Me.DialogResult = Windows.Forms.DialogResult.OK

  End Sub
  Private Sub EH_GenericValueListManager_HelpButtonClicked(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.HelpButtonClicked

    ' Cancelling suppresses the default help-button behaviour so the custom HTML popup below is
    ' shown instead.
    e.Cancel = True

    Dim Formatter As New EH_HtmlFormatter
    Formatter.Title = "Generic list manager"
    Formatter.Description = "This window is the generic data viewer. Most parameters support direct viewing of their persistent data, and this is the window of choice. On the left you'll see the list of all data items. If the data is in a format which can be parsed from a String, you can manually edit the list. If you can't, then this list will be read-only. If you select a single item in the list on the left, its properties will be loaded on the right. Some of these might be editable, others are readonly."
    Formatter.ContactURI = "support@vendor.example"
    Formatter.AddRemark("Next to each entry you'll find the validity icon. If it's green, the item is valid and it will be included in the final list. Yellow and red items will not be included.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)
    Formatter.AddRemark("The order of items in the list can be changed by dragging the validity icons.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)

    Dim Popup As New EH_HtmlHelpPopup
    Popup.LoadHTML(Formatter)
    Popup.SetLocation(Cursor.Position)
    Popup.Show(EH_InstanceServer.ActiveWindow)

  End Sub
#End Region
#Region "ToolStrip"
  Private Sub btnNewItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewItem.Click

    Me.ListEditor.AddItem(True)

  End Sub
  Private Sub btnDeleteSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteSelection.Click

    Dim idx As Integer = Me.ListEditor.SelectedIndex
    ' A negative SelectedIndex means nothing is selected, so there is nothing to delete.
    If idx < 0 Then Exit Sub

    Me.ListEditor.DeleteItem(idx)

  End Sub
  Private Sub btnMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveUp.Click

  End Sub
  Private Sub btnMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveDown.Click

  End Sub
#End Region

End Class
End Namespace
