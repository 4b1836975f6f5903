' Provides the base for overlay widgets drawn at a fixed relative position on a canvas control.
' Position is kept as a ratio of the viewport. ControlLocation turns that ratio into a clamped
' pixel center, and Render builds the pixel and canvas frames around that center before handing
' them to the subclass's Render_Internal. A right click opens a menu whose Hide entry switches the
' widget off and regenerates the canvas, and subclasses may add entries to that menu. Ratio, size
' and visibility persist through a settings server under keys derived from the widget's Name.
Imports System.Drawing
Imports System.Windows.Forms
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.Plugin

Namespace GUI.Widgets
    Public MustInherit Class EH_CanvasWidget
        Implements IEH_CanvasWidget

#Region " Members "

        Protected m_Visible As Boolean
        ''' <summary>
        ''' Canvas that hosts the widget; SetNewRatio reads this canvas's viewport, so it must be
        ''' assigned before that call.
        ''' </summary>
        Protected m_Owner As EH_Canvas

        ''' <summary>
        ''' Pixel margin kept between the widget frame and the viewport edges when ControlLocation
        ''' clamps the center.
        ''' </summary>
        Protected m_Padding As Integer
        ''' <summary>
        ''' Relative position of the widget center within the viewport; the Ratio setter holds each
        ''' component in the range 0 to 1.
        ''' </summary>
        Protected m_Ratio As SizeF
        ''' <summary>
        ''' Frame size in control pixels; the frame is always centered on the control location.
        ''' </summary>
        Protected m_Size As Size

#End Region

#Region " Abstract contracts "

        Public MustOverride ReadOnly Property Name() As String Implements IEH_CanvasWidget.Name
        Public MustOverride ReadOnly Property Description() As String

        Public MustOverride Function Contains(ByVal Pt As PointF) As Boolean
        Protected MustOverride Sub Render_Internal(ByVal Canvas As EH_Canvas, _
                                                   ByVal pControlAnchor As Point, _
                                                   ByVal pCanvasAnchor As PointF, _
                                                   ByVal fControlFrame As Rectangle, ByVal fCanvasFrame As RectangleF)
#End Region

#Region " Parental object "

        Public Property Owner() As EH_Canvas
            Get
                Return m_Owner
            End Get
            Set(ByVal value As EH_Canvas)
                m_Owner = value
            End Set
        End Property

#End Region

#Region " Visibility "

        Public Property Visible() As Boolean Implements IEH_CanvasWidget.Visible
            Get
                Return m_Visible
            End Get
            Set(ByVal value As Boolean)
                m_Visible = value
            End Set
        End Property

#End Region

#Region " Ratio "

        Public Overridable Property Ratio() As SizeF Implements IEH_CanvasWidget.Ratio
            Get
                Return m_Ratio
            End Get
            Set(ByVal value As SizeF)
                m_Ratio = value

                ' The value is stored first and then clamped per component, so for example (1.3,
                ' -0.2) becomes (1, 0).
                m_Ratio.Width = Math.Max(m_Ratio.Width, 0.0F)
                m_Ratio.Width = Math.Min(m_Ratio.Width, 1.0F)

                m_Ratio.Height = Math.Max(m_Ratio.Height, 0.0F)
                m_Ratio.Height = Math.Min(m_Ratio.Height, 1.0F)
            End Set
        End Property
        Public Overridable Sub SetNewRatio(ByVal VP As EH_Viewport, ByVal CanvasPt As PointF)
            ' Projects the canvas point into control pixels and divides by the viewport size. A
            ' point at (300, 150) in a 600 by 300 viewport gives the ratio (0.5, 0.5), and points
            ' outside the viewport are pulled back by the Ratio setter.
            Dim CLoc As PointF = Owner.Viewport.ProjectPoint(CanvasPt)
            Dim rx As Single = CLoc.X / VP.Width
            Dim ry As Single = CLoc.Y / VP.Height

            Ratio = New SizeF(rx, ry)
        End Sub

#End Region

#Region " Size "
        Public Overridable Property Padding() As Integer
            Get
                Return m_Padding
            End Get
            Set(ByVal value As Integer)
                m_Padding = value
            End Set
        End Property
        Public Overridable Property Size() As Size Implements IEH_CanvasWidget.Size
            Get
                Return m_Size
            End Get
            Set(ByVal value As Size)
                m_Size = value
            End Set
        End Property
#End Region

#Region " Location "

        Public Overridable Function ControlLocation(ByVal VP As EH_Viewport) As Point
            ' Scales the ratio to pixels, then clamps so the frame plus padding stays inside the
            ' viewport. With ratio (1, 1), an 800 by 600 viewport, padding 5 and size 20 by 20,
            ' the raw point (800, 600) becomes (785, 585). Half sizes use integer division, so a
            ' width of 21 contributes 10.
            Dim Pt As Point = New Point(Convert.ToInt32(m_Ratio.Width * VP.Width), Convert.ToInt32(m_Ratio.Height * VP.Height))
            Pt.X = Math.Max(Pt.X, Me.Padding + Size.Width \ 2)
            Pt.X = Math.Min(Pt.X, VP.Width - (Me.Padding + Size.Width \ 2))

            Pt.Y = Math.Max(Pt.Y, Me.Padding + Size.Height \ 2)
            Pt.Y = Math.Min(Pt.Y, VP.Height - (Me.Padding + Size.Height \ 2))

            Return Pt
        End Function
        Public Overridable Function CanvasLocation(ByVal VP As EH_Viewport) As PointF
            Dim Pt As PointF = ControlLocation(VP)
            Return VP.UnprojectPoint(Pt)
        End Function

#End Region

#Region " Render "
        Public Sub Render(ByVal Canvas As EH_Canvas) Implements IEH_CanvasWidget.Render
            ' Hidden widgets draw nothing, and Render_Internal is not called for them.
            If (Me.Visible = False) Then Return

            Dim cLoc As Point = ControlLocation(Canvas.Viewport)
            Dim cBase As PointF = Canvas.Viewport.UnprojectPoint(cLoc)

            ' Frame centered on the control location; its canvas-space twin is obtained by
            ' unprojecting it through the same viewport.
            Dim cFrm As Rectangle = New Rectangle(cLoc.X - Me.Size.Width \ 2, cLoc.Y - Me.Size.Height \ 2, Me.Size.Width, Me.Size.Height)
            Dim bFrm As RectangleF = Canvas.Viewport.UnprojectRectangle(cFrm)
            Render_Internal(Canvas, cLoc, cBase, cFrm, bFrm)
        End Sub
#End Region

#Region " Response "
        Public Overridable Function RespondToKeyDown(ByVal sender As EH_Canvas, ByVal e As KeyEventArgs) As EH_ObjectResponse
            Return EH_ObjectResponse.Ignore
        End Function

        Public Overridable Function RespondToKeyUp(ByVal sender As EH_Canvas, ByVal e As KeyEventArgs) As EH_ObjectResponse
            Return EH_ObjectResponse.Ignore
        End Function

        Public Overridable Function RespondToMouseDoubleClick(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
            Return EH_ObjectResponse.Ignore
        End Function

        Public Overridable Function RespondToMouseDown(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
            Select Case e.Button
                Case MouseButtons.Right
                    Dim Menu As ToolStripDropDownMenu = New ToolStripDropDownMenu()
                    ' The Hide handler turns Visible off. AppendToWidgetMenu runs after this item
                    ' is added, so subclass entries appear below Hide.
                    Dim HideItem As ToolStripMenuItem = New ToolStripMenuItem(String.Format("Hide {0}", Me.Name), Nothing, AddressOf HideItem_Click)
                    HideItem.Tag = sender
                    Menu.Items.Add(HideItem)
                    Me.AppendToWidgetMenu(Menu)
                    Menu.Show(sender, e.ControlLocation)
                    ' Shows the menu at the mouse position in control coordinates and then returns
                    ' Release.
                    Return EH_ObjectResponse.Release
            End Select
        End Function
        Private Sub HideItem_Click(ByVal sender As Object, ByVal e As EventArgs)
            Me.Visible = False
            ' The canvas is regenerated so that the next redraw leaves the widget out.
            EH_InstanceServer.RegenCanvas()
        End Sub
        ''' <summary>
        ''' Empty by default; overrides add their own items to the right-click menu.
        ''' </summary>
        Protected Overridable Sub AppendToWidgetMenu(ByVal iMenu As ToolStripDropDownMenu)

        End Sub

        Public Overridable Function RespondToMouseMove(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
            Return EH_ObjectResponse.Ignore
        End Function

        Public Overridable Function RespondToMouseUp(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
            Return EH_ObjectResponse.Ignore
        End Function
#End Region

#Region " User settings "

        Public Overridable Sub WriteSettings(ByVal sServer As EH_SettingsServer)
            ' Keys are built from Name, so each widget needs a distinct Name for its settings to
            ' stay separate; ReadSettings reads the same keys.
            sServer.SetValue(String.Format("Widget.{0}.Ratio.X", Name), CDbl(Ratio.Width))
            sServer.SetValue(String.Format("Widget.{0}.Ratio.Y", Name), CDbl(Ratio.Height))

            sServer.SetValue(String.Format("Widget.{0}.Size.X", Name), Size.Width)
            sServer.SetValue(String.Format("Widget.{0}.Size.Y", Name), Size.Height)

            sServer.SetValue(String.Format("Widget.{0}.Visible", Name), Visible)
        End Sub
        Public Overridable Sub ReadSettings(ByVal sServer As EH_SettingsServer)
            ' Defaults apply when keys are missing: ratio (1, 1), which ControlLocation clamps
            ' into the bottom right corner, a size of 20 by 20, and visible.
            Dim rx As Double = sServer.GetValue(String.Format("Widget.{0}.Ratio.X", Me.Name), 1.0)
            Dim ry As Double = sServer.GetValue(String.Format("Widget.{0}.Ratio.Y", Me.Name), 1.0)

            Ratio = New SizeF(rx, ry)
            Dim sx As Integer = sServer.GetValue(String.Format("Widget.{0}.Size.X", Me.Name), 20)
            Dim sy As Integer = sServer.GetValue(String.Format("Widget.{0}.Size.Y", Me.Name), 20)

            Size = New Size(sx, sy)
            Visible = sServer.GetValue(String.Format("Widget.{0}.Visible", Me.Name), True)
        End Sub

#End Region

    End Class
End Namespace
