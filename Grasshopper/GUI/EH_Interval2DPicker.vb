' A user control that edits a 2D interval through four numeric boxes for the U and V bounds, and
' raises IntervalChanged only when an edit is committed. Any value change in a box marks the
' interval expired. Enter or End inside a box, or the box losing focus, then clears that mark and
' reports the interval rebuilt from the boxes. Assigning Interval also clears the mark, so
' programmatic loads are not reported.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Namespace GUI
Partial Public Class EH_Interval2DPicker
    Inherits System.Windows.Forms.UserControl

#Region " Events "
    Delegate Sub IntervalChangedEventHandler(ByVal sender As EH_Interval2DPicker, ByVal int As Grasshopper.Kernel.Types.EH_Interval2D)
    Event IntervalChanged As IntervalChangedEventHandler
    Sub OnIntervalChanged()
        RaiseEvent IntervalChanged(Me, Interval)
    End Sub
#End Region

#Region " Constructor "
    ''' <summary>
    ''' True once a box value has changed and not yet been reported or overwritten by the Interval
    ''' setter.
    ''' </summary>
    Private m_intervalexpired As Boolean = False

#End Region

#Region " Overridden Events "
    Private Sub EH_Interval2DPicker_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        EH_ControlTextRenderingUtil.FixTextRenderingDefault(Controls)
    End Sub
#End Region

#Region " Value properties and Methods "
    Public Property Interval() As Grasshopper.Kernel.Types.EH_Interval2D
        Get
            ' A new interval is built from the boxes on each read, in the order U min, U max, V
            ' min, V max.
            Return New Kernel.Types.EH_Interval2D(numUMin.Value, numUMax.Value, numVMin.Value, numVMax.Value)
        End Get
        Set(ByVal value As Grasshopper.Kernel.Types.EH_Interval2D)
            ' A Nothing interval resets all four boxes to zero.
            If (value Is Nothing) Then
                numUMin.Value = 0
                numUMax.Value = 0
                numVMin.Value = 0
                numVMax.Value = 0
            Else
                numUMin.Value = value.U0
                numUMax.Value = value.U1
                numVMin.Value = value.V0
                numVMax.Value = value.V1
            End If
            ' Writing the boxes above fires ValueChanged, which sets the flag. This reset undoes
            ' that, so the next commit does not report the assigned value back.
            m_intervalexpired = False
        End Set
    End Property
#End Region

#Region " Control Event Handling "
    Private Sub NumBox_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numUMin.ValueChanged, numUMax.ValueChanged, numVMin.ValueChanged, numVMax.ValueChanged
        m_intervalexpired = True
    End Sub
    Private Sub NumBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles numUMin.KeyDown, numUMax.KeyDown, numVMin.KeyDown, numVMax.KeyDown
        ' Enter or End reports only when a box has changed since the Interval setter last ran or the last report.
        If Not m_intervalexpired Then Exit Sub
        Select Case e.KeyCode
            Case Keys.End, Keys.Enter
                m_intervalexpired = False
                OnIntervalChanged()
        End Select

    End Sub
    Private Sub NumBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles numUMin.LostFocus, numUMax.LostFocus, numVMin.LostFocus, numVMax.LostFocus
        If (m_intervalexpired) Then
            m_intervalexpired = False
            OnIntervalChanged()
        End If
    End Sub
    Private Sub NumBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles numUMin.GotFocus, numUMax.GotFocus, numVMin.GotFocus, numVMax.GotFocus
        ' Raises GotFocus on the picker itself, so listeners see focus whenever any inner box
        ' receives it.
        InvokeGotFocus(Me, e)
    End Sub
#End Region

End Class
End Namespace
