' Hosts an editable gradient in a form: a panel draws it and a property grid shows its selected
' grip. Mouse events on the panel are passed to the gradient, which does its own hit-testing and
' editing. The gradient then raises change and selection events, and those drive the repaints and
' the grid's selected object. The m_gradient field is the only shared state. The Gradient setter
' swaps event subscriptions so that only the current gradient can refresh the editor.
Imports System.Drawing
Imports System.Windows.Forms
Imports Grasshopper.Kernel.Gradient

Namespace GUI
Public Class EH_GradientEditor

#Region "Private fields"
#End Region

#Region "Constructors"
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region


    Private Sub EH_GradientEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)
    End Sub

    Protected m_gradient As New Grasshopper.Kernel.Gradient.EH_Gradient
    Public Property Gradient() As EH_Gradient
        Get
            Return m_gradient
        End Get
        Set(ByVal value As EH_Gradient)
            ' A null value becomes an empty gradient. If grips exist but none is selected, the
            ' first one is selected so the property grid has a grip to show.
            If value Is Nothing Then value = New EH_Gradient
            If value.Grips.Count > 0 AndAlso value.SelectedGrip Is Nothing Then value.SelectedGrip = value.Grips(0)
            ' Detaching before the swap stops a replaced gradient from refreshing this editor
            ' through stale handlers.
            DetachGradientHandlers()
            m_gradient = value
            ' Every assigned gradient has its Locked flag cleared, whatever it was before.
            m_gradient.Locked = False

            pnlGradient.Refresh()
            propGrip.SelectedObject = m_gradient.SelectedGrip

            AddHandler m_gradient.GradientChanged, AddressOf Gradient_Changed
            AddHandler m_gradient.SelectionChanged, AddressOf Gradient_SelectionChanged
        End Set
    End Property

    Private Sub DetachGradientHandlers()
        If m_gradient Is Nothing Then Return
        RemoveHandler m_gradient.GradientChanged, AddressOf Gradient_Changed
        RemoveHandler m_gradient.SelectionChanged, AddressOf Gradient_SelectionChanged
    End Sub

    ''' <summary>
    ''' Each event subscription keeps a delegate to this control, so the handlers are dropped on
    ''' disposal to release the gradient's hold on it.
    ''' </summary>
    Private Sub EH_GradientEditor_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        DetachGradientHandlers()
    End Sub

    ''' <summary>
    ''' Intermediate and final changes are treated the same, and both views are redrawn.
    ''' </summary>
    Private Sub Gradient_Changed(ByVal sender As EH_Gradient, ByVal bIntermediate As Boolean)
        pnlGradient.Refresh()
        propGrip.Refresh()
    End Sub
    Private Sub Gradient_SelectionChanged(ByVal sender As EH_Gradient, ByVal bSelected As EH_GradientGrip)
        pnlGradient.Refresh()
        propGrip.SelectedObject = bSelected
    End Sub

    Private Sub propGrip_SelectedGridItemChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.SelectedGridItemChangedEventArgs) Handles propGrip.SelectedGridItemChanged
        pnlGradient.Refresh()
    End Sub

    Private Sub pnlGradient_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlGradient.MouseDown
        ' Passes the same client rectangle that Paint renders into, so the gradient reads the
        ' mouse position against the layout it drew.
        If m_gradient IsNot Nothing Then m_gradient.MouseDown(pnlGradient.ClientRectangle, e.Location)
    End Sub
    Private Sub pnlGradient_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlGradient.MouseMove
        If m_gradient IsNot Nothing Then m_gradient.MouseMove(pnlGradient.ClientRectangle, e.Location)
    End Sub
    Private Sub pnlGradient_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlGradient.MouseUp
        If m_gradient IsNot Nothing Then m_gradient.MouseUp(pnlGradient.ClientRectangle, e.Location)
    End Sub
    Private Sub pnlGradient_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlGradient.Paint
        If m_gradient Is Nothing Then
            e.Graphics.Clear(pnlGradient.BackColor)
        Else
            ' Order matters because each layer paints over the previous one, which leaves the
            ' grips visible on top of the gradient.
            m_gradient.Render_Background(e.Graphics, pnlGradient.ClientRectangle)
            m_gradient.Render_Gradient(e.Graphics, pnlGradient.ClientRectangle)
            m_gradient.Render_Grips(e.Graphics, pnlGradient.ClientRectangle)
        End If
    End Sub
End Class
End Namespace
