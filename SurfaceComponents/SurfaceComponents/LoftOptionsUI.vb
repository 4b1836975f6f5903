' Edits loft options in a panel of controls. SetArgs loads an EH_LoftOptions into two checkboxes,
' a loft-type combo and a simplify combo with its number box, and each control's change handler
' writes the edited value back into the working object that GetArgs returns. The number box holds
' either a rebuild count or a refit tolerance, depending on the simplify selection. Focus on any
' child control is raised as focus on the panel itself.
Option Strict On

Imports System.Windows.Forms
Imports Grasshopper.GUI

Namespace SurfaceComponents
Public Class LoftOptionsUI

  '/////////////////////////////////////////////////////////////////////////////////////////////////////
  '/// Member Fields
  '/////////////////////////////////////////////////////////////////////////////////////////////////////
#Region "Member Fields"
  ''' <summary>
  ''' Working options that every change handler writes into. Until SetArgs runs, this is a
  ''' default-constructed instance, and GetArgs hands it out as is.
  ''' </summary>
  Protected m_args As New EH_LoftOptions
#End Region

  '/////////////////////////////////////////////////////////////////////////////////////////////////////
  '/// Constructors
  '/////////////////////////////////////////////////////////////////////////////////////////////////////
#Region "Constructors"
  Public Sub New()
    Me.InitializeComponent()
  End Sub
#End Region

  '/////////////////////////////////////////////////////////////////////////////////////////////////////
  '/// Methods
  '/////////////////////////////////////////////////////////////////////////////////////////////////////
#Region "Methods"
  Public Sub SetArgs(ByVal args As EH_LoftOptions)
    ' m_args is replaced before any control is touched. Setting Checked or SelectedIndex below can
    ' fire the change handlers, and their writes must land on the new object.
    m_args = New EH_LoftOptions(args)

    Me.chkAlign.Checked = args.AdjustSeams
    Me.chkClosed.Checked = args.ClosedLoft

    ' The combo order puts straight at index 4 and developable at 5. This must match the reverse
    ' mapping in cmbType_SelectedIndexChanged, or the loft type would flip on reload.
    Select Case args.LoftType
      Case RMA.Rhino.IArgsRhinoLoft.eLoftType.normal
        cmbType.SelectedIndex = 0
      Case RMA.Rhino.IArgsRhinoLoft.eLoftType.loose
        cmbType.SelectedIndex = 1
      Case RMA.Rhino.IArgsRhinoLoft.eLoftType.tight
        cmbType.SelectedIndex = 2
      Case RMA.Rhino.IArgsRhinoLoft.eLoftType.uniform
        cmbType.SelectedIndex = 3
      Case RMA.Rhino.IArgsRhinoLoft.eLoftType.developable
        cmbType.SelectedIndex = 5
      Case RMA.Rhino.IArgsRhinoLoft.eLoftType.straight
        cmbType.SelectedIndex = 4
    End Select

    ' SelectedIndex is set before numFit.Value. numFit_ValueChanged reads the simplify index to
    ' decide whether the box holds a count or a tolerance.
    Select Case args.LoftFit
      Case RMA.Rhino.IArgsRhinoLoft.eLoftSimplify.none
        cmbSimplify.SelectedIndex = 0
        lblFit.Text = "Unset"
        lblFit.Enabled = False
        numFit.Enabled = False
      Case RMA.Rhino.IArgsRhinoLoft.eLoftSimplify.rebuild
        cmbSimplify.SelectedIndex = 1
        lblFit.Text = "Count"
        lblFit.Enabled = True
        numFit.Enabled = True
        numFit.DecimalPlaces = 0
        numFit.Value = CDec(args.RebuildCount)
      Case RMA.Rhino.IArgsRhinoLoft.eLoftSimplify.refit
        cmbSimplify.SelectedIndex = 2
        lblFit.Text = "Tolerance"
        lblFit.Enabled = True
        numFit.Enabled = True
        numFit.DecimalPlaces = 4
        numFit.Value = CDec(args.RefitTolerance)
    End Select
  End Sub

  ''' <summary>
  ''' Returns the same working object, not a snapshot, so edits made after this call still reach the
  ''' caller's reference.
  ''' </summary>
  Public Function GetArgs() As EH_LoftOptions
    Return m_args
  End Function
#End Region

  '/////////////////////////////////////////////////////////////////////////////////////////////////////
  '/// Events
  '/////////////////////////////////////////////////////////////////////////////////////////////////////
#Region "Events"
  Private Sub chkClosed_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkClosed.CheckedChanged
    m_args.ClosedLoft = Me.chkClosed.Checked
  End Sub

  Private Sub chkAlign_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAlign.CheckedChanged
    m_args.AdjustSeams = Me.chkAlign.Checked
  End Sub

  Private Sub cmbType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbType.SelectedIndexChanged
    Select Case cmbType.SelectedIndex
      Case 0
        m_args.LoftType = RMA.Rhino.IArgsRhinoLoft.eLoftType.normal
      Case 1
        m_args.LoftType = RMA.Rhino.IArgsRhinoLoft.eLoftType.loose
      Case 2
        m_args.LoftType = RMA.Rhino.IArgsRhinoLoft.eLoftType.tight
      Case 3
        m_args.LoftType = RMA.Rhino.IArgsRhinoLoft.eLoftType.uniform
      Case 4
        m_args.LoftType = RMA.Rhino.IArgsRhinoLoft.eLoftType.straight
      Case 5
        m_args.LoftType = RMA.Rhino.IArgsRhinoLoft.eLoftType.developable
    End Select
  End Sub

  ''' <summary>
  ''' Switching modes reloads numFit from the stored count or tolerance. Each mode therefore keeps
  ''' its own value, for example switching refit to rebuild to refit restores the earlier tolerance.
  ''' </summary>
  Private Sub cmbSimplify_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSimplify.SelectedIndexChanged
    Select Case cmbSimplify.SelectedIndex
      Case 0
        m_args.LoftFit = RMA.Rhino.IArgsRhinoLoft.eLoftSimplify.none
        numFit.Enabled = False
        lblFit.Enabled = False
        ' With index 0 selected, the ValueChanged this raises stores nothing.
        numFit.Value = 0D
        lblFit.Text = "Unset"
      Case 1
        m_args.LoftFit = RMA.Rhino.IArgsRhinoLoft.eLoftSimplify.rebuild
        numFit.Enabled = True
        lblFit.Enabled = True
        numFit.Value = CDec(m_args.RebuildCount)
        numFit.DecimalPlaces = 0
        lblFit.Text = "Count"
      Case 2
        m_args.LoftFit = RMA.Rhino.IArgsRhinoLoft.eLoftSimplify.refit
        numFit.Enabled = True
        lblFit.Enabled = True
        numFit.DecimalPlaces = 4
        numFit.Value = CDec(m_args.RefitTolerance)
        lblFit.Text = "Tolerance"
    End Select
  End Sub

  ''' <summary>
  ''' Routes the box value by the simplify mode. The count and the tolerance share this one control.
  ''' </summary>
  Private Sub numFit_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numFit.ValueChanged
    Select Case cmbSimplify.SelectedIndex
      Case 0
        ' - Do nothing
      Case 1
        ' Rebuild counts below 2 are forced up to 2. For example, entering 1 resets the box to 2,
        ' which raises this handler again and stores CInt(2) through the Else branch.
        If Me.numFit.Value < 2D Then
          Me.numFit.Value = 2D
          m_args.RebuildCount = 2
        Else
          m_args.RebuildCount = CInt(numFit.Value)
        End If
      Case 2
        ' The decimal box value is stored as a Double tolerance shown with four decimal places.
        m_args.RefitTolerance = CDbl(numFit.Value)
    End Select
  End Sub

  ''' <summary>
  ''' Each child's GotFocus is re-raised as this control's GotFocus through Control.InvokeGotFocus.
  ''' Code listening on the panel therefore sees focus on any of its controls.
  ''' </summary>
  Private Sub chkClosed_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkClosed.GotFocus
    InvokeGotFocus(Me, e)
  End Sub
  Private Sub chkAlign_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAlign.GotFocus
    InvokeGotFocus(Me, e)
  End Sub
  Private Sub cmbType_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbType.GotFocus
    InvokeGotFocus(Me, e)
  End Sub
  Private Sub cmbSimplify_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSimplify.GotFocus
    InvokeGotFocus(Me, e)
  End Sub
  Private Sub numFit_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles numFit.GotFocus
    InvokeGotFocus(Me, e)
  End Sub

#End Region

  ''' <summary>
  ''' Runs once the control loads, over the child controls in Me.Controls.
  ''' </summary>
  Private Sub LoftOptionsUI_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    'Fix TextRenderingHint as fAntiAlias with no support for alpha channels,
    'causes grey fuzz.
    EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)
  End Sub
End Class
End Namespace
