' Edits a numeric value bounded by editable lower and upper limits, using three numeric text
' boxes: numLower, numUpper and numValue. SetupValues records the starting limits and value, which
' the Original properties report, and loads the boxes with event handling switched off. When a
' limit box changes, its handler pushes the opposite limit away so that the limits stay at least
' ten scroll increments apart. It then re-bounds the value box and raises OnValueChanged if the
' value moved, or OnLimitsChanged if it did not. m_scroll_state holds the state captured when a
' limit scroll starts, so that each step of the drag is measured from the starting state.
Imports System.Windows.Forms

Namespace GUI

Partial Public Class EH_NumericScrollerValueEditor

#Region "Class Member Definitions"
    ''' <summary>
    ''' Holds a lower limit, an upper limit and a value. The copy constructor copies all three
    ''' fields.
    ''' </summary>
    Private Class EH_LimitedNumber
        Public Sub New()

        End Sub
        Public Sub New(ByVal lower As Double, ByVal upper As Double, ByVal value As Double)
            m_lower = lower
            m_upper = upper
            m_value = value
        End Sub
        Public Sub New(ByVal other As EH_LimitedNumber)
            m_lower = other.m_lower
            m_upper = other.m_upper
            m_value = other.m_value

        End Sub
        Public m_lower As Double = 0
        Public m_upper As Double = 0
        Public m_value As Double = 0
    End Class
    ''' <summary>
    ''' Limits and value as passed to SetupValues, after any swap. Later edits do not change them.
    ''' </summary>
    Private m_original As New EH_LimitedNumber()
    ''' <summary>
    ''' Snapshot taken when a scroll of either limit box begins and cleared when it ends. It is
    ''' Nothing outside a scroll.
    ''' </summary>
    Private m_scroll_state As EH_LimitedNumber
    ''' <summary>
    ''' While False, the ValueChanged handlers return at once. This stops SetupValues, or a handler
    ''' setting another box, from re-entering a handler or raising events.
    ''' </summary>
    Private b_ListenToEvents As Boolean = True

#End Region

#Region "Class Constructors"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub EH_NumericScrollerValueEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)
    End Sub

#End Region

#Region "Public Member Functions"

    Public Sub SetupValues(ByVal lower As Double, ByVal upper As Double, ByVal value As Double)

        ' Swaps reversed limits without a temporary. For example, lower 5 and upper 2 give lower
        ' 7, then upper 7-2=5, then lower 7-5=2.
        If lower > upper Then
            lower += upper
            upper = lower - upper
            lower -= upper
        End If

        m_original.m_lower = lower
        m_original.m_upper = upper
        m_original.m_value = value

        b_ListenToEvents = False
        ' The limit boxes get a fixed range of ±1e10, while the value box is bounded by the
        ' current limits.
        Me.numLower.Set(-10000000000.0R, 10000000000.0R, lower)
        Me.numUpper.Set(-10000000000.0R, 10000000000.0R, upper)
        Me.numValue.Set(lower, upper, value)
        b_ListenToEvents = True
    End Sub

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Applies the same setting to all three boxes so they show matching precision.
    ''' </summary>
    Public WriteOnly Property Decimals() As Integer
        Set(ByVal value As Integer)
            Me.numLower.Decimals = value
            Me.numUpper.Decimals = value
            Me.numValue.Decimals = value
        End Set
    End Property
    Public WriteOnly Property Increment() As Double
        Set(ByVal value As Double)
            Me.numLower.ScrollIncrement = value
            Me.numUpper.ScrollIncrement = value
            Me.numValue.ScrollIncrement = value
        End Set
    End Property
    Public Property LowerLimit() As Double
        Get
            Return Me.numLower.Value
        End Get
        Set(ByVal value As Double)
            Me.numLower.Value = value
        End Set
    End Property
    Public Property UpperLimit() As Double
        Get
            Return Me.numUpper.Value
        End Get
        Set(ByVal value As Double)
            Me.numUpper.Value = value
        End Set
    End Property
    Public Property Value() As Double
        Get
            Return Me.numValue.Value
        End Get
        Set(ByVal value As Double)
            Me.numValue.Value = value
        End Set
    End Property


    Public ReadOnly Property OriginalLowerLimit() As Double
        Get
            Return Me.m_original.m_lower
        End Get
    End Property
    Public ReadOnly Property OriginalUpperLimit() As Double
        Get
            Return Me.m_original.m_upper
        End Get
    End Property

    Public ReadOnly Property OriginalValue() As Double
        Get
            Return Me.m_original.m_value
        End Get
    End Property

#End Region

#Region "Private Member Functions"

    Private Sub numScroll_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles numLower.Enter, numUpper.Enter, numValue.Enter
        InvokeGotFocus(Me, e)
    End Sub
    ''' <summary>
    ''' Only the limit boxes take a snapshot. Scrolling the value box leaves m_scroll_state
    ''' unchanged.
    ''' </summary>
    Private Sub numScroll_OnScrollStart(ByVal sender As EH_NumericTextBox) Handles numLower.OnScrollStart, numUpper.OnScrollStart
        m_scroll_state = CurrentState()
    End Sub
    Private Sub numScroll_OnScrollEnd(ByVal sender As EH_NumericTextBox) Handles numLower.OnScrollEnd, numUpper.OnScrollEnd
        m_scroll_state = Nothing
    End Sub
    Private Function CurrentState() As EH_LimitedNumber
        Return New EH_LimitedNumber(Me.numLower.Value, Me.numUpper.Value, Me.numValue.Value)
    End Function
    ''' <summary>
    ''' Minimum gap kept between the limits: ten scroll increments of the value box. An increment of
    ''' 0.1 gives a gap of 1.0.
    ''' </summary>
    Private Function AtomicDomain() As Double
        Return 10.0 * Me.numValue.ScrollIncrement
    End Function
    ''' <summary>
    ''' Keeps the upper limit at least one AtomicDomain above the new lower limit. For example, with
    ''' upper 5.5, increment 0.1 and new lower 5, the candidate is 6 and max(5.5, 6) = 6, so upper
    ''' moves to 6.
    ''' </summary>
    Private Sub numLower_ValueChanged(ByVal sender As EH_NumericTextBox, ByVal e As EH_NumericTextBox.EH_ValueChangedEventArgs) Handles numLower.ValueChanged
        If Not b_ListenToEvents Then Exit Sub
        b_ListenToEvents = False

        Dim state As EH_LimitedNumber = CurrentState()
        Dim delta As EH_LimitedNumber

        Dim lower As Double = e.NewValue
        Dim upper As Double = e.NewValue + AtomicDomain()
        Dim value As Double = state.m_value

        ' During a scroll, the limit and value captured at scroll start are used instead of the
        ' current ones. If the drag is reversed, the pushed limit can therefore return toward its
        ' starting position and the value is restored.
        If m_scroll_state Is Nothing Then
            upper = Math.Max(state.m_upper, upper)
        Else
            upper = Math.Max(m_scroll_state.m_upper, upper)
            value = m_scroll_state.m_value
        End If

        ' The upper box is written only when the limit actually moved.
        If upper <> state.m_upper Then Me.numUpper.Value = upper
        Me.numValue.Set(lower, upper, value)

        delta = CurrentState()

        ' Comparing the value before and after shows whether re-bounding moved it, which decides
        ' the event raised.
        If delta.m_value <> state.m_value Then
            RaiseEvent OnValueChanged(Me, delta.m_lower, delta.m_upper, delta.m_value)
        Else
            RaiseEvent OnLimitsChanged(Me, delta.m_lower, delta.m_upper, delta.m_value)
        End If

        b_ListenToEvents = True
    End Sub
    ''' <summary>
    ''' Mirrors the lower handler and keeps the lower limit at least one AtomicDomain below the new
    ''' upper limit. For example, with upper 2, lower 1.5 and increment 0.1, lower becomes min(1.5,
    ''' 1) = 1.
    ''' </summary>
    Private Sub numUpper_ValueChanged(ByVal sender As EH_NumericTextBox, ByVal e As EH_NumericTextBox.EH_ValueChangedEventArgs) Handles numUpper.ValueChanged
        If Not b_ListenToEvents Then Exit Sub
        b_ListenToEvents = False

        Dim delta As EH_LimitedNumber
        Dim state As EH_LimitedNumber = CurrentState()

        Dim lower As Double = e.NewValue - AtomicDomain()
        Dim upper As Double = e.NewValue
        Dim value As Double = state.m_value

        If m_scroll_state Is Nothing Then
            lower = Math.Min(state.m_lower, lower)
        Else
            lower = Math.Min(m_scroll_state.m_lower, lower)
            value = m_scroll_state.m_value
        End If

        If lower <> state.m_lower Then Me.numLower.Value = lower
        Me.numValue.Set(lower, upper, value)

        delta = CurrentState()

        If delta.m_value <> state.m_value Then
            RaiseEvent OnValueChanged(Me, delta.m_lower, delta.m_upper, delta.m_value)
        Else
            RaiseEvent OnLimitsChanged(Me, delta.m_lower, delta.m_upper, delta.m_value)
        End If

        b_ListenToEvents = True
    End Sub
    ''' <summary>
    ''' Value edits leave the limits alone and only report the current three numbers.
    ''' </summary>
    Private Sub numValue_ValueChanged(ByVal sender As EH_NumericTextBox, ByVal e As EH_NumericTextBox.EH_ValueChangedEventArgs) Handles numValue.ValueChanged
        If Not b_ListenToEvents Then Exit Sub
        RaiseEvent OnValueChanged(Me, Me.numLower.Value, Me.numUpper.Value, Me.numValue.Value)
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Both events pass the editor followed by the lower limit, upper limit and value as they stand
    ''' after the change.
    ''' </summary>
    Public Event OnValueChanged(ByVal sender As EH_NumericScrollerValueEditor, _
                                ByVal lower As Double, _
                                ByVal upper As Double, _
                                ByVal value As Double)

    Public Event OnLimitsChanged(ByVal sender As EH_NumericScrollerValueEditor, _
                                    ByVal lower As Double, _
                                    ByVal upper As Double, _
                                    ByVal value As Double)

#End Region

End Class


End Namespace
