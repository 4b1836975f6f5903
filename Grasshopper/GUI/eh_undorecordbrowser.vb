' Dialog that lists the undo server's undo and redo records in two tree views. LoadUndoRecords
' fills both and starts every node collapsed.
Imports Grasshopper.Kernel.Undo


Namespace GUI
Public Class EH_UndoRecordBrowser

    Private Sub EH_UndoRecordBrowser_Load(sender As Object, e As EventArgs) Handles Me.Load
        EH_ControlTextRenderingUtil.FixTextRenderingDefault(Controls)
    End Sub

    Public Sub LoadUndoRecords(ByVal server As Grasshopper.Kernel.Undo.EH_UndoServer)
        server.PopulateTreeViewUndo(Me.tvwUndo)
        server.PopulateTreeViewRedo(Me.tvwRedo)
        Me.tvwUndo.CollapseAll()
        Me.tvwRedo.CollapseAll()
    End Sub

End Class
End Namespace
