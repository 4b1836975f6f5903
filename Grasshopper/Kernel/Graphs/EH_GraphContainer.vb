' Wraps an IEH_Graph whose grips live in unit coordinates and maps it onto a numeric domain
' (x0..x1, y0..y1) and onto a pixel rectangle on the canvas. A left-button press picks the grip
' nearest the cursor within 10 pixels. Each mouse move turns the cursor position into unit
' coordinates and moves that grip, and the release ends the drag. Every change goes through
' OnGraphChanged, which drops the cached pixel path and the graph's caches and then raises
' GraphChanged. Render draws the background, grid, curve, grips and domain tags, and the graph can
' take over each stage through its Pre/Post hooks. Write and Read store the lock flag, the domain
' and the graph, which is identified by its type id.
Option Explicit On
Option Strict On

Imports System.Drawing


Namespace Kernel.Graphs

  Public Class EH_GraphContainer
    Implements GH_IO.GH_ISerializable
    Implements GUI.Canvas.IEH_ResponsiveCanvasObject


#Region " Declarations "
    ''' <summary>
    ''' Raised only by OnGraphChanged, which also forwards the wrapped graph's own GraphChanged
    ''' events; bIntermediate is True on each move during a grip drag and False on mouse up.
    ''' </summary>
    Public Event GraphChanged(ByVal sender As EH_GraphContainer, ByVal bIntermediate As Boolean)

    ''' <summary>
    ''' Set through the Graph property by the constructor, Duplicate and Read, so the GraphChanged
    ''' handler is attached to whichever graph is current.
    ''' </summary>
    Private m_graph As IEH_Graph
    ''' <summary>
    ''' Unit parameter 0 maps to m_x0 and 1 to m_x1 in ToX/FromX; equal values make FromX divide by
    ''' zero and return an infinite or NaN result.
    ''' </summary>
    Private m_x0 As Double = 0.0 : Private m_x1 As Double = 1.0
    Private m_y0 As Double = 0.0 : Private m_y1 As Double = 1.0
    ''' <summary>
    ''' When True, mouse-down starts no drag and Internal_Render_Grips draws neither grips nor guide
    ''' lines.
    ''' </summary>
    Private m_lockgrips As Boolean = False
    ''' <summary>
    ''' Pixel rectangle the unit square is drawn into; it is Empty until assigned, and a zero width
    ''' or height makes ToUnitBox divide by zero.
    ''' </summary>
    Private m_region As RectangleF = RectangleF.Empty

    ''' <summary>
    ''' Drag state shared by the three mouse handlers; the index is -1 whenever no drag is active
    ''' and is otherwise a valid index into m_graph.Grips.
    ''' </summary>
    Private m_grip_drag_active As Boolean = False
    Private m_grip_drag_index As Integer = -1
#End Region

#Region " Constructor "
    ''' <summary>
    ''' Assigns through the Graph property so the change handler is hooked; the domain keeps its
    ''' defaults of 0..1 on both axes.
    ''' </summary>
    Public Sub New(ByVal n_graph As IEH_Graph)
      Me.Graph = n_graph
    End Sub
    Public Sub New(ByVal n_graph As IEH_Graph, ByVal n_x0 As Double, ByVal n_x1 As Double, ByVal n_y0 As Double, ByVal n_y1 As Double)
      Me.New(n_graph)
      m_x0 = n_x0 : m_x1 = n_x1 : m_y0 = n_y0 : m_y1 = n_y1
    End Sub
    ''' <summary>
    ''' The copy gets its own graph from the graph's Duplicate, but the drag state and cached path
    ''' are not carried over, so the copy starts idle and rebuilds its path on first render.
    ''' </summary>
    Public Function Duplicate() As EH_GraphContainer
      Dim g As IEH_Graph = Nothing
      If (Not (m_graph Is Nothing)) Then g = m_graph.Duplicate()
      Dim rc As New EH_GraphContainer(g)
      rc.m_x0 = Me.m_x0 : rc.m_x1 = Me.m_x1
      rc.m_y0 = Me.m_y0 : rc.m_y1 = Me.m_y1
      rc.m_lockgrips = Me.m_lockgrips
      rc.m_region = Me.m_region
      Return rc
    End Function

    ''' <summary>
    ''' Curve in canvas pixels, built lazily by Internal_Render_Graph and set back to Nothing by
    ''' ClearCaches whenever the graph or the region changes.
    ''' </summary>
    Protected m_graphpath As Drawing2D.GraphicsPath = Nothing
#End Region

#Region " Methods. "
    Public Sub PrepareForUse()
      If (m_graph Is Nothing = False) Then m_graph.PrepareForUse()
    End Sub

    ''' <summary>
    ''' Caches are cleared before the event is raised, so a handler that repaints right away gets a
    ''' freshly solved path.
    ''' </summary>
    Public Sub OnGraphChanged(ByVal bIntermediate As Boolean)
      ClearCaches()
      RaiseEvent GraphChanged(Me, bIntermediate)
    End Sub
    ''' <summary>
    ''' Attached to the wrapped graph's GraphChanged so that listeners only need to subscribe to the
    ''' container.
    ''' </summary>
    Private Sub LocalGraphChanged(ByVal sender As IEH_Graph, ByVal bIntermediate As Boolean)
      OnGraphChanged(bIntermediate)
    End Sub


    Public Property Graph() As IEH_Graph
      Get
        Return m_graph
      End Get
      Set(ByVal value As IEH_Graph)
        ' The old graph is detached first; otherwise it would keep raising this container's event
        ' after being replaced.
        If (m_graph Is Nothing = False) Then
          RemoveHandler m_graph.GraphChanged, AddressOf LocalGraphChanged
        End If
        m_graph = value
        ' A null graph gets no handler and skips ClearCaches; the rendering methods check m_graph
        ' before using the cached path.
        If (value Is Nothing) Then Return
        AddHandler m_graph.GraphChanged, AddressOf LocalGraphChanged
        ClearCaches()
      End Set
    End Property
    ''' <summary>
    ''' The domain setters neither clear caches nor raise GraphChanged: the cached path depends only
    ''' on the graph and the region, and the tags read the fields on each render.
    ''' </summary>
    Public Property X0() As Double
      Get
        Return m_x0
      End Get
      Set(ByVal value As Double)
        m_x0 = value
      End Set
    End Property
    Public Property X1() As Double
      Get
        Return m_x1
      End Get
      Set(ByVal value As Double)
        m_x1 = value
      End Set
    End Property
    Public Property Y0() As Double
      Get
        Return m_y0
      End Get
      Set(ByVal value As Double)
        m_y0 = value
      End Set
    End Property
    Public Property Y1() As Double
      Get
        Return m_y1
      End Get
      Set(ByVal value As Double)
        m_y1 = value
      End Set
    End Property
    Public Property LockGrips() As Boolean
      Get
        Return m_lockgrips
      End Get
      Set(ByVal value As Boolean)
        m_lockgrips = value
      End Set
    End Property
    Public Property Region() As RectangleF
      Get
        Return m_region
      End Get
      Set(ByVal value As RectangleF)
        ' Skipping an unchanged rectangle keeps the cached path instead of rebuilding it.
        If (value = m_region) Then Return
        m_region = value
        ClearCaches()
      End Set
    End Property

#End Region

#Region " CanvasInteraction "

    'Table of events pertaining to mouse and keyboard events.
    Public Function RespondToMouseDoubleClick(ByVal sender As GUI.Canvas.EH_Canvas, ByVal e As GUI.EH_CanvasMouseEvent) As GUI.Canvas.EH_ObjectResponse Implements GUI.Canvas.IEH_ResponsiveCanvasObject.RespondToMouseDoubleClick
      Return GUI.Canvas.EH_ObjectResponse.Ignore
    End Function
    Public Function RespondToKeyDown(ByVal sender As GUI.Canvas.EH_Canvas, ByVal e As System.Windows.Forms.KeyEventArgs) As GUI.Canvas.EH_ObjectResponse Implements GUI.Canvas.IEH_ResponsiveCanvasObject.RespondToKeyDown
      Return GUI.Canvas.EH_ObjectResponse.Ignore
    End Function
    Public Function RespondToKeyUp(ByVal sender As GUI.Canvas.EH_Canvas, ByVal e As System.Windows.Forms.KeyEventArgs) As GUI.Canvas.EH_ObjectResponse Implements GUI.Canvas.IEH_ResponsiveCanvasObject.RespondToKeyUp
      Return GUI.Canvas.EH_ObjectResponse.Ignore
    End Function

    'Deal with Mouse Down for the selected grip.
    Public Overridable Function RespondToMouseDown(ByVal sender As GUI.Canvas.EH_Canvas, ByVal e As GUI.EH_CanvasMouseEvent) As GUI.Canvas.EH_ObjectResponse Implements GUI.Canvas.IEH_ResponsiveCanvasObject.RespondToMouseDown
      ' Only an unlocked left-button press that lands within 10 pixels of a grip starts a drag and
      ' returns Capture; every other press returns Ignore.
      If (e.Button = System.Windows.Forms.MouseButtons.Left) AndAlso (Me.LockGrips = False) Then
        Dim i As Integer = Me.NearestGrip(e.CanvasLocation, 10)
        If (i < 0) Then Return GUI.Canvas.EH_ObjectResponse.Ignore

        m_grip_drag_active = True
        m_grip_drag_index = i
        Return GUI.Canvas.EH_ObjectResponse.Capture
      End If

      Return GUI.Canvas.EH_ObjectResponse.Ignore
    End Function
    'Deal with Mouse Move for the selected grip.
    Public Overridable Function RespondToMouseMove(ByVal sender As GUI.Canvas.EH_Canvas, ByVal e As GUI.EH_CanvasMouseEvent) As GUI.Canvas.EH_ObjectResponse Implements GUI.Canvas.IEH_ResponsiveCanvasObject.RespondToMouseMove
      ' m_grip_drag_active guarantees that m_grip_drag_index was set by RespondToMouseDown; the
      ' method returns Ignore even while it moves a grip.
      If (e.Button = System.Windows.Forms.MouseButtons.Left) AndAlso (Me.LockGrips = False) AndAlso (m_grip_drag_active) Then
        Dim gg As EH_GraphGrip = m_graph.Grips(m_grip_drag_index)
        Dim old_ux As Double = gg.X, old_uy As Double = gg.Y
        ' Example: with region (100,50,200,100), the cursor at (150,75) gives ui 0.25 and uj 0.25,
        ' and the flip makes this unit point (0.25,0.75).
        Dim pt As PointF = Me.ToUnitBox(e.CanvasLocation)
        Dim new_ux As Double = pt.X, new_uy As Double = pt.Y

        ' A vertical grip keeps its X and so only slides up and down; a horizontal grip keeps its
        ' Y.
        If (gg.Constraint = EH_GripConstraint.vertical) Then new_ux = old_ux
        If (gg.Constraint = EH_GripConstraint.horizontal) Then new_uy = old_uy

        ' A move that leaves the grip in place raises no event at all.
        If (new_ux = old_ux AndAlso new_uy = old_uy) Then Return GUI.Canvas.EH_ObjectResponse.Ignore

        gg.X = new_ux
        gg.Y = new_uy
        ' The position is compared again after OnGripChanged, so the container event fires only if
        ' the grip still differs from its old position after that call.
        gg.OnGripChanged(True)
        If (gg.X <> old_ux OrElse gg.Y <> old_uy) Then OnGraphChanged(True)
      End If
      Return GUI.Canvas.EH_ObjectResponse.Ignore
    End Function
    'Deal with Mouse Up for the selected grip.
    Public Overridable Function RespondToMouseUp(ByVal sender As GUI.Canvas.EH_Canvas, ByVal e As GUI.EH_CanvasMouseEvent) As GUI.Canvas.EH_ObjectResponse Implements GUI.Canvas.IEH_ResponsiveCanvasObject.RespondToMouseUp
      ' LockGrips is not checked here, so a drag that is already running always ends, and it
      ' raises one final non-intermediate change even if the grip never moved.
      If (e.Button = System.Windows.Forms.MouseButtons.Left) AndAlso (m_grip_drag_active) Then
        m_grip_drag_active = False : m_grip_drag_index = -1 : OnGraphChanged(False)
        Return GUI.Canvas.EH_ObjectResponse.Release
      End If
      Return GUI.Canvas.EH_ObjectResponse.Ignore
    End Function

    ''' <summary>
    ''' Compares squared distances, so no square root is taken. Example: radius 10 becomes 100, and
    ''' a grip 6 px across and 8 px down scores 100 and is accepted. The strict "&lt;" keeps the
    ''' lower index on ties, and the result is -1 when no grip qualifies.
    ''' </summary>
    Protected Function NearestGrip(ByVal pt As PointF, ByVal max_search As Double) As Integer
      If (m_graph Is Nothing) Then Return -1
      ' The region is grown by 2 pixels on each side so that grips lying on the frame can be
      ' picked from just outside it.
      Dim gr_bx As RectangleF = RectangleF.Inflate(m_region, 2, 2)
      If gr_bx.Contains(pt) = False Then Return -1

      max_search = max_search * max_search

      Dim rg_k As Integer = -1
      Dim rg_d As Double = Double.MaxValue
      For i As Integer = 0 To m_graph.Grips.Count - 1
        Dim gg As EH_GraphGrip = m_graph.Grips(i)
        Dim gg_pt As PointF = ToRegionBox(gg.Point)
        Dim D_sqrd As Double = (gg_pt.X - pt.X) * (gg_pt.X - pt.X) + (gg_pt.Y - pt.Y) * (gg_pt.Y - pt.Y)
        If D_sqrd < rg_d AndAlso D_sqrd <= max_search Then rg_d = D_sqrd : rg_k = i
      Next
      Return rg_k
    End Function

#End Region

#Region " Rendering. "
    ''' <summary>
    ''' The graph supplies points in unit coordinates for the current region; they are remapped in
    ''' place to pixels and joined as one open polyline. The result is Nothing when there is no
    ''' graph or no points.
    ''' </summary>
    Protected Function SolveGraphPath() As Drawing2D.GraphicsPath
      If (m_graph Is Nothing) Then Return Nothing
      Dim pts() As PointF = m_graph.GDI_GraphPath(m_region)
      If (pts Is Nothing) Then Return Nothing
      RemapPointsToGraphRegion(pts)
      Dim path As New Drawing2D.GraphicsPath
      path.AddLines(pts)
      Return path
    End Function
    ''' <summary>
    ''' Overwrites the array. Example: with region (100,50,200,100), the unit point (0.25,0.75)
    ''' becomes (150,75), the inverse of ToUnitBox.
    ''' </summary>
    Public Sub RemapPointsToGraphRegion(ByVal pts() As PointF)
      If (pts Is Nothing) Then Return
      For i As Integer = 0 To pts.Length - 1
        pts(i) = ToRegionBox(pts(i))
      Next
    End Sub
    ''' <summary>
    ''' Also clears the wrapped graph's own caches, so either object's stale data is dropped
    ''' together.
    ''' </summary>
    Public Sub ClearCaches()
      m_graphpath = Nothing
      If (m_graph Is Nothing = False) Then m_graph.ClearCaches()
    End Sub
    ''' <summary>
    ''' Each Pre hook that returns anything other than none suppresses that stage's default drawing,
    ''' while the matching Post hook always runs. The invalid icon goes under the curve, and the
    ''' grips have no Pre hook at this level. Without a graph the background is drawn more
    ''' transparent, and nothing else is drawn.
    ''' </summary>
    Public Sub Render(ByVal G As Graphics, ByVal bIncludeDomainTags As Boolean)
      If (m_graph Is Nothing) Then
        Me.Render_GraphBackground(G, m_region, False)

      Else
        Me.Render_GraphBackground(G, m_region, True)
        If (m_graph.Draw_PreRenderGrid(G, Me) = EH_GraphDrawInstruction.none) Then Me.Render_GraphGrid(G, m_region)
        m_graph.Draw_PostRenderGrid(G, Me)
        If (m_graph.IsValid = False) Then Me.Internal_Render_InvalidIcon(G)
        If (m_graph.Draw_PreRenderGraph(G, Me) = EH_GraphDrawInstruction.none) Then Me.Internal_Render_Graph(G)
        m_graph.Draw_PostRenderGraph(G, Me)
        Me.Internal_Render_Grips(G)
        If (m_graph.Draw_PreRenderTags(G, Me) = EH_GraphDrawInstruction.none) Then
          If (bIncludeDomainTags) Then
            Me.Internal_Render_TagX(G, m_region, m_x0, m_x1)
            Me.Internal_Render_TagY(G, m_region, m_y0, m_y1)
          End If
        End If
        m_graph.Draw_PostRenderTags(G, Me)
      End If
    End Sub
    Protected Sub Internal_Render_Graph(ByVal G As Graphics)
      If (m_graph Is Nothing) Then Return
      ' Solved only when the cache is empty; it is rebuilt after ClearCaches.
      If (m_graphpath Is Nothing) Then m_graphpath = SolveGraphPath()
      If (m_graphpath Is Nothing) Then Return

      G.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
      ' Clipping keeps parts of the curve outside the unit range from spilling past the frame.
      G.SetClip(m_region)
      Dim p As Drawing.Pen = Render_GraphPen()
      G.DrawPath(p, m_graphpath)
      ' Render_GraphPen returns a new pen on every call, so it is disposed here.
      p.Dispose()
      G.ResetClip()
    End Sub
    Protected Sub Internal_Render_Grips(ByVal G As Graphics)
      If (m_lockgrips = True) Then Return
      If (m_graph Is Nothing) Then Return
      If (m_graph.Grips Is Nothing) Then Return

      ' Guide lines for constrained grips are drawn in a separate first pass, so every grip is
      ' painted on top of all lines.
      For Each gg As EH_GraphGrip In m_graph.Grips
        Select Case (gg.Constraint)
          Case EH_GripConstraint.horizontal
            Dim y As Integer = Convert.ToInt32(Me.ToRegionBox_y(gg.Y))
            If (gg.Constraint = EH_GripConstraint.horizontal) Then Internal_Render_HorizontalConstraint(G, y)
          Case EH_GripConstraint.vertical
            Dim x As Integer = Convert.ToInt32(Me.ToRegionBox_x(gg.X))
            If (gg.Constraint = EH_GripConstraint.vertical) Then Internal_Render_VerticalConstraint(G, x)
        End Select
      Next

      ' The clip is widened by 1 pixel so grips on the frame survive integer rounding; grips
      ' outside it are not drawn, but their Post hook still runs.
      Dim clip As RectangleF = m_region : clip.Inflate(1, 1)
      For i As Integer = 0 To m_graph.Grips.Count - 1
        If (m_graph.Draw_PreRenderGrip(G, Me, i) = EH_GraphDrawInstruction.none) Then
          Dim gg As EH_GraphGrip = m_graph.Grips(i)
          Dim x As Integer = Convert.ToInt32(Me.ToRegionBox_x(gg.X))
          Dim y As Integer = Convert.ToInt32(Me.ToRegionBox_y(gg.Y))
          If clip.Contains(x, y) Then Me.Internal_Render_Grip(G, x, y)
        End If
        m_graph.Draw_PostRenderGrip(G, Me, i)
      Next
    End Sub
    Protected Sub Internal_Render_TagX(ByVal g As Graphics, ByVal graphrec As RectangleF, ByVal r_a As Double, ByVal r_b As Double)
      ' The numbers are formatted with the current culture.
      Dim tag As String = String.Format("{0} : {1}", r_a, r_b)
      Me.Internal_Render_TextTag(g, graphrec, True, tag)
    End Sub
    Protected Sub Internal_Render_TagY(ByVal g As Graphics, ByVal graphrec As RectangleF, ByVal r_a As Double, ByVal r_b As Double)
      Dim tag As String = String.Format("{0} : {1}", r_a, r_b)
      Me.Internal_Render_TextTag(g, graphrec, False, tag)
    End Sub
    ''' <summary>
    ''' The X tag sits in the lower-right corner and the Y tag in the upper-left. Nothing is drawn
    ''' below a scale of 0.6, and ClearType is used only at exactly 1.
    ''' </summary>
    Protected Sub Internal_Render_TextTag(ByVal g As Graphics, ByVal graphrec As RectangleF, ByVal lowerright As Boolean, ByVal tag As String)
      Dim scaleX As Single = GUI.Canvas.EH_UI_Box.TransformScale(g)
      If (scaleX = 1.0F) Then
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
      ElseIf scaleX < 0.6F Then
        Return
      Else
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
      End If
      Dim f_bg As SolidBrush = Nothing
      Dim f_ft As SolidBrush = Nothing
      Dim p_ft As Pen = Nothing
      Me.Internal_Render_TagGDIObjects(scaleX, f_bg, f_ft, p_ft)

      Dim size As SizeF = g.MeasureString(tag, EH_FontServer.Small)
      Dim tag_rect As Drawing.Rectangle
      If (lowerright) Then
        ' The box is padded by 5 px in width and 2 px in height and ends flush with the region's
        ' right and bottom edges. Example: right 300, bottom 150 and text 40x12 give the rectangle
        ' (255,136,45,14).
        tag_rect = New Drawing.Rectangle(System.Convert.ToInt32(graphrec.Right - size.Width) - 5, System.Convert.ToInt32(graphrec.Bottom - size.Height) - 2, Convert.ToInt32(size.Width) + 5, Convert.ToInt32(size.Height) + 2)
      Else
        tag_rect = New Drawing.Rectangle(System.Convert.ToInt32(graphrec.Left), System.Convert.ToInt32(graphrec.Top), Convert.ToInt32(size.Width) + 5, Convert.ToInt32(size.Height) + 2)
      End If
      Dim field_format As New Drawing.StringFormat : field_format.LineAlignment = Drawing.StringAlignment.Center : field_format.Alignment = Drawing.StringAlignment.Center : field_format.Trimming = StringTrimming.EllipsisCharacter
      g.FillRectangle(f_bg, tag_rect)
      g.DrawString(tag, EH_FontServer.Small, f_ft, tag_rect, field_format)
      g.DrawRectangle(p_ft, tag_rect)

      ' The brushes and pen were created by Internal_Render_TagGDIObjects through ByRef, so this
      ' method owns them and disposes them.
      f_bg.Dispose() : f_ft.Dispose() : p_ft.Dispose() : field_format.Dispose()
    End Sub
    ''' <summary>
    ''' Starts with white and black; below a zoom of 1 both colors get an alpha from
    ''' EH_UI_Box.InterpolateAlphaGradient. The caller must dispose all three objects.
    ''' </summary>
    Protected Sub Internal_Render_TagGDIObjects(ByVal zoom As Single, ByRef bg_brush As SolidBrush, ByRef fg_brush As SolidBrush, ByRef fg_pen As Pen)
      Dim bg_color As Color = Color.White
      Dim fg_color As Color = Color.Black
      If (zoom < 1.0) Then
        Dim alpha As Integer = GUI.Canvas.EH_UI_Box.InterpolateAlphaGradient(0.6, 0.9, 0, 255, zoom)
        bg_color = Color.FromArgb(alpha, bg_color)
        fg_color = Color.FromArgb(alpha, fg_color)
      End If

      bg_brush = New SolidBrush(bg_color)
      fg_brush = New SolidBrush(fg_color)
      fg_pen = New Pen(fg_color)
    End Sub
    Protected Sub Internal_Render_VerticalConstraint(ByVal g As Graphics, ByVal x As Integer)
      ' The strict comparisons skip lines lying on or outside the frame.
      If (x <= m_region.Left) OrElse (x >= m_region.Right) Then Return
      Dim p As Drawing.Pen = Render_GuidePen()
      g.DrawLine(p, CSng(x), m_region.Bottom, CSng(x), m_region.Top)
      p.Dispose()
    End Sub
    Protected Sub Internal_Render_HorizontalConstraint(ByVal g As Graphics, ByVal y As Integer)
      If (y <= m_region.Top) OrElse (y >= m_region.Bottom) Then Return
      Dim p As Drawing.Pen = Render_GuidePen()
      g.DrawLine(p, m_region.Left, CSng(y), m_region.Right, CSng(y))
      p.Dispose()
    End Sub
    Protected Sub Internal_Render_Grip(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer)
      ' A 6x6 circle centered on the given pixel.
      Dim rec As New Rectangle(x - 3, y - 3, 6, 6)
      Dim pen As New Pen(Color.Black, 2.0F)
      g.FillEllipse(Drawing.Brushes.White, rec)
      g.DrawEllipse(pen, rec)
      pen.Dispose()
    End Sub
    Protected Sub Internal_Render_InvalidIcon(ByVal g As Graphics)
      Dim icon As Drawing.Bitmap = My.Resources.Error_40x40
      ' Centered on the region using the bitmap's own size.
      g.DrawImage(icon, Convert.ToInt32(m_region.X + 0.5 * m_region.Width - 0.5 * icon.Width), Convert.ToInt32(m_region.Y + 0.5 * m_region.Height - 0.5 * icon.Height), icon.Width, icon.Height)
      icon.Dispose()
    End Sub
    Protected Sub Internal_Render_LockedIcon(ByVal g As Graphics)
    End Sub

    ''' <summary>
    ''' Shared, so the frame can be drawn without a container; the fill alpha is 150 when active and
    ''' 100 otherwise.
    ''' </summary>
    Public Shared Sub Render_GraphBackground(ByVal G As Graphics, ByVal region As RectangleF, ByVal bActive As Boolean)
      Dim grp_alpha As Integer = 100
      If (bActive) Then grp_alpha = 150
      Dim grp_brush As New SolidBrush(Color.FromArgb(grp_alpha, Color.White))
      G.FillRectangle(grp_brush, region)
      grp_brush.Dispose()
      G.DrawRectangle(Pens.Black, Convert.ToInt32(region.X), Convert.ToInt32(region.Y), Convert.ToInt32(region.Width), Convert.ToInt32(region.Height))
    End Sub
    Public Shared Sub Render_GraphGrid(ByVal G As Graphics, ByVal region As RectangleF)
      Dim grp_rect As New Drawing.Rectangle(Convert.ToInt32(region.X), Convert.ToInt32(region.Y), Convert.ToInt32(region.Width), Convert.ToInt32(region.Height))
      Dim grid_pen_light As New Pen(Color.FromArgb(25, Color.Black))
      Dim grid_pen_heavy As New Pen(Color.FromArgb(150, Color.Black))

      Dim x As Single
      Dim t As Single = 0.1F
      ' Draws lines at 0.1 to 0.9 of the width; after the ninth step t is about 1.0, which fails
      ' the 0.99 test despite float drift, so no line lands on the frame.
      Do
        x = grp_rect.X + t * grp_rect.Width
        G.DrawLine(grid_pen_light, x, grp_rect.Top, x, grp_rect.Bottom)
        t += 0.1F
      Loop While t <= 0.99F

      Dim y As Single
      Dim u As Single = 0.1F
      Do
        y = grp_rect.Y + u * grp_rect.Height
        G.DrawLine(grid_pen_light, grp_rect.Left, y, grp_rect.Right, y)
        u += 0.1F
      Loop While (u <= 0.99F)

      G.DrawRectangle(grid_pen_heavy, grp_rect)
      grid_pen_heavy.Dispose() : grid_pen_light.Dispose()
    End Sub
    Public Shared Function Render_GuidePen() As Drawing.Pen
      Dim p As New Pen(Color.DarkRed) : p.DashPattern = New Single() {2.0F, 2.0F} : Return p
    End Function
    Public Shared Function Render_GraphPen() As Drawing.Pen
      Dim p As Drawing.Pen = New Pen(Color.Black, 2.0F) : p.LineJoin = Drawing2D.LineJoin.Round : Return p
    End Function

    ''' <summary>
    ''' Shared counterparts taking a unit parameter; values at 0 or 1 and beyond are skipped, and
    ''' the horizontal version measures t up from the bottom edge.
    ''' </summary>
    Public Shared Sub Render_VerticalConstraint(ByVal g As Graphics, ByVal rec As RectangleF, ByVal t As Double)
      If (t <= 0.0) OrElse (t >= 1.0) Then Return
      Dim x As Integer = Convert.ToInt32(rec.X + t * rec.Width)
      Dim p As Drawing.Pen = Render_GuidePen()
      g.DrawLine(p, x, rec.Bottom, x, rec.Top)
      p.Dispose()
    End Sub
    Public Shared Sub Render_HorizontalConstraint(ByVal g As Graphics, ByVal rec As RectangleF, ByVal t As Double)
      If (t <= 0.0) OrElse (t >= 1.0) Then Return
      Dim y As Integer = Convert.ToInt32(rec.Bottom - t * rec.Height)
      Dim p As Drawing.Pen = Render_GuidePen()
      g.DrawLine(p, rec.Left, y, rec.Right, y)
      p.Dispose()
    End Sub
#End Region

#Region " Public access. "
    ''' <summary>
    ''' Example: with x0 2 and x1 6, ToX(0.25) is 3 and FromX(3) is 0.25.
    ''' </summary>
    Public Function ToX(ByVal t_unit As Double) As Double
      Return (m_x0 + t_unit * (m_x1 - m_x0))
    End Function
    Public Function ToY(ByVal t_unit As Double) As Double
      Return (m_y0 + t_unit * (m_y1 - m_y0))
    End Function
    Public Function FromX(ByVal t As Double) As Double
      Return (t - m_x0) / (m_x1 - m_x0)
    End Function
    Public Function FromY(ByVal t As Double) As Double
      Return (t - m_y0) / (m_y1 - m_y0)
    End Function


    Public Function ToUnitBox(ByVal pt As PointF) As PointF
      Dim ui As Single = (pt.X - m_region.X) / m_region.Width
      Dim uj As Single = (pt.Y - m_region.Y) / m_region.Height
      Return New PointF(ui, 1.0F - uj)
    End Function
    Public Function ToRegionBox(ByVal pt As PointF) As PointF
      Return New PointF(Me.ToRegionBox_x(pt.X), Me.ToRegionBox_y(pt.Y))
    End Function

    Public Function ToRegionBox_x(ByVal x As Double) As Single
      Return (m_region.X + Convert.ToSingle(x) * m_region.Width)
    End Function
    ''' <summary>
    ''' Y is flipped: unit 0 is the bottom edge and unit 1 the top.
    ''' </summary>
    Public Function ToRegionBox_y(ByVal y As Double) As Single
      Return (m_region.Bottom - Convert.ToSingle(y) * m_region.Height)
    End Function

    ''' <summary>
    ''' Domain x goes to unit, through the graph, and back to domain y. Example: x 2..6, y 10..20, t
    ''' 3 gives unit 0.25; a graph value of 0.5 then returns 15. It throws if there is no graph.
    ''' </summary>
    Public Function ValueAt(ByVal t As Double) As Double
      Return Me.ToY(m_graph.ValueAt(Me.FromX(t)))
    End Function
    ''' <summary>
    ''' Any exception, including one from a missing graph, becomes NaN.
    ''' </summary>
    Public Function TryValueAt(ByVal t As Double) As Double
      Try
        Return Me.ValueAt(t)
      Catch ex As Exception
        Return Double.NaN
      End Try
    End Function
#End Region

#Region " I/O "
    ''' <summary>
    ''' LockGrips and the Domain chunk are written before the graph check, so a null graph returns
    ''' False after they are already stored. The graph's data goes into the same chunk as its type
    ''' id and name.
    ''' </summary>
    Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements GH_IO.GH_ISerializable.Write
      Dim chunk As GH_IO.Serialization.GH_IWriter

      writer.SetBoolean("LockGrips", Me.LockGrips)
      chunk = writer.CreateChunk("Domain")
      chunk.SetDouble("x0", Me.X0)
      chunk.SetDouble("x1", Me.X1)
      chunk.SetDouble("y0", Me.Y0)
      chunk.SetDouble("y1", Me.Y1)

      If (m_graph Is Nothing) Then
        writer.AddMessage("Graph object is null, this should not have happened", GH_IO.Serialization.GH_Message_Type.error)
        Return False

      Else
        chunk = writer.CreateChunk("Graph")
        chunk.SetGuid("container_id", m_graph.GraphTypeID)
        chunk.SetString("container_name", m_graph.Name)
        Return m_graph.Write(chunk)
      End If
    End Function
    ''' <summary>
    ''' The current graph is detached first, so every failure path leaves the container without a
    ''' graph. A missing Graph chunk still counts as success.
    ''' </summary>
    Public Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean Implements GH_IO.GH_ISerializable.Read
      Me.LockGrips = reader.GetBoolean("LockGrips")
      Me.Graph = Nothing

      Dim rx As GH_IO.Serialization.GH_IReader
      rx = reader.FindChunk("Domain")
      If (rx Is Nothing) Then
        reader.AddMessage("Domain chunk is missing. This archive is corrupt.", GH_IO.Serialization.GH_Message_Type.error)
        Return False
      End If
      m_x0 = rx.GetDouble("x0")
      m_x1 = rx.GetDouble("x1")
      m_y0 = rx.GetDouble("y0")
      m_y1 = rx.GetDouble("y1")

      rx = reader.FindChunk("Graph")
      If (rx Is Nothing) Then Return True
      Dim graph_id As Guid = rx.GetGuid("container_id")
      Dim name As String = rx.GetString("container_name")

      ' The graph instance comes from its stored type id; the stored name is used only in the
      ' error message.
      Dim g As IEH_Graph = Plugin.EH_InstanceServer.ComponentServer.EmitGraph(graph_id)
      If (g Is Nothing) Then
        reader.AddMessage(String.Format("Graph {0} could not be instantiated.", name), GH_IO.Serialization.GH_Message_Type.error)
        Return False
      ElseIf g.Read(rx) Then
        ' The Graph setter hooks the change handler and clears the container's cached path as
        ' well.
        g.ClearCaches() : Me.Graph = g
      Else
        Me.Graph = Nothing : Return False
      End If

      Return True
    End Function
#End Region

  End Class

End Namespace
