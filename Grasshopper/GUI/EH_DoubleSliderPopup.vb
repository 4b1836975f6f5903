' Edits a number slider's accuracy type, limits, value and display digits, and writes them back to
' the owning slider only in the OK handler. Setup copies the slider's state into the accuracy
' combo, the lower and upper boxes, a preview slider and a digits slider. From then on the
' controls keep each other consistent through their change events. Limit edits all pass through
' SetDomainValue, which keeps a minimum gap between the limits, updates the length box and clamps
' the preview slider. The value box and preview slider mirror each other, and a value outside the
' limits widens them.
#Region " Namespaces "
Imports Grasshopper.GUI.HTML
Imports Grasshopper.GUI.HTML.EH_HtmlFormatterPalette
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Specialized
Imports Grasshopper.Plugin
#End Region

Namespace GUI
    Public Class EH_DoubleSliderPopup

        ''' <summary>
        ''' The slider being edited. Setup assigns it, and the value and OK handlers use it without
        ''' checking for Nothing, so Setup must run before the dialog is used.
        ''' </summary>
        Protected m_Owner As EH_NumberSlider

#Region " Form Initialisation and Events "

        Private Sub EH_DoubleSliderPopup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            ' Applies the shared text rendering default to every child control once the form
            ' loads.
            EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)
        End Sub
        ''' <summary>
        ''' Cancelling the event stops the default help-cursor mode. An HTML help popup is built and
        ''' shown at the mouse position instead.
        ''' </summary>
        Private Sub EH_DoubleSliderPopup_HelpButtonClicked(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.HelpButtonClicked

            'Provide some help.
            e.Cancel = True
            '
            Dim formatter As New EH_HtmlFormatter
            formatter.Title = "Number slider popup"
            formatter.Description = "This dialog provides access to all the number " & _
                                    "slider properties. Note that all of these " & _
                                    "properties are also available through the " & _
                                    "slider menu. <BR> <BR>" & ControlChars.CrLf & _
                                    "<dl>" & ControlChars.CrLf & _
                                    "  <dt><b> Name </b></dt>" & ControlChars.CrLf & _
                                    "  <dd> The custom name of the slider object. </dd><BR>" & ControlChars.CrLf & _
                                    "  <dt><b> Limits </b></dt>" & ControlChars.CrLf & _
                                    "  <dd> The numeric limits (extremes) of the numeric " & _
                                    "domain. Note that the number of decimals in the " & _
                                    "limit scrollers depends on their magnitude. </dd><BR>" & ControlChars.CrLf & _
                                    "  <dt><b> Accuracy </b></dt>" & ControlChars.CrLf & _
                                    "  <dd> Sliders can either be floating point accurate or " & _
                                    "integer accurate. </dd><BR>" & ControlChars.CrLf & _
                                    "  <dt><b> Value </b></dt>" & ControlChars.CrLf & _
                                    "  <dd> The actual numeric value of the slider. This " & _
                                    "value is always contrained to the limits. </dd><BR> " & ControlChars.CrLf & _
                                    "</dl>"
            formatter.ContactURI = "contact@developer.example"
            formatter.AddRemark( _
                "This dialog can be opened through the slider menu or by double-clicking the slider object." _
                                 , Black, White)
            '
            Dim dialog As New EH_HtmlHelpPopup
            dialog.LoadHTML(formatter)
            dialog.SetLocation(Cursor.Position)
            ' The popup is shown non-modally and owned by the active window, so the slider dialog
            ' stays usable while help is open.
            dialog.Show(EH_InstanceServer.ActiveWindow)
        End Sub
        '
        Private Sub EH_DoubleSliderPopup_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
            ' Setting DialogResult closes a form shown with ShowDialog without running the OK
            ' handler, so the owner is left unchanged.
            If (e.KeyCode = Windows.Forms.Keys.Escape) Then
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            End If
        End Sub

#End Region

#Region " Form Methods "

        ''' <summary>
        ''' Combo index mapping used throughout this class: 0 floating point, 1 integers, 2 odd
        ''' numbers, 3 even numbers.
        ''' </summary>
        Public Sub Setup(ByVal Owner As EH_NumberSlider)
            ' Assigned first so that SetDomainValue, triggered by the numeric boxes' change events
            ' below, does not return early.
            m_Owner = Owner

            ' Choosing the combo index first runs cmbAccuracy_SelectedIndexChanged, so decimal
            ' places are set before the limit and value boxes are filled.
            Select Case Owner.SliderType
                Case EH_NumberSlider.EH_NumberSliderType.FloatingPoint
                    cmbAccuracy.SelectedIndex = 0
                Case EH_NumberSlider.EH_NumberSliderType.Integers
                    cmbAccuracy.SelectedIndex = 1
                Case EH_NumberSlider.EH_NumberSliderType.OddNumbers
                    cmbAccuracy.SelectedIndex = 2
                Case EH_NumberSlider.EH_NumberSliderType.EvenNumbers
                    cmbAccuracy.SelectedIndex = 3
            End Select

            numLower.Value = Convert.ToDecimal(Owner.MinValue(False))
            numUpper.Value = Convert.ToDecimal(Owner.MaxValue(False))
            numValue.Value = Convert.ToDecimal(Owner.SliderValue)
            ' 
            sldValue.Min = Owner.MinValue(False)
            sldValue.Max = Owner.MaxValue(False)
            sldValue.Value = Owner.SliderValue
            '
            sldDigits.Value = Owner.Digits
            ' Forces the digits handler to run, so the decimal places and slider format are
            ' applied even if Digits matches the slider's previous value.
            Me.sldDigits.OnValueChanged()
        End Sub

        ''' <summary>
        ''' Callers pass exactly one limit; min is handled when given, otherwise max. The other
        ''' limit is pushed away to keep a minimum gap. Example, integer accuracy: lower set to 10
        ''' with upper 10.5 gives 10.5 &lt; 11, so upper becomes 11.
        ''' </summary>
        Protected Sub SetDomainValue(Optional ByVal min As Double = Double.NaN, Optional ByVal max As Double = Double.NaN)
            If (Double.IsNaN(min) AndAlso Double.IsNaN(max)) Then
                Return
            End If
            If (m_Owner Is Nothing) Then
                Return
            End If

            ' Decimal with value 1 and scale 2, i.e. 0.01, the minimum gap for floating-point
            ' accuracy. Integers use 1; odd and even use 2.
            Dim num As Decimal = New Decimal(1, 0, 0, False, 2)
            Select Case Me.cmbAccuracy.SelectedIndex
                Case 1
                    num = Decimal.One
                Case 2
                    num = New Decimal(2)
                Case 3
                    num = New Decimal(2)
            End Select

            If Not Double.IsNaN(min) Then
                Me.numLower.Value = Convert.ToDecimal(min)
                If (Convert.ToDouble(Me.numUpper.Value) < (min + Convert.ToDouble(num))) Then
                    ' Writing numUpper re-enters this method through numUpper_ValueChanged with
                    ' max set. The recursion ends because the gap now passes the opposite check:
                    ' in the example, lower 10 is not greater than 11 - 1.
                    Me.numUpper.Value = (Convert.ToDecimal(min) + num)

                End If
            Else
                Me.numUpper.Value = Convert.ToDecimal(max)
                If (Convert.ToDouble(Me.numLower.Value) > (max - Convert.ToDouble(num))) Then
                    Me.numLower.Value = (Convert.ToDecimal(max) - num)

                End If
            End If

            ' Writing numLength runs numLength_ValueChanged, which recomputes the same upper
            ' value, so the chain stops there.
            Me.numLength.Value = (Me.numUpper.Value - Me.numLower.Value)
            Me.sldValue.Min = Convert.ToDouble(Me.numLower.Value)
            Me.sldValue.Max = Convert.ToDouble(Me.numUpper.Value)
            ' Clamps the preview slider into the new limits. OnValueChanged passes the clamped
            ' value to numValue through sldValue_ValueChanged.
            If (Me.sldValue.Value < Convert.ToDouble(Me.numLower.Value)) Then
                Me.sldValue.Value = Convert.ToDouble(Me.numLower.Value)
                Me.sldValue.OnValueChanged()
            End If

            If (Me.sldValue.Value > Convert.ToDouble(Me.numUpper.Value)) Then
                Me.sldValue.Value = Convert.ToDouble(Me.numUpper.Value)
                Me.sldValue.OnValueChanged()
            End If

            Me.sldValue.Refresh()
        End Sub

        ''' <summary>
        ''' Indices 1 to 3 are whole-number modes. They disable the digits slider, show no decimals
        ''' and round the value to an integer. The second Select then sets odd or even stepping and
        ''' snaps the value. Floating point re-enables digits and rounds the value to the digit
        ''' count.
        ''' </summary>
        Private Sub cmbAccuracy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAccuracy.SelectedIndexChanged
            Select Case Me.cmbAccuracy.SelectedIndex
                Case 1, 2, 3
                    Me.sldDigits.Enabled = False
                    Me.numLower.DecimalPlaces = 0
                    Me.numUpper.DecimalPlaces = 0
                    Me.numLength.DecimalPlaces = 0
                    Me.numValue.DecimalPlaces = 0
                    Me.numValue.Increment = Decimal.One
                    Me.numValue.Value = Convert.ToDecimal(EH_NumberSlider.MungeNumber(Convert.ToDouble(Me.numValue.Value), EH_NumberSlider.EH_NumberSliderType.Integers, 0))
                    Me.sldValue.NumericFormat = "#0"
                    Me.sldValue.Refresh()
                Case Else
                    Me.sldDigits.Enabled = True
                    Me.sldDigits.OnValueChanged()
                    Me.numValue.Value = Convert.ToDecimal(EH_NumberSlider.MungeNumber(Convert.ToDouble(Me.numValue.Value), EH_NumberSlider.EH_NumberSliderType.FloatingPoint, Convert.ToInt32(Me.sldDigits.Value)))
            End Select
            Select Case Me.cmbAccuracy.SelectedIndex
                Case 2
                    Me.numValue.Increment = New Decimal(2)
                    Me.numValue.Value = Convert.ToDecimal(EH_NumberSlider.MungeNumber(Convert.ToDouble(Me.numValue.Value), EH_NumberSlider.EH_NumberSliderType.OddNumbers, 0))
                Case 3
                    Me.numValue.Increment = New Decimal(2)
                    Me.numValue.Value = Convert.ToDecimal(EH_NumberSlider.MungeNumber(Convert.ToDouble(Me.numValue.Value), EH_NumberSlider.EH_NumberSliderType.EvenNumbers, 0))
            End Select
        End Sub
        ''' <summary>
        ''' Digits only affect floating-point accuracy. For example, 3 digits gives three decimal
        ''' places and the slider format "#0.000". Whole-number modes always use zero places.
        ''' </summary>
        Private Sub sldDigits_ValueChanged(ByVal sender As EH_Slider, ByVal nValue As Double, ByVal bIntermediate As Boolean) Handles sldDigits.ValueChanged
            If (Me.cmbAccuracy.SelectedIndex = 0) Then
                Dim dec As Integer = Convert.ToInt32(nValue)
                Me.numLower.DecimalPlaces = dec
                Me.numUpper.DecimalPlaces = dec
                Me.numValue.DecimalPlaces = dec
                Me.numLength.DecimalPlaces = dec
                Me.sldValue.NumericFormat = ("#0." & New String("0"c, dec))
                Me.sldValue.Refresh()
            Else
                Me.numLower.DecimalPlaces = 0
                Me.numUpper.DecimalPlaces = 0
                Me.numValue.DecimalPlaces = 0
                Me.numLength.DecimalPlaces = 0
                Me.sldValue.NumericFormat = "#0"
                Me.sldValue.Refresh()
            End If
        End Sub
        '
        Private Sub numLower_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numLower.ValueChanged
            ' Only min is passed, so max stays NaN and SetDomainValue treats this as a lower-limit
            ' change.
            Me.SetDomainValue(Convert.ToDouble(Me.numLower.Value))
        End Sub
        Private Sub numUpper_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numUpper.ValueChanged
            ' The named argument leaves min as NaN, which selects the upper-limit branch of
            ' SetDomainValue.
            Me.SetDomainValue(max:=Convert.ToDouble(Me.numUpper.Value))
        End Sub
        '
        Private Sub numLength_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numLength.ValueChanged
            ' A length edit keeps the lower limit and moves the upper one. It reaches
            ' SetDomainValue through numUpper's handler.
            Me.numUpper.Value = (Me.numLower.Value + Me.numLength.Value)

        End Sub
        '
        Private Sub numValue_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numValue.ValueChanged
            'Munge the current number.
            Dim nslType As EH_NumberSlider.EH_NumberSliderType = EH_NumberSlider.EH_NumberSliderType.FloatingPoint
            ' Digits are passed even for whole-number types; the rounding here mirrors the type
            ' chosen in the combo.
            Dim nslDigits As Integer = Convert.ToInt32(Me.sldDigits.Value)
            '
            Select Case Me.cmbAccuracy.SelectedIndex
                Case 1
                    nslType = EH_NumberSlider.EH_NumberSliderType.Integers
                Case 2
                    nslType = EH_NumberSlider.EH_NumberSliderType.OddNumbers
                Case 3
                    nslType = EH_NumberSlider.EH_NumberSliderType.EvenNumbers
            End Select
            Dim value As Decimal = Convert.ToDecimal(EH_NumberSlider.MungeNumber(Convert.ToDouble(Me.numValue.Value), nslType, nslDigits))
            If (Me.numValue.Value <> value) Then
                ' Writing the snapped value runs this handler again. On that pass the value
                ' already matches, so it proceeds without further writes.
                Me.numValue.Value = value
            End If

            'Fit the numeric domain.
            If (Me.numValue.Value < Me.numLower.Value) Then
                ' An out-of-range value widens the limits instead of being clamped. The limit
                ' handlers then update the preview slider's range.
                Me.numLower.Value = Me.numValue.Value
            End If
            If (Me.numValue.Value > Me.numUpper.Value) Then
                Me.numUpper.Value = Me.numValue.Value
            End If

            'Set slider value.
            If (Math.Abs(Me.sldValue.Value - Convert.ToDouble(Me.numValue.Value)) > 0.000000000001) Then
                Me.sldValue.Value = Convert.ToDouble(Me.numValue.Value)
            End If
            '
            Me.Text = String.Format("{0}: {1}", m_Owner.NickName, EH_NumberSlider.FormatNumber(Convert.ToDouble(Me.numValue.Value), nslType, nslDigits))
        End Sub
        '
        Private Sub sldValue_ValueChanged(ByVal sender As EH_Slider, ByVal nValue As Double, ByVal bIntermediate As Boolean) Handles sldValue.ValueChanged
            'Assign correctly rounded value to numeric controller.
            If (Math.Abs(Me.sldValue.Value - Convert.ToDouble(Me.numValue.Value)) > 0.000000000001) Then
                ' The slider's raw value goes into the box. The box's handler snaps it to the
                ' accuracy type and writes the snapped value back to the slider.
                Me.numValue.Value = Convert.ToDecimal(Me.sldValue.Value)
            End If
        End Sub
        '
        Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
            'Set all properties.
            Select Case Me.cmbAccuracy.SelectedIndex
                Case 1
                    m_Owner.SliderType = EH_NumberSlider.EH_NumberSliderType.Integers
                Case 2
                    m_Owner.SliderType = EH_NumberSlider.EH_NumberSliderType.OddNumbers
                Case 3
                    m_Owner.SliderType = EH_NumberSlider.EH_NumberSliderType.EvenNumbers
                Case Else
                    m_Owner.SliderType = EH_NumberSlider.EH_NumberSliderType.FloatingPoint
            End Select
            ' Uses the same False-argument form of MinValue and MaxValue that Setup reads from.
            m_Owner.MinValue(False) = Convert.ToDouble(Me.numLower.Value)
            m_Owner.MaxValue(False) = Convert.ToDouble(Me.numUpper.Value)
            ' Takes the value from the preview slider, which the value handler keeps equal to the
            ' snapped box value.
            m_Owner.SliderValue = Me.sldValue.Value
            m_Owner.Digits = Convert.ToInt32(Me.sldDigits.Value)
        End Sub

#End Region

    End Class
End Namespace
