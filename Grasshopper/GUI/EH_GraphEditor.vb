' Lets the user edit a graph container in a dialog. SetGraph takes the graph returned by
' G.Duplicate, copies its X0, X1, Y0 and Y1 bounds into four numeric boxes, and shows the graph's
' proxy object in a property grid. Panel mouse events go to that graph. Panel resizes set its
' region, and box edits write its bounds back. Its GraphChanged event refreshes the panel and the
' grid. Callers read the result through Graph, and Escape sets DialogResult to Cancel.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Namespace GUI
Public Class EH_GraphEditor

    ''' <summary>
    ''' Holds the graph being edited. It stays Nothing until SetGraph succeeds, and each handler
    ''' below exits early while it is Nothing.
    ''' </summary>
    Protected m_graph As Kernel.Graphs.EH_GraphContainer = Nothing

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Calling the size handler on load swaps the 100 by 100 region set in SetGraph for the panel's
    ''' real client area.
    ''' </summary>
    Private Sub EH_GraphEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Fix the default text rendering on every control.
        EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)

        'Forcefully update the graph region.
        Call pnlGraph_SizeChanged(pnlGraph, e)

    End Sub

    Private Sub EH_GraphEditor_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If (e.KeyCode = Keys.Escape) Then
            DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    ''' <summary>
    ''' m_graph is cleared first, so a null G or a G without a Graph leaves the editor empty. The
    ''' boxes are also filled while m_graph is still Nothing, so their ValueChanged handlers exit
    ''' instead of writing into an older graph.
    ''' </summary>
    Public Sub SetGraph(ByVal G As Kernel.Graphs.EH_GraphContainer)
        m_graph = Nothing
        If (G Is Nothing) Then Exit Sub
        If (G.Graph Is Nothing) Then Exit Sub

        'Transfer basic properties.
        numX0.Value = G.X0
        numX1.Value = G.X1
        numY0.Value = G.Y0
        numY1.Value = G.Y1

        'Duplicate graph
        m_graph = G.Duplicate
        ' Placeholder region, replaced by pnlGraph_SizeChanged on load or resize.
        m_graph.Region = New RectangleF(0, 0, 100, 100)
        m_graph.LockGrips = False
        propGraph.SelectedObject = m_graph.Graph.EmitProxyObject

        'Hook up events
        AddHandler m_graph.GraphChanged, AddressOf GraphChanged


    End Sub
    Public ReadOnly Property Graph() As Kernel.Graphs.EH_GraphContainer
        Get
            Return m_graph
        End Get
    End Property

    Private Sub pnlGraph_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlGraph.SizeChanged
        If (m_graph Is Nothing) Then Exit Sub

        Dim rec As Rectangle = pnlGraph.ClientRectangle
        ' Shrinks each side by 5 pixels. For example, a 200 by 150 client area becomes the
        ' rectangle (5, 5, 190, 140).
        rec.Inflate(-5, -5)
        m_graph.Region = rec
    End Sub
    Private Sub pnlGraph_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlGraph.Paint
        ' Clearing and setting quality modes happen before the null check, so an empty editor
        ' still paints a blank panel.
        e.Graphics.Clear(pnlGraph.BackColor)

        e.Graphics.SmoothingMode = SmoothingMode.HighQuality
        e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
        e.Graphics.TextRenderingHint = TextRenderingHint.ClearTypeGridFit

        If (m_graph Is Nothing) Then Exit Sub
        m_graph.Render(e.Graphics, True)
    End Sub
    ''' <summary>
    ''' bIntermediate is ignored, so both views refresh on every change.
    ''' </summary>
    Private Sub GraphChanged(ByVal sender As Kernel.Graphs.EH_GraphContainer, ByVal bIntermediate As Boolean)
        pnlGraph.Refresh()
        propGraph.Refresh()
    End Sub

    Private Sub pnlGraph_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlGraph.MouseDown
        If (m_graph Is Nothing) Then Exit Sub
        ' The panel's mouse event is wrapped with a viewport built at point (0, 0), and Nothing is
        ' passed as the first argument.
        Dim args As New EH_CanvasMouseEvent(New Canvas.EH_Viewport(New Point(0, 0)), e)
        m_graph.RespondToMouseDown(Nothing, args)
    End Sub
    Private Sub pnlGraph_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlGraph.MouseMove
        If (m_graph Is Nothing) Then Exit Sub
        Dim args As New EH_CanvasMouseEvent(New Canvas.EH_Viewport(New Point(0, 0)), e)
        m_graph.RespondToMouseMove(Nothing, args)
    End Sub
    Private Sub pnlGraph_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlGraph.MouseUp
        If (m_graph Is Nothing) Then Exit Sub
        Dim args As New EH_CanvasMouseEvent(New Canvas.EH_Viewport(New Point(0, 0)), e)
        m_graph.RespondToMouseUp(Nothing, args)
    End Sub

    Private Sub numX0_ValueChanged(ByVal sender As EH_NumericTextBox, ByVal e As EH_NumericTextBox.EH_ValueChangedEventArgs) Handles numX0.ValueChanged
        If (m_graph Is Nothing) Then Exit Sub
        ' Skips the write and the repaint when the box already matches the graph.
        If (m_graph.X0 = e.NewValue) Then Exit Sub
        m_graph.X0 = e.NewValue
        pnlGraph.Refresh()
    End Sub
    Private Sub numX1_ValueChanged(ByVal sender As EH_NumericTextBox, ByVal e As EH_NumericTextBox.EH_ValueChangedEventArgs) Handles numX1.ValueChanged
        If (m_graph Is Nothing) Then Exit Sub
        If (m_graph.X1 = e.NewValue) Then Exit Sub
        m_graph.X1 = e.NewValue
        pnlGraph.Refresh()
    End Sub
    Private Sub numY0_ValueChanged(ByVal sender As EH_NumericTextBox, ByVal e As EH_NumericTextBox.EH_ValueChangedEventArgs) Handles numY0.ValueChanged
        If (m_graph Is Nothing) Then Exit Sub
        If (m_graph.Y0 = e.NewValue) Then Exit Sub
        m_graph.Y0 = e.NewValue
        pnlGraph.Refresh()
    End Sub
    Private Sub numY1_ValueChanged(ByVal sender As EH_NumericTextBox, ByVal e As EH_NumericTextBox.EH_ValueChangedEventArgs) Handles numY1.ValueChanged
        If (m_graph Is Nothing) Then Exit Sub
        If (m_graph.Y1 = e.NewValue) Then Exit Sub
        m_graph.Y1 = e.NewValue
        pnlGraph.Refresh()
    End Sub

End Class
End Namespace
