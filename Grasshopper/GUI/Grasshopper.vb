Option Strict On
Option Explicit On
Imports System.Drawing, System.ComponentModel, System.Threading, System.Windows.Forms, System.Drawing.Drawing2D

Namespace GUI

  ''' <summary>
  ''' Custom Tooltip handler. Handles instantiation and placement logic.
  ''' </summary>
  Partial Public NotInheritable Class EH_Tooltip
#Region "Data Members"
    Protected Shared WithEvents m_AltTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Shared WinForms timer that polls the Alt key; its Tick runs on the UI thread, and
    ''' SetToolTipData sets its interval to 20 ms.
    ''' </summary>
    Protected Shared m_ToolTipForm As New EH_ToolTipForm
    Protected Shared m_Owner As Control
    ''' <summary>
    ''' Last location applied to the form; Adjust compares against it to skip redundant moves.
    ''' </summary>
    Protected Shared m_pPrev As Point
    Protected Shared m_Tag As Object
#End Region

#Region "Initialization, Cstor"
    Private Sub New()
      'This is a static class.
    End Sub
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Adjusts the current tooltip visible on screen.
    ''' </summary>
    Public Shared Sub Adjust()

      Dim pNow As Point = TooltipCorner()

      ' Moving the window only when the computed corner changes avoids repositioning it on every
      ' call.
      If pNow.X = m_pPrev.X AndAlso pNow.Y = m_pPrev.Y Then Return
      m_ToolTipForm.Location = pNow
      m_pPrev = pNow

    End Sub
    ''' <summary>
    ''' Hides the tooltip and forgets its owner and tag.
    ''' </summary>
    Public Shared Sub Clear()
      m_AltTimer.Enabled = False
      If m_ToolTipForm.Visible Then m_ToolTipForm.Hide()
      m_Owner = Nothing
      m_Tag = Nothing
    End Sub
    ''' <summary>
    ''' Clears the active tooltip when the Alt key is pressed.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Shared Sub AltTimerExpired(ByVal sender As Object, ByVal e As EventArgs) Handles m_AltTimer.Tick
      'Clear tooltip if alt is pressed.
      If Control.ModifierKeys = Keys.Alt Then Clear()
    End Sub
    ''' <summary>
    ''' Determine the correct corner location to show the current tooltip.
    ''' </summary>
    ''' <returns></returns>
    Protected Shared Function TooltipCorner() As Point
      ' Uses the bounds of the monitor under the cursor, so on multi-monitor setups the tooltip
      ' stays on that monitor.
      Dim rScreen As Rectangle = Screen.FromPoint(Cursor.Position).Bounds
      Dim rToolTip As Rectangle = m_ToolTipForm.Bounds
      ' Default is 30 px right of the cursor; when flipped it ends 20 px left of it. Example:
      ' cursor X 1900, width 350, screen right 1920: 2280 > 1920, so X = 1900 - 370 = 1530.
      rToolTip.X = Cursor.Position.X + 30
      If rToolTip.Right > rScreen.Right Then
        'Shift tooltip leftwards to remain within the view.
        rToolTip.X = Cursor.Position.X - (20 + rToolTip.Width)
      End If
      rToolTip.Y = Cursor.Position.Y + 30
      If rToolTip.Bottom > rScreen.Bottom Then
        'Shift tooltip upwards to remain within the view.
        rToolTip.Y = Cursor.Position.Y - (20 + rToolTip.Height)
      End If

      Return rToolTip.Location
    End Function
    ''' <summary>
    ''' Checks if tooltip is currently used for a certain Tag.
    ''' </summary>
    ''' <param name="test"></param>
    ''' <returns></returns>
    Public Shared Function IsTag(ByVal test As Object) As Boolean
      ' Reference comparison, so two distinct objects with equal values count as different tags;
      ' Nothing matches Nothing.
      Return (m_Tag Is test)
    End Function
    ''' <summary>
    ''' Checks if the tooltip is currently owned by this owner.
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function IsOwner(ByVal test As Control) As Boolean
      ' Reference comparison; passing Nothing returns True when there is no owner.
      Return (m_Owner Is test)
    End Function
    ''' <summary>
    ''' Sets tooltip data to be used to show the next tooltip.
    ''' </summary>
    ''' <param name="NewOwner">The requesting owner of the tooltip data. This is used to validate tooltip requests and expirations.</param>
    ''' <param name="tHeader">The header text to be shown.</param>
    ''' <param name="tDescription">The description text to be shown.</param>
    ''' <param name="tBlock">The regular text to be shown.</param>
    ''' <param name="bIcon">An optional Icon to be shown to the left of the header.</param>
    ''' <param name="bTypeIcon">Currently unused.</param>
    ''' <remarks></remarks>
    Public Shared Sub SetToolTipData(ByVal NewOwner As Control, Optional ByVal tHeader As String = Nothing, Optional ByVal tDescription As String = Nothing, Optional ByVal tBlock As String = Nothing, Optional ByVal bIcon As Image = Nothing, Optional ByVal bTypeIcon As Image = Nothing)
      Try
        ' A missing owner or a held Alt key clears the tooltip instead of showing one, so Alt also
        ' suppresses new tooltips.
        If NewOwner Is Nothing OrElse Control.ModifierKeys = Keys.Alt Then
          Clear()
          Return
        End If

        'Set the Alt key scanner interval.
        m_AltTimer.Interval = 20

        'Update display data.
        m_Owner = NewOwner

        'Suspend layout
        m_ToolTipForm.SuspendLayout()

        'Assign properties to UI Controls.
        m_ToolTipForm.ToolTipHeader = tHeader
        ' The layout pass runs again after ResumeLayout because measurements wrap at label widths
        ' that docking settles.
        m_ToolTipForm.ToolTipDescription = tDescription
        m_ToolTipForm.ToolTipBlock = tBlock
        m_ToolTipForm.ToolTipIcon = bIcon

        'Performs automatic layout based on the current layout data.
        m_ToolTipForm.ToolTipLayout()

        'Resume layout
        m_ToolTipForm.ResumeLayout()

        'Redo layout after resume.
        m_ToolTipForm.ToolTipLayout()

        'Perfom final layout (this comes last)
        m_ToolTipForm.PerformLayout()

        'Calculate ToolTip location
        m_pPrev = TooltipCorner()

        'Show the damn thing. This is actually where the form is instantiated for the first time.
        'This is very important since the invalidations do not happen before you see it.

        'Update placement
        m_ToolTipForm.Location = m_pPrev
        ' Show, focus and Alt polling start only on first appearance; later calls just update
        ' content and location.
        If Not m_ToolTipForm.Visible Then
          m_ToolTipForm.Show()

          'Temporarily steal focus for alt key processing.
          m_Owner.Focus()
          m_AltTimer.Enabled = True
        End If

      Catch ex As Exception
        ' Every exception is reported through the assert and swallowed, so tooltip errors never
        ' reach the caller.
        ASSERT_Util.ASSERT(False, "Tooltip logic threw an exception: " & ex.Message)
      End Try
    End Sub
    ''' <summary>
    ''' Gets or sets the current custom data of the tooltip.
    ''' Tags are used to associate tooltips to data.
    ''' If a call is placed for an object to become the owner of the tooltip,
    ''' and this data matches that which already is active, no new tooltip is shown.
    ''' </summary>
    Public Shared Property Tag() As Object
      Get
        Return m_Tag
      End Get
      Set(ByVal value As Object)
        m_Tag = value
      End Set
    End Property

#End Region

  End Class

  ''' <summary>
  ''' One-shot delay timer. DelayExpired is raised on a thread-pool thread, so handlers that touch
  ''' controls must marshal to the UI thread.
  ''' </summary>
  Public Class EH_TooltipDelayTracker
#Region "Data Members"
    Public Event DelayExpired(ByVal sender As EH_TooltipDelayTracker, ByVal e As EH_TooltipDelayTrackerEventArgs)
    Public Delegate Sub OnDelayExpired(ByVal sender As EH_TooltipDelayTracker, ByVal e As EH_TooltipDelayTrackerEventArgs)
    Protected m_timer As Threading.Timer
    Protected m_delay As Integer
    Protected m_track_start As Point
#End Region

#Region "Public Properties"
    Public Property Delay() As Integer
      Get
        Return m_delay
      End Get
      Set(ByVal value As Integer)
        ' Clamped to at least 1 ms, so zero or negative values never reach the timer as an
        ' infinite due time.
        m_delay = Math.Max(value, 1)
      End Set
    End Property

    Public ReadOnly Property TrackFrom() As Point
      Get
        Return m_track_start
      End Get
    End Property


#End Region

#Region "Public Methods"
    Public Sub [Stop]()
      SyncLock Me
        If m_timer IsNot Nothing Then
          ' A due time of -1 cancels a pending callback.
          m_timer.Change(-1, -1)
          m_timer.Dispose()
          m_timer = Nothing
        End If
      End SyncLock
    End Sub
    Public Sub Start()
      SyncLock Me
        ' Restarting cancels any pending expiry, so only the latest Start fires.
        [Stop]()
        ' Captured so handlers can compare it with the current cursor position to see whether the
        ' mouse moved.
        m_track_start = Cursor.Position
        ' The timer passes itself as the callback state. A period of -1 makes the timer fire once.
        m_timer = New Threading.Timer(AddressOf TimerExpire)
        m_timer.Change(m_delay, -1)
      End SyncLock
    End Sub
    Public Sub Start(ByVal nDelay As Integer)
      SyncLock Me
        [Stop]()
        Me.Delay = nDelay
        m_track_start = Cursor.Position
        m_timer = New Threading.Timer(AddressOf TimerExpire)
        m_timer.Change(m_delay, -1)
      End SyncLock
    End Sub
#End Region

#Region "Private Methods"
    Protected Sub TimerExpire(ByVal stateInfo As Object)
      Dim e As EH_TooltipDelayTrackerEventArgs
      SyncLock Me
        ' Callbacks from a timer that was since stopped or replaced are ignored.
        If stateInfo IsNot m_timer Then Return
        ' Stopping before raising leaves the tracker idle, so handlers may call Start again.
        [Stop]()
        e = New EH_TooltipDelayTrackerEventArgs(m_delay, m_track_start)
      End SyncLock
      RaiseEvent DelayExpired(Me, e)
    End Sub
#End Region

  End Class


End Namespace
