' Edits a markup line's stroke width, colour and dash pattern through a slider, a colour panel and
' an owner-drawn combo box. ReadAttributes fills those controls from an EH_MarkupAttributes and
' WriteAttributes copies them back, so callers read before showing and write after acceptance.
' Every control edit raises AttributesChanged for live preview, while OK/Return and Cancel/Escape
' raise AttributesAccepted or AttributesDenied before setting DialogResult. A custom title-bar
' panel moves the form with a cursor offset stored on mouse-down and cleared on mouse-up.
Imports Grasshopper.GUI.Colours
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Specialized
Imports Grasshopper.Plugin

Namespace GUI
Public Class EH_MarkupAttributesDialog

    '_______________________________________________________________________________________________
    '
    'Subclasses
    '_______________________________________________________________________________________________

    Protected Enum EH_PatternTag As Integer

        Null = -2
        Dash = 0
        Gap = 1

    End Enum

    '_______________________________________________________________________________________________
    '
    'Events
    '_______________________________________________________________________________________________

    Public Event AttributesChanged(ByVal Sender As EH_MarkupAttributesDialog)
    Public Event AttributesAccepted(ByVal Sender As EH_MarkupAttributesDialog)
    Public Event AttributesDenied(ByVal Sender As EH_MarkupAttributesDialog)

    '_______________________________________________________________________________________________
    '
    'Privates
    '_______________________________________________________________________________________________

    Protected m_dragging As Boolean = False
    ''' <summary>
    ''' Only meaningful while m_dragging is True; pnlTitleBar_MouseUp resets it to Point.Empty.
    ''' </summary>
    Protected m_cursoroffset As Point = Point.Empty

    '_______________________________________________________________________________________________
    '
    'Public methods
    '_______________________________________________________________________________________________

    Public Sub ReadAttributes(ByVal iAtt As EH_MarkupAttributes)

        sldWidth.ValueF = iAtt.Width
        pnlColour.BackColor = iAtt.Colour
        ' The combo index is used directly as the dash pattern value, matching the index order
        ' drawn in ComboBoxDrawItem. Changing SelectedIndex fires SelectedIndexChanged, so reading
        ' attributes can itself raise AttributesChanged.
        cmbLineStyles.SelectedIndex = iAtt.DashPattern

    End Sub

    Public Sub WriteAttributes(ByVal iAtt As EH_MarkupAttributes)

        iAtt.Colour = pnlColour.BackColor
        iAtt.Width = sldWidth.ValueF

        ' The combo index goes back through SetDashPattern, keeping the index-to-pattern round
        ' trip with ReadAttributes.
        iAtt.SetDashPattern(cmbLineStyles.SelectedIndex)

    End Sub

    '_______________________________________________________________________________________________
    '
    'Privates
    '_______________________________________________________________________________________________

    Private Sub EH_MarkupAttributesDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)

        ' With an owner-draw mode the list items are not painted as text; each one is painted by
        ' ComboBoxDrawItem.
        cmbLineStyles.DrawMode = DrawMode.OwnerDrawVariable
        AddHandler cmbLineStyles.DrawItem, AddressOf ComboBoxDrawItem

    End Sub

    Private Sub EH_MarkupAttributes_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        EH_GrasshopperPlugin.BringRhinoToTop()
    End Sub


    Private Sub ComboBoxDrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cmbLineStyles.DrawItem

        e.DrawBackground()

        ' A 2-pixel black pen is shared by every pattern and disposed once the sample line is
        ' drawn.
        Dim pn As Pen = New Pen(Color.Black, 2)

        ' Index -1 or any index past 4 matches no case, so the pen keeps its default solid style.
        Select Case e.Index
            Case 0
                EH_MarkupAttributes.AssignDashProperties(pn, EH_MarkupAttributes.EH_MarkupDashPattern.Solid, EH_InstanceServer.ActiveCanvas)
            Case 1
                EH_MarkupAttributes.AssignDashProperties(pn, EH_MarkupAttributes.EH_MarkupDashPattern.Dot, EH_InstanceServer.ActiveCanvas)
            Case 2
                EH_MarkupAttributes.AssignDashProperties(pn, EH_MarkupAttributes.EH_MarkupDashPattern.Dash, EH_InstanceServer.ActiveCanvas)
            Case 3
                EH_MarkupAttributes.AssignDashProperties(pn, EH_MarkupAttributes.EH_MarkupDashPattern.DashDot, EH_InstanceServer.ActiveCanvas)
            Case 4
                EH_MarkupAttributes.AssignDashProperties(pn, EH_MarkupAttributes.EH_MarkupDashPattern.DoubleDash, EH_InstanceServer.ActiveCanvas)
        End Select


        ' The sample spans the full item width at its vertical middle; with Y = 20 and Height =
        ' 15, integer division gives 20 + 7 = 27.
        e.Graphics.DrawLine(pn, e.Bounds.X, e.Bounds.Y + e.Bounds.Height \ 2, e.Bounds.Right, e.Bounds.Y + e.Bounds.Height \ 2)
        pn.Dispose()


        e.DrawFocusRectangle()

    End Sub

    Private Sub pnlTitleBar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlTitleBar.MouseDown

        ' Activating makes this form Form.ActiveForm, which pnlTitleBar_Paint checks to choose the
        ' caption colour.
        Me.Activate()

        Select Case (e.Button)

            Case Windows.Forms.MouseButtons.Left

                m_dragging = True
                ' The cursor's offset from the form's screen origin is taken once per press. A
                ' cursor at x = 500 over a form origin at x = 490 gives 10.
                m_cursoroffset.X = Cursor.Position.X - Me.Location.X
                m_cursoroffset.Y = Cursor.Position.Y - Me.Location.Y

        End Select

    End Sub
    Private Sub pnlTitleBar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlTitleBar.MouseMove

        Select Case e.Button

            Case Windows.Forms.MouseButtons.Left

                If m_dragging Then

                    ' Subtracting the stored offset keeps the grab point under the cursor: a
                    ' cursor at x = 530 with offset 10 puts the form at x = 520.
                    Me.Location = New Point(Cursor.Position.X - m_cursoroffset.X, Cursor.Position.Y - m_cursoroffset.Y)

                End If

        End Select

    End Sub
    Private Sub pnlTitleBar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlTitleBar.MouseUp

        m_dragging = False
        m_cursoroffset = Point.Empty

    End Sub
    Private Sub pnlTitleBar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlTitleBar.Paint

        ' The panel stands in for a system caption, so it follows the active or inactive caption
        ' colour of the system.
        If Me Is Form.ActiveForm Then

            e.Graphics.Clear(SystemColors.ActiveCaption)

        Else

            e.Graphics.Clear(SystemColors.InactiveCaption)

        End If

    End Sub

    Private Sub EH_MarkupAttributes_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode

            Case Keys.Escape, Keys.Cancel

                RaiseEvent AttributesDenied(Me)
                ' The event is raised before DialogResult is set, so listeners run while the form
                ' is still open; on a modally shown form, setting DialogResult then closes it.
                Me.DialogResult = DialogResult.Cancel

            Case Keys.Return, Keys.Return

                RaiseEvent AttributesAccepted(Me)
                Me.DialogResult = DialogResult.OK

        End Select

    End Sub
    Private Sub lnkButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.MouseEnter, lnkOK.MouseEnter

        Dim ctrl As Control = DirectCast(sender, Control)
        ' Hover highlight for both links; MouseLeave restores the form's own background.
        ctrl.BackColor = SystemColors.ControlDark


    End Sub
    Private Sub lnkButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.MouseLeave, lnkOK.MouseLeave

        Dim ctrl As Control = DirectCast(sender, Control)
        ctrl.BackColor = Me.BackColor


    End Sub
    ''' <summary>
    ''' Handles MouseClick rather than LinkClicked, so the whole link control area responds, not
    ''' just the link text.
    ''' </summary>
    Private Sub lnkCancel_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lnkCancel.MouseClick

        RaiseEvent AttributesDenied(Me)
        Me.DialogResult = DialogResult.Cancel

    End Sub
    Private Sub lnkOK_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lnkOK.MouseClick

        RaiseEvent AttributesAccepted(Me)
        Me.DialogResult = DialogResult.OK

    End Sub
    Private Sub pnlColour_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlColour.Click

        Dim ColourPicker As EH_ColourPicker
        ' The picker is hosted in a drop-down, so it closes like a menu when focus leaves it.
        Dim ColourWindow As New ToolStripDropDown

        ColourPicker = New EH_ColourPicker
        ColourPicker.ChannelSliders = True
        ' The picker starts from the panel's current colour, the same value WriteAttributes
        ' stores.
        ColourPicker.SetColour(Me.pnlColour.BackColor, True)
        ColourPicker.BackColor = SystemColors.Window

        ColourPicker.FieldOffsetX = 10
        ColourPicker.FieldOffsetY = 10
        ColourPicker.FieldSize = 100

        ' Sizing comes after the field offsets and field size are set, since DesiredSize is read
        ' only once here.
        ColourPicker.Size = ColourPicker.DesiredSize
        ' Colour changes are pushed live to the panel while the drop-down is still open.
        AddHandler ColourPicker.ColourChanged, AddressOf Me.ColourPicker_ColourChanged

        Call EH_DefinitionObject.Menu_AppendGenericCustomItem(ColourWindow, ColourPicker, Nothing, True, 300, True)

        AddHandler ColourWindow.Closed, AddressOf Me.ColourWindow_Closed
        ' The drop-down opens at the cursor, which is over the colour panel just clicked.
        ColourWindow.Show(Cursor.Position)

    End Sub
    Private Sub ColourWindow_Closed(ByVal sender As Object, ByVal e As ToolStripDropDownClosedEventArgs)

        Dim dd As ToolStripDropDown = DirectCast(sender, ToolStripDropDown)
        ' Disposal is queued with BeginInvoke so the drop-down is not disposed while its own
        ' Closed event is still being raised.
        Me.BeginInvoke(New MethodInvoker(AddressOf dd.Dispose))

    End Sub
    Private Sub ColourPicker_ColourChanged(ByVal sender As EH_ColourPicker, ByVal e As EH_ColourPickerEventArgs)

        Me.pnlColour.BackColor = e.NewColour
        ' Refresh repaints the panel at once instead of waiting for the next paint cycle.
        Me.pnlColour.Refresh()

        OnAttributesChanged()

    End Sub
    ''' <summary>
    ''' bIntermediate is ignored, so listeners get AttributesChanged for every step of a slider drag
    ''' as well as the final value.
    ''' </summary>
    Private Sub sldWidth_ValueChanged(ByVal sender As EH_Slider, ByVal nValue As Double, ByVal bIntermediate As Boolean) Handles sldWidth.ValueChanged

        OnAttributesChanged()

    End Sub
    Private Sub cmbLineStyles_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLineStyles.SelectedIndexChanged

        OnAttributesChanged()

    End Sub
    Private Sub OnAttributesChanged()

        ' All three controls raise the change event only through this method.
        RaiseEvent AttributesChanged(Me)

    End Sub

End Class
End Namespace
