Namespace GUI
''' <summary>
''' EH_NumericTextBox forms the core of the new, better looking and more versatile
''' Numeric Slider interface. It reimplements and extends the standard Windows TextBox
''' with a scrollable (mouse driven) Value field with constant formatting and 
''' handling of value limits.
''' </summary>
Public Class EH_NumericTextBox

  Public Event ValueChanged(ByVal sender As EH_NumericTextBox, ByVal e As EH_NumericTextBox.EH_ValueChangedEventArgs)
  Public Event OnScrollStart(ByVal sender As EH_NumericTextBox)
  Public Event OnScrollEnd(ByVal sender As EH_NumericTextBox)
  Public Sub OnValueChanged(ByVal newvalue As Double, ByVal oldvalue As Double, ByVal final As Boolean)
    RaiseEvent ValueChanged(Me, New EH_ValueChangedEventArgs(newvalue, oldvalue, final))
  End Sub

#Region "Properties + Initialization"
  ''' <summary>
  ''' Specifies the width of the scroll section in the control. 
  ''' The width left will be used for Text Editing and Displaying.
  ''' </summary>
  Protected m_scroll_width As Integer = 16
  ''' <summary>
  ''' A string containing a suffix for the numeric value.
  ''' </summary>
  Protected m_suffix As String = String.Empty
  ''' <summary>
  ''' A string containing a prefix for the numeric value.
  ''' </summary>
  Protected m_prefix As String = String.Empty
  ''' <summary>
  ''' The current numeric value contained in the control. Default 0.0.
  ''' </summary>
  Protected m_value As Decimal = 0
  ''' <summary>
  ''' Specifies the maximum number of decimals for formatting purposes.
  ''' </summary>
  Protected m_decimals As Integer = 2
  ''' <summary>
  ''' Minimum value for the control, default is 0.0.
  ''' CONSTRAINT: m_value >= m_lower_limit
  ''' </summary>
  Protected m_lower_limit As Decimal = 0.0
  ''' <summary>
  ''' Maximum value for the control, default is 100.0.
  ''' CONSTRAINT: m_value <= m_upper_limit
  ''' </summary>
  Protected m_upper_limit As Decimal = 100.0
  ''' <summary>
  ''' Default change that results from clicking the mouse on one half of the scroll
  ''' section. Default is 1.0
  ''' </summary>
  Protected m_scroll_increment As Decimal = 1.0
  ''' <summary>
  ''' A value between 1 and 100, the lower the value, the faster the scroll
  ''' rate at which the value is changed.
  ''' Default value is 5.
  ''' </summary>
  Protected m_scroll_damping As Integer = 5
  ''' <summary>
  ''' Determines the way in which the value increases and decreases when scrolling
  ''' (eg. linear or exponential).
  ''' </summary>
  Protected m_scroll_method As EH_Scroll_Method = EH_Scroll_Method.linear

  Private m_scroll_mode As Boolean = False
  Private m_scroll_begun As Boolean = False
  Private m_scroll_upwards As Boolean = False
  Private m_scroll_fast As Boolean = False
  Private m_prescroll_value As Decimal
  Private m_prescroll_pixel As Integer
  Private m_mouse_relation As EH_ScrollMouseRelation = EH_ScrollMouseRelation.None
#End Region

#Region "A: Getters / Setters"
  ''' <summary>
  ''' A string containing a suffix for the numeric value.
  ''' If it is null, it is converted to an empty string.
  ''' </summary>
  Public Property Suffix() As String
    Get
      Return Me.m_suffix
    End Get
    Set(ByVal value As String)
      If (value Is Nothing) Then Me.m_suffix = String.Empty Else Me.m_suffix = value
      Me.FormatTextBox()
    End Set
  End Property
  ''' <summary>
  ''' A string containing a prefix for the numeric value.
  ''' If it is null, it is converted to an empty string.
  ''' </summary>
  Public Property Prefix() As String
    Get
      Return Me.m_prefix
    End Get
    Set(ByVal value As String)
      If (value Is Nothing) Then Me.m_prefix = String.Empty Else Me.m_prefix = value
      Me.FormatTextBox()
    End Set
  End Property
  ''' <summary>
  ''' The current numeric value contained in the control. Default 0.0.
  ''' </summary>
  <System.ComponentModel.Category("Numeric Properties")> _
  Public Property Value() As Double
    Get
      Return Me.m_value
    End Get
    Set(ByVal newval As Double)
      ' Values are rounded to 10 decimals and then clamped. The lower limit is applied last, so it
      ' wins if the limits cross.
      newval = Math.Round(newval, 10) 'avoids possible rounding error
      newval = Math.Min(newval, Me.m_upper_limit)
      newval = Math.Max(newval, Me.m_lower_limit)
      ' An unchanged value still reformats the text, so typed text such as "1.0" is restored to
      ' the standard format, and no event is raised.
      If (Me.m_value = newval) Then Me.FormatTextBox() : Return

      Dim old_value As Decimal = Me.m_value
      Me.m_value = newval
      ' While scroll mode is on, the mouse handlers repaint the panel themselves.
      If Not Me.m_scroll_mode Then Me.RefreshScrollPanel()
      Me.FormatTextBox()
      ' IsFinal is always True here, even for values set while dragging.
      OnValueChanged(newval, old_value, True)
    End Set
  End Property
  ''' <summary>
  ''' Minimum value for the control, default is 0.0.
  ''' CONSTRAINT: m_value >= m_lower_limit
  ''' </summary>
  <System.ComponentModel.Category("Numeric Properties")> _
   Public Property LowerLimit() As Double
    Get
      Return Me.m_lower_limit
    End Get
    Set(ByVal value As Double)
      Me.m_lower_limit = value
      ' Goes through the Value setter so the text and the event stay in step with the new limit.
      Me.Value = Math.Max(Me.Value, Me.m_lower_limit)
    End Set
  End Property
  ''' <summary>
  ''' Maximum value for the control, default is 100.0.
  ''' CONSTRAINT: m_value <= m_upper_limit
  ''' </summary>
  <System.ComponentModel.Category("Numeric Properties")> _
    Public Property UpperLimit() As Double
    Get
      Return Me.m_upper_limit
    End Get
    Set(ByVal value As Double)
      Me.m_upper_limit = value
      Me.Value = Math.Min(Me.Value, Me.m_upper_limit)
    End Set
  End Property
  ''' <summary>
  ''' Sets up lower and upper limit and the initial value of the control
  ''' without checking for Constraints
  ''' </summary>
  ''' <param name="l_limit">Lower Limit</param>
  ''' <param name="u_limit">Upper Limit</param>
  ''' <param name="v_value">Initial Value</param>
  Public Sub [Set](ByVal l_limit As Double, ByVal u_limit As Double, ByVal v_value As Double)
    ' Reversed limits are swapped, so Set(10, 0, 5) gives limits 0 to 10 and a value of 5.
    Me.m_lower_limit = Math.Min(l_limit, u_limit)
    Me.m_upper_limit = Math.Max(l_limit, u_limit)
    Me.Value = v_value
  End Sub
  ''' <summary>
  ''' Specifies the maximum number of decimals for formatting purposes.
  ''' </summary>
  <System.ComponentModel.Category("Appearance")> _
  Public Property Decimals() As Integer
    Get
      Return Me.m_decimals
    End Get
    Set(ByVal value As Integer)
      ' Decimals is kept between 0 and 16.
      value = Math.Max(value, 0)
      value = Math.Min(value, 16)
      ' Returns early when unchanged to avoid needless redraws.
      If (Me.m_decimals <> value) Then Me.m_decimals = value Else Return
      'refresh control with new formatting
      Me.FormatTextBox()
      Me.RefreshScrollPanel()
    End Set
  End Property
  ''' <summary>
  ''' Specifies the width of the scroll section in the control. 
  ''' The width left will be used for Text Editing and Displaying.
  ''' </summary>
  <System.ComponentModel.Category("Appearance")> _
   Public Property ScrollWidth() As Integer
    Get
      Return m_scroll_width
    End Get
    Set(ByVal value As Integer)
      m_scroll_width = value
      Me.LayoutControl()
    End Set
  End Property
  ''' <summary>
  ''' Default change that results from clicking the mouse on one half of the scroll
  ''' section. Default is 1.0
  ''' </summary>
  <System.ComponentModel.Category("Numeric Properties")> _
   Public Property ScrollIncrement() As Double
    Get
      Return Me.m_scroll_increment
    End Get
    Set(ByVal value As Double)
      Me.m_scroll_increment = value
    End Set
  End Property
  ''' <summary>
  ''' A value between 1 and 100, the lower the value, the faster the scroll
  ''' rate at which the value is changed.
  ''' Default value is 5.
  ''' </summary>
  Public Property ScrollDamping() As Integer
    Get
      Return Me.m_scroll_damping
    End Get
    Set(ByVal value As Integer)
      ' Damping is kept between 1 and 100. It divides the drag distance in MouseMove, so it must
      ' never be zero.
      value = Math.Max(value, 1)
      value = Math.Min(value, 100)
      Me.m_scroll_damping = value
    End Set
  End Property
  ''' <summary>
  ''' Determines the way in which the value increases and decreases when scrolling
  ''' (eg. linear or exponential).
  ''' </summary>
  <System.ComponentModel.Category("Numeric Properties")> _
   Public Property ScrollMethod() As EH_Scroll_Method
    Get
      Return Me.m_scroll_method
    End Get
    Set(ByVal value As EH_Scroll_Method)
      Me.m_scroll_method = value
    End Set
  End Property
  ''' <summary>
  ''' Returns true if Scrollmode (i.e. the important part) of the object is active). Scroll mode
  ''' starts when the user clicks on the scroll area and ends when this same user releases 
  ''' the mouse button.
  ''' </summary>
  Public ReadOnly Property InScrollMode() As Boolean
    Get
      Return Me.m_scroll_mode
    End Get
  End Property
  ''' <summary>
  ''' Returns true if the scroll has begun (i.e. user action after scroll mode has started)
  ''' </summary>
  Public ReadOnly Property ScrollingHasBegun() As Boolean
    Get
      Return Me.m_scroll_begun
    End Get
  End Property
  ''' <summary>
  ''' Returns the value the control had at the time the Scrolling Mode was entered.
  ''' </summary>
  Public ReadOnly Property PreScrollValue() As Double
    Get
      Return Me.m_prescroll_value
    End Get
  End Property
  ''' <summary>
  ''' Returns True if the control is scrolling upwards. This returns arbitrary
  ''' information if ScrollingHasBegun is False.
  ''' </summary>
  Public ReadOnly Property ScrollingUpwards() As Boolean
    Get
      Return Me.m_scroll_upwards
    End Get
  End Property
#End Region

#Region "B: Some Tool Functions"
  ''' <summary>
  ''' Redistributes the physical layout of the Numeric Textbox according to the 
  ''' new desired scroll section size.
  ''' </summary>
  Protected Sub LayoutControl()
    ' The panel takes the rightmost m_scroll_width pixels at full height, and the textbox fills
    ' the rest, centred vertically. With a 159x20 client, width 16 and a 13 high textbox: panel x
    ' = 143, textbox width 143, top = 3.
    Me.pnlScroll.SetBounds( _
      Me.ClientRectangle.Right - Me.m_scroll_width, Me.ClientRectangle.Top, _
      Me.m_scroll_width, Me.ClientRectangle.Height)
    Me.txtContent.SetBounds( _
      Me.ClientRectangle.Left, (Me.ClientRectangle.Height - Me.txtContent.Height) \ 2, _
      Me.pnlScroll.Left, Me.txtContent.Height)
  End Sub
  ''' <summary>
  ''' Formats the double argument num without prefix or suffix, according
  ''' to the maximum amount of decimals set in m_decimals.
  ''' </summary>
  ''' <param name="num">The number to be formatted. Prefix or Suffix will not be added.</param>
  Protected Function FormatNumber(ByVal num As Double) As String
    ' Doubled braces escape the outer braces, so 3 decimals gives "{0:N3}". N also adds the
    ' culture's group separators, as in "1,234.500".
    Dim format_string As String = String.Format("{{0:N{0}}}", Me.m_decimals)
    Return String.Format(format_string, num)
  End Function
  ''' <summary>
  ''' Formats the actual number in the textbox. Should be called every time the number
  ''' is changed.
  ''' </summary>
  Protected Sub FormatTextBox()
    txtContent.Text = String.Format("{0}{1}{2}", m_prefix, FormatNumber(Value), m_suffix)
    txtContent.Refresh() 'prevents interval flicker of textbox
  End Sub
  ''' <summary>
  ''' Trims the prefix from the input string (if any).
  ''' </summary>
  Protected Function TrimPrefix(ByVal s As String) As String
    If String.IsNullOrEmpty(m_prefix) Then Return s
    ' The prefix is matched ignoring case, and input without it is kept whole, so users may type
    ' it or leave it out.
    If Not s.StartsWith(m_prefix, StringComparison.OrdinalIgnoreCase) Then Return s
    Return s.Substring(m_prefix.Length)
  End Function
  ''' <summary>
  ''' Trims the suffix from the input string (if any).
  ''' </summary>
  Protected Function TrimSuffix(ByVal s As String) As String
    If String.IsNullOrEmpty(m_suffix) Then Return s
    If Not s.EndsWith(m_suffix, StringComparison.OrdinalIgnoreCase) Then Return s
    Return s.Substring(0, s.Length - m_suffix.Length)
  End Function
  ''' <summary>
  ''' Parses a double from a string. If the string cannot be parsed, a NaN value
  ''' is returned.
  ''' </summary>
  Protected Function ParseString(ByVal s As String) As Double
    ' Plain numbers are parsed first. Default TryParse accepts group separators, so text written
    ' by FormatNumber reads back directly.
    Dim result As Double = Double.NaN
    If Double.TryParse(s, result) Then Return result
    result = Double.NaN
    Try
      'Else try parsing it with the Parsing Interpreter
      'Will also carry out mathematical functions if provided
      Dim expression_string As String = Kernel.Expressions.EH_ExpressionSyntaxWriter.RewriteAll(s)
      Dim eval As New Kernel.Expressions.EH_ExpressionParser
      Dim var As Kernel.Expressions.IEH_ParserVariant = eval.Evaluate(expression_string)
      'Now try to extract data from this parser type
      If var Is Nothing Then Return Double.NaN
      If var.IsNumeric Then Return var.VariantToDouble()

    Catch ex As Exception
      ' Any exception from rewriting or evaluating the expression is swallowed, and the input is
      ' treated as unparseable.
      result = Double.NaN
    End Try
    Return result

  End Function
  ''' <summary>
  ''' Parses the value of the textbox and tries to convert it to a numeric value if possible.
  ''' If the value can be parsed, Value is set accordingly. Else, nothing happens.
  ''' </summary>
  Protected Sub ParseTextBox()
    Dim content As String = txtContent.Text
    ' Prefix and suffix are removed before parsing so the shown text parses back.
    content = TrimPrefix(content)
    content = TrimSuffix(content)

    Dim d As Double = ParseString(content)
    ' NaN must stop here because Value stores into a Decimal, which cannot hold NaN.
    If Double.IsNaN(d) Then Return
    ' Goes through the Value setter, so limits apply. With limits 0 to 100, typing 250 gives 100.
    Value = d
  End Sub
  ''' <summary>
  ''' Explicitly causes the scroll panel to be redrawn.
  ''' </summary>
  Public Sub RefreshScrollPanel()
    Me.pnlScroll.Refresh()
  End Sub
#End Region

#Region "Events"
  ''' <summary>
  ''' Redraws up the scroll up/down button and scrolling icons
  ''' </summary>
  Private Sub pnlScroll_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlScroll.Paint
    Dim pbounds As Rectangle = Me.pnlScroll.ClientRectangle
    Dim mid_x As Integer = pbounds.Left + pbounds.Width \ 2
    Dim mid_y As Integer = pbounds.Top + pbounds.Height \ 2
    ' mid_t and mid_b mark the quarter and three-quarter heights where the arrows go. Height 20
    ' gives mid_y 10, mid_t 5 and mid_b 15.
    Dim mid_t As Integer = (mid_y - mid_y \ 2)
    Dim mid_b As Integer = (mid_y + mid_y \ 2)

    If Me.InScrollMode Then
      ControlPaint.DrawButton(e.Graphics, pbounds, ButtonState.Pushed) 'Draw Pushed button down outline.
    Else
      If Me.Enabled Then
        ControlPaint.DrawButton(e.Graphics, pbounds, ButtonState.Normal) 'Draw normal button outline.
      Else
        ControlPaint.DrawButton(e.Graphics, pbounds, ButtonState.Inactive) 'Draw inactive button outline.
      End If
    End If

    'Draw a highlighted area if necessary
    If (Not InScrollMode AndAlso Me.Enabled) Then
      ' An alpha of 100 out of 255 lets the button outline show through the highlight.
      Dim highlight As New SolidBrush(Color.FromArgb(100, SystemColors.Highlight))
      Select Case Me.ScrollMouseRelation
        Case EH_ScrollMouseRelation.Top
          e.Graphics.FillRectangle(highlight, 0, 0, pbounds.Width, mid_y)
        Case EH_ScrollMouseRelation.Bottom
          e.Graphics.FillRectangle(highlight, 0, mid_y, pbounds.Width, mid_y)
      End Select
      highlight.Dispose()
    End If

    If Not Me.Enabled Then
    Else
      If Me.ScrollingHasBegun() Then
        'Change translation
        Dim sbounds As Rectangle = pbounds
        sbounds.Inflate(-1, -1)
        Dim pattern_image As Image = My.Resources.ScrollPattern
        Dim pattern_brush As New TextureBrush(pattern_image, Drawing2D.WrapMode.Tile)
        ' The pattern moves a quarter of the cursor travel since the press, so the texture follows
        ' the drag.
        pattern_brush.TranslateTransform(0, 0.25F * (Cursor.Position.Y - Me.m_prescroll_pixel))
        e.Graphics.FillRectangle(pattern_brush, sbounds)
        pattern_brush.Dispose()
        pattern_image.Dispose()
      Else
        'No scroll has begun yet. We just need icons with arrows / numbers...
        Me.imgScrollIcons.Draw(e.Graphics, mid_x - 3, mid_t - 1, 6, 3, 1)
        Me.imgScrollIcons.Draw(e.Graphics, mid_x - 3, mid_b - 3, 6, 3, 0)
      End If
    End If

  End Sub
  Private Sub pnlScroll_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlScroll.MouseDown
    Select Case e.Button
      Case MouseButtons.Left
        ' All scroll state is reset. The value and the screen Y at the press are the anchor that
        ' every drag step is measured from.
        Me.m_scroll_mode = True
        Me.m_scroll_begun = False
        Me.m_scroll_upwards = False
        Me.m_scroll_fast = False
        Me.m_prescroll_value = Me.m_value
        Me.m_prescroll_pixel = Cursor.Position.Y
        Me.m_mouse_relation = EH_ScrollMouseRelation.Both
        Me.RefreshScrollPanel()
        ' The textbox takes focus, and its Enter handler passes GotFocus on to this control.
        Me.txtContent.Focus()
        Return
      Case MouseButtons.Right

    End Select
  End Sub
  Private Sub pnlScroll_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlScroll.MouseUp
    Me.m_scroll_mode = False
    Me.m_scroll_upwards = False
    Me.m_scroll_fast = False
    Me.m_prescroll_pixel = 0
    ' The anchor value becomes the final value.
    Me.m_prescroll_value = Me.m_value
    Me.m_mouse_relation = EH_ScrollMouseRelation.None

    ' m_scroll_begun is set by the first MouseMove in scroll mode. A release without any move
    ' therefore counts as a click.
    If m_scroll_begun Then
      'User moved mouse during scroll and now wishes to end it. 
      'Mouse is brought back to original position and value is kept.
      Cursor.Position = Me.pnlScroll.PointToScreen(New System.Drawing.Point(Me.pnlScroll.Width \ 2, Me.pnlScroll.Height \ 2))
      Me.m_scroll_begun = False
      RaiseEvent OnScrollEnd(Me)
    Else
      'No action occured during scroll. Treat as standard click:
      'Each click raises or lowers the value by the Scroll Increment.
      If e.Y < (Me.pnlScroll.ClientRectangle.Height \ 2) Then
        Me.Value += Me.m_scroll_increment
      Else
        Me.Value -= Me.m_scroll_increment
      End If
    End If
    Me.RefreshScrollPanel()
  End Sub
  Private Sub pnlScroll_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlScroll.MouseMove
    'When the scroll mode is active and the user moves the mouse,
    ' the value is changed constantly. Various constraints apply:
    If Me.m_scroll_mode Then
      ' With method none, m_scroll_begun is never set, so every release acts as a click.
      If Me.ScrollMethod = EH_Scroll_Method.none Then Return
      If Not Me.m_scroll_begun Then
        Me.m_scroll_begun = True
        RaiseEvent OnScrollStart(Me)
      End If

      ' Screen Y grows downward, so moving up gives a positive step count. Convert.ToInt32 rounds
      ' to nearest, ties to even. With damping 5, 23 pixels up is 4.6, which rounds to 5 steps.
      Dim pixels As Integer = Convert.ToInt32((m_prescroll_pixel - Cursor.Position.Y) / m_scroll_damping)
      Dim multiplier As Decimal = 1
      If m_scroll_fast Then multiplier *= 10
      If Me.m_scroll_method = EH_Scroll_Method.exponential Then

      End If

      Dim orig_value As Decimal = Me.m_value
      ' Built from the anchor value, not the last value, so step errors do not add up during long
      ' drags.
      Dim new_value As Decimal = Me.m_prescroll_value + pixels * Me.m_scroll_increment * multiplier
      ' Direction is measured against the previous value, not the anchor. ScrollingUpwards reads
      ' it.
      Me.m_scroll_upwards = (new_value > orig_value)
      If (orig_value = new_value) Then Me.RefreshScrollPanel() : Return

      Me.Value = new_value
      ' When a limit holds the value still, this returns before the screen-edge wrap, so the
      ' cursor is not moved.
      If (Me.Value = orig_value) Then Me.RefreshScrollPanel() : Return

      'Scroll is active and the value was changed
      Dim current_screen As Screen, screen_bounds As Rectangle
      current_screen = Screen.FromPoint(Cursor.Position)
      screen_bounds = current_screen.Bounds

      ' Near the top edge, the cursor jumps to near the bottom. The anchor moves by the same
      ' height - 15, so the step count does not change. On a 0 to 1080 screen, y = 2 goes to 1067
      ' and the anchor rises by 1065.
      If Cursor.Position.Y < screen_bounds.Top + 5 Then
        Dim sub_bounce As Integer = 5 - Math.Abs(Cursor.Position.Y - screen_bounds.Top)
        'Move up: point has left screen on top.
        Me.m_prescroll_pixel += (screen_bounds.Height - 15)
        Cursor.Position = New System.Drawing.Point(Cursor.Position.X, screen_bounds.Bottom - (10 + sub_bounce))
      ElseIf Cursor.Position.Y > screen_bounds.Bottom - 5 Then
        Dim sub_bounce As Integer = 5 - Math.Abs(Cursor.Position.Y - screen_bounds.Bottom)
        'Move down: point has left screen on bottom.
        Me.m_prescroll_pixel -= (screen_bounds.Height - 15)
        Cursor.Position = New System.Drawing.Point(Cursor.Position.X, screen_bounds.Top + (10 + sub_bounce))
      End If

    Else
      ' Outside scroll mode, hovering highlights the half that a click would step.
      If e.Y < (Me.pnlScroll.ClientRectangle.Height \ 2) Then
        Me.ScrollMouseRelation = EH_ScrollMouseRelation.Top
      Else
        Me.ScrollMouseRelation = EH_ScrollMouseRelation.Bottom
      End If
    End If
    Me.RefreshScrollPanel()
  End Sub
  Private Sub pnlScroll_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlScroll.MouseEnter

  End Sub
  Private Sub pnlScroll_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlScroll.MouseLeave
    ' Leaving clears the highlight.
    Me.ScrollMouseRelation = EH_ScrollMouseRelation.None
  End Sub
  
  Public Property ScrollMouseRelation() As EH_ScrollMouseRelation
    Get
      Return m_mouse_relation
    End Get
    Set(ByVal value As EH_ScrollMouseRelation)
      ' MouseMove sets this on every move, so skipping equal values avoids repaints.
      If m_mouse_relation = value Then Return
      m_mouse_relation = value
      Me.RefreshScrollPanel()
    End Set
  End Property

  Private Sub txtContent_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtContent.Enter
    'This is a bad little Kludge to bypass the fact that the textbox steals the GotFocus message
    'from the NumericTextBox which is the Object receiving general events from the Slider Object.
    'Now, every time the Textbox gets or loses focus the events will be redirected accordingly.
    Me.InvokeGotFocus(Me, e)
  End Sub

  Private Sub txtContent_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtContent.KeyDown
    'Tries to parse the input after an enter keyevent.
    'If unsuccessful, it is ignored.
    Select Case e.KeyCode
      Case Keys.Enter
        ' After parsing, the text is selected so the next keystrokes replace it. Unparseable input
        ' is reformatted only when it parses; otherwise it is left as typed.
        Me.ParseTextBox()
        Me.txtContent.SelectAll()
        Return
      Case Else
        Return
    End Select
    Return
  End Sub
  Private Sub txtContent_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtContent.Leave
    'Tries to parse the input after leaving the textbox.
    'If unsuccessful, it is ignored.
    Me.ParseTextBox()
  End Sub
  Private Sub EH_NumericTextBox_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
    Me.LayoutControl()
  End Sub
  Private Sub EH_NumericTextBox_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
    Me.RefreshScrollPanel()
    ' The child controls follow the enabled state, and Paint reads Me.Enabled to pick the button
    ' style.
    Me.txtContent.Enabled = Me.Enabled
    Me.pnlScroll.Enabled = Me.Enabled
  End Sub
  Private Sub EH_NumericTextBox_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FontChanged
    Me.txtContent.Font = Me.Font
  End Sub
#End Region

#Region "EH_ValueChangedEventArgs Class"
  ''' <summary>
  ''' Carries the old and new values of one change of Value.
  ''' </summary>
  Public Class EH_ValueChangedEventArgs
    Inherits EventArgs

    Protected m_newval As Double
    Protected m_oldval As Double
    Protected m_final As Boolean

    Public Sub New(ByVal newval As Double, ByVal oldval As Double, ByVal final As Boolean)
      m_newval = newval
      m_oldval = oldval
      m_final = final
    End Sub

    Public ReadOnly Property NewValue() As Double
      Get
        Return m_newval
      End Get
    End Property
    Public ReadOnly Property OldValue() As Double
      Get
        Return m_oldval
      End Get
    End Property
    Public ReadOnly Property IsFinal() As Boolean
      Get
        Return m_final
      End Get
    End Property
  End Class
#End Region

#Region "EH_Scroll_Method Enum"
  ''' <summary>
  ''' With none, dragging does not change the value, and only clicks step it.
  ''' </summary>
  Public Enum EH_Scroll_Method As Integer
    none = 0
    linear = 1
    exponential = 2
  End Enum
#End Region

#Region "EH_ScrollMouseRelation Enum"
  Public Enum EH_ScrollMouseRelation As Integer
    None = 0
    Top = 1 'Mouse is relatively to the Top of the scroll area
    Bottom = 2 'Mouse is relatively to the Bottom of the scroll area
    Both = 3 'Mouse can be located in the top or bottom of the scroll area
  End Enum
#End Region

End Class

End Namespace
