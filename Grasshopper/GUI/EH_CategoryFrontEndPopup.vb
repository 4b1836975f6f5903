' Shows a popup grid of clickable labels, one per object proxy, placed just below the category
' control that opened it. RegisterObjectCollection must run before the form loads: it stores the
' owner and fills pnlItems with labels in columns of up to ten, and the Load handler then sizes
' the form around those labels and keeps it on the owner's screen. Each label's Tag carries its
' proxy, which every mouse handler reads back. Hovering highlights a label and sets its tooltip,
' dragging starts a drag-and-drop of the proxy's Guid, and a click hands the proxy to the active
' canvas. Losing focus or any key press closes the popup.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Collections.Generic
Imports System.Math
Imports Grasshopper.Kernel
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.Plugin

Namespace GUI

    Public Class EH_CategoryFrontEndPopup
        ''' <summary>
        ''' Set by RegisterObjectCollection; Load uses it as the anchor, and the mouse handlers call
        ''' PromoteObject on it.
        ''' </summary>
        Protected m_Owner As EH_CategoryFrontend
        ''' <summary>
        ''' Drag state: set by Label_MouseDown and cleared by Label_MouseUp, so Label_MouseMove only
        ''' starts a drag while the button is held after a press on a label.
        ''' </summary>
        Protected m_AllowDrag As Boolean = False
        Protected m_MouseDown As Point = Point.Empty

        ''' <summary>
        ''' The form size comes from the furthest right and bottom edges of the labels, plus the gap
        ''' between the form's size and the panel's client area, so borders are included.
        ''' </summary>
        Private Sub EH_CategoryFrontEndPopup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            Dim width As Integer = 0
            Dim height As Integer = 0

            For Each ctrl As Control In pnlItems.Controls
                width = Max(width, ctrl.Right)
                height = Max(height, ctrl.Bottom)
            Next
            width += (Me.Width - pnlItems.ClientRectangle.Width)
            height += (Me.Height - pnlItems.ClientRectangle.Height)

            ' The anchor is the owner's bottom-left corner inside its padding, converted to screen
            ' coordinates, so the popup opens over the owner's last pixel row.
            Dim pS As Point = m_Owner.PointToScreen(New Point(m_Owner.Padding.Left, m_Owner.Height - m_Owner.Padding.Bottom - 1))
            ' Uses the working area of whichever screen holds the anchor, which keeps the popup on
            ' the right monitor.
            Dim rS As Rectangle = Screen.FromPoint(pS).WorkingArea

            ' Pull the popup left and up so it ends inside the working area. E.g. an area 1920
            ' wide, popup 400 wide and anchor X 1700 gives X 1520. After that the position is kept
            ' from going past the working area's left or top edge, and the size is capped at the working area.
            pS.X = Min(pS.X, rS.Right - width)
            pS.Y = Min(pS.Y, rS.Bottom - height)

            ' Example: a popup 2000 wide on a 1920-wide area starting at 0 gets X = min(anchor,
            ' -80) = -80, then 0 here, and its width is cut to 1920 below.
            pS.X = Max(pS.X, rS.Left)
            pS.Y = Max(pS.Y, rS.Top)
            width = Min(width, rS.Width)
            height = Min(height, rS.Height)

            Me.Width = width
            Me.Height = height

            Me.Location = pS

        End Sub
        ''' <summary>
        ''' Selecting the form on first display gives it focus, which LostFocus needs before it can
        ''' dismiss the popup.
        ''' </summary>
        Private Sub EH_CategoryFrontEndPopup_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
            Me.Select()
        End Sub
        Private Sub EH_CategoryFrontEndPopup_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
            FadeOut()
        End Sub
        Private Sub EH_CategoryFrontEndPopup_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
            FadeOut()
        End Sub

        ''' <summary>
        ''' Hides the form and then closes it straight away; there is no gradual transition.
        ''' </summary>
        Protected Sub FadeOut()
            Me.Hide()
            Me.Close()
        End Sub
        ''' <summary>
        ''' Returns the widest measured width among the strings, or 0 for an empty list.
        ''' </summary>
        Protected Function MaxLabelWidth(ByVal names As List(Of String), ByVal Font As Font) As Single
            Dim val As Single = 0
            For Each name As String In names
                Dim size As SizeF = EH_FontServer.MeasureString(name, Font)
                val = Max(val, size.Width)
            Next
            Return val
        End Function


        Public Sub New()
            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

        End Sub
        ''' <summary>
        ''' Labels are laid out column by column, ten rows each. For example, 23 objects give
        ''' columns of 10, 10 and 3. When the count is a multiple of ten, a final pass finds no
        ''' names and adds no labels.
        ''' </summary>
        Public Sub RegisterObjectCollection(ByVal Owner As EH_CategoryFrontend, ByVal Objects As List(Of EH_ObjectProxy))

            m_Owner = Owner
            ' Manual start position makes the form honour the Location set in Load.
            Me.StartPosition = FormStartPosition.Manual
            Dim x As Integer = 0
            Dim y As Integer = 0
            Dim current As Integer = -1
            ' The upper bound is never reached in practice; the loop ends through the check on
            ' current after each column.
            For col As Integer = 0 To Integer.MaxValue

                Dim names As New List(Of String)
                Dim indexes As New List(Of Integer)
                For row As Integer = 0 To 9

                    current += 1
                    If current = Objects.Count Then Exit For

                    ' Twelve leading spaces push the text past the icon, because both the image
                    ' and the text are left-aligned in the same label.
                    names.Add(New String(" "c, 12) + Objects(current).Name)
                    indexes.Add(current)

                Next

                ' Column width comes from the widest padded name in this column only, so columns
                ' can differ in width.
                Dim width As Single = MaxLabelWidth(names, Me.Font)
                y = 0

                For i As Integer = 0 To names.Count - 1

                    Dim lbl As New Label
                    lbl.Font = Me.Font
                    lbl.AutoSize = False
                    lbl.AutoEllipsis = True

                    If Not (Objects(indexes(i)).Icon Is Nothing) Then
                        lbl.Image = Objects(indexes(i)).Icon
                    Else
                        lbl.Image = My.Resources.Default_24x24_WhiteIcon
                    End If
                    lbl.ImageAlign = ContentAlignment.MiddleLeft
                    lbl.TextAlign = ContentAlignment.MiddleLeft
                    lbl.Text = names(i)
                    lbl.Tag = Objects(indexes(i))
                    lbl.Height = 26
                    ' The label is 10 wider than the text, and the step to the next column below
                    ' is 11, which leaves a 1-pixel gap between columns.
                    lbl.Width = Convert.ToInt32(width) + 10
                    lbl.Left = x
                    lbl.Top = y
                    y += lbl.Height

                    AddHandler lbl.MouseDown, AddressOf Label_MouseDown
                    AddHandler lbl.MouseUp, AddressOf Label_MouseUp
                    AddHandler lbl.MouseClick, AddressOf Label_MouseClick
                    AddHandler lbl.MouseMove, AddressOf Label_MouseMove
                    AddHandler lbl.MouseHover, AddressOf Label_MouseHover

                    pnlItems.Controls.Add(lbl)

                Next

                x += Convert.ToInt32(width) + 11
                If current = Objects.Count Then
                    Exit For
                End If

            Next
        End Sub

        ''' <summary>
        ''' With the left button held, a drag begins only once the pointer is more than 5 pixels
        ''' from the press point (squared distance over 25). Moving 3,4 gives 25 and does nothing,
        ''' while 4,4 gives 32 and starts the drag. With no button held, only the hovered label is
        ''' highlighted and its tooltip shows the proxy's name and description.
        ''' </summary>
        Private Sub Label_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            Dim c As Control = sender
            Dim p As EH_ObjectProxy = c.Tag
            Select Case e.Button

                Case System.Windows.Forms.MouseButtons.Left
                    If m_AllowDrag Then
                        Dim L2 As Double = Pow(m_MouseDown.X - e.X, 2) + Pow(m_MouseDown.Y - e.Y, 2)
                        If L2 > 25.0 Then

                            m_Owner.PromoteObject(p)
                            ' The form is hidden before DoDragDrop, which blocks until the drop
                            ' ends, and the form is closed afterwards.
                            Me.Hide()
                            Me.DoDragDrop(String.Format("{0}", p.Guid), DragDropEffects.Copy)
                            FadeOut()
                            Return
                        End If
                    End If

                Case System.Windows.Forms.MouseButtons.None

                    For Each lbl As Control In pnlItems.Controls
                        If lbl Is sender Then
                            lbl.BackColor = SystemColors.ControlDark
                        Else
                            lbl.BackColor = SystemColors.Control
                        End If
                    Next
                    FlyoutTooltip.ToolTipIcon = ToolTipIcon.None
                    FlyoutTooltip.ToolTipTitle = p.Name
                    FlyoutTooltip.SetToolTip(c, p.Description)

            End Select
        End Sub
        Private Sub Label_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            m_AllowDrag = True
            m_MouseDown = e.Location
        End Sub
        ''' <summary>
        ''' Releasing the button cancels any pending drag, promotes the object on the owner and
        ''' closes the popup.
        ''' </summary>
        Private Sub Label_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            m_AllowDrag = False
            m_MouseDown = Point.Empty

            Dim c As Control = sender
            Dim p As EH_ObjectProxy = c.Tag

            m_Owner.PromoteObject(p)
            FadeOut()

        End Sub
        ''' <summary>
        ''' Does nothing without an active canvas. Otherwise it installs a dump interaction for the
        ''' proxy's Guid as the canvas's active interaction and moves focus to the canvas.
        ''' </summary>
        Private Sub Label_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            Dim canvas As EH_Canvas = EH_InstanceServer.ActiveCanvas
            If canvas Is Nothing Then Return

            Dim c As Control = sender
            Dim p As EH_ObjectProxy = c.Tag '.Tag is an EH_ObjectProxy
            Dim iAct As New EH_Canvas.EH_DumpInteraction(canvas, p.Guid)

            canvas.ActiveInteraction = iAct
            canvas.Select()
        End Sub
        Private Sub Label_MouseHover(ByVal sender As Object, ByVal e As EventArgs)

        End Sub
    End Class
End Namespace
