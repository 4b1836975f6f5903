' Sizes and draws a component on the canvas: a central object box plus a column of parameter boxes
' on each side, wrapped in an extents rectangle. PerformLayout computes the object box, then
' LayoutParamAttributes places every input and output parameter's box and grows m_Extents around
' them. It also adds jagged edge shapes for a side that has no parameters. GenerateUIData turns
' that layout into cached UI boxes and name-tag positions. The cache is kept until
' OnDisplayExpired nulls it, and it runs layout first if the boxes are still empty. Render uses
' the cache per channel.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Imports RMA.OpenNURBS

Imports Grasshopper.GUI.Canvas

Namespace Kernel.Attributes
  ''' <summary>
  ''' Attributes of a component: they lay out and render both the component and the attribute boxes
  ''' of its parameters.
  ''' </summary>
  Public Class EH_ComponentAttributes : Inherits EH_Attributes

#Region "construction, parameters and doody"

    ''' <summary>
    ''' The component whose parameter lists drive layout and rendering; the constructor and the
    ''' Owner setter only ever assign components here.
    ''' </summary>
    Protected m_Owner As IEH_Component

    ''' <summary>
    ''' Read once from the settings server when the type is first used, defaulting to False, and
    ''' shared by every instance.
    ''' </summary>
    Private Shared m_DrawComponentIcons As Boolean = Grasshopper.Plugin.EH_InstanceServer.SettingsServer.GetValue("DrawIcons", False)
    Public Shared Property DrawComponentIcons() As Boolean
      Get
        Return m_DrawComponentIcons
      End Get
      Set(ByVal value As Boolean)
        m_DrawComponentIcons = value
        ' The new value is also persisted; layout heights depend on it, but existing boxes keep
        ' their size until PerformLayout runs again.
        Grasshopper.Plugin.EH_InstanceServer.SettingsServer.SetValue("DrawIcons", value)
      End Set
    End Property

    ''' <summary>
    ''' Initialize a new instance of the <see cref="EH_ComponentAttributes"/> class, and associate it 
    ''' with the specified component.
    ''' </summary>
    ''' <param name="nComponent">The component to associate these attributes with.</param>
    Public Sub New(ByVal nComponent As IEH_Component)
      ASSERT(nComponent IsNot Nothing, "EH_ComponentAttributes cannot be constructed without a valid Component pointer")
      m_Owner = nComponent
    End Sub

#End Region

#Region "properties"

    ''' <summary>
    ''' Specifies which component is the owner of these attributes.
    ''' </summary>
    Public Overrides Property Owner() As IEH_DefinitionObject
      Get
        Return m_Owner
      End Get
      Set(ByVal value As IEH_DefinitionObject)
        ASSERT(value IsNot Nothing, "Attribute owner cannot be null")
        ' Only components are accepted, because layout and rendering walk the owner's InputParams
        ' and OutputParams.
        ASSERT(TypeOf value Is IEH_Component, "Attribute owner cannot be non-component")
        m_Owner = CType(value, IEH_Component)
      End Set
    End Property

#End Region

    Public Overrides Function Duplicate() As IEH_Attributes
      ' The copy is bound to the same owner component rather than a copy of it; CopyDefaultData
      ' carries over the base attribute data.
      Dim attr As New EH_ComponentAttributes(m_Owner)
      attr.CopyDefaultData(Me)
      Return attr
    End Function

    Public Overrides Sub AppendToAttributeTree(ByVal aList As System.Collections.Generic.List(Of IEH_Attributes))
      ' Parameter attributes follow whatever the base call appends, all inputs before all outputs.
      MyBase.AppendToAttributeTree(aList)

      'Append children
      For Each iParam As IEH_Param In m_Owner.InputParams
        iParam.Attributes.AppendToAttributeTree(aList)
      Next
      For Each iParam As IEH_Param In m_Owner.OutputParams
        iParam.Attributes.AppendToAttributeTree(aList)
      Next
    End Sub

    ''' <summary>
    ''' The object box sits at the pivot, 24 wide (room for the icon or the vertical nickname) and
    ''' 20 high per row of the side with more parameters; without icons it is at least as high as
    ''' the nickname. The parameter boxes are then laid out on either side and the extents take
    ''' them in.
    ''' </summary>
    Public Overrides Function PerformLayout() As Boolean
      ' One row per parameter on the busier side, at least one; e.g. 3 inputs and 2 outputs give 3
      ' rows, so a height of 60.
      Dim rows As Integer = Math.Max(1, Math.Max(m_Owner.InputParams.Count, m_Owner.OutputParams.Count))
      Dim height As Single = rows * 20.0F
      ' Without icons the nickname is drawn vertically, so the box must fit its width plus 10; a
      ' 70-wide nickname stretches a 60 box to 80.
      If Not DrawComponentIcons Then height = Math.Max(height, EH_FontServer.StringWidth(m_Owner.NickName, EH_FontServer.Large) + 10.0F)

      m_ObjectBox = New RectangleF(Pivot.X, Pivot.Y, 24.0F, height)
      m_Extents = m_ObjectBox
      ' Cleared first because LayoutParamAttributes adds new edge shapes each time, which would
      ' otherwise pile up.
      render_customshapes.Clear()
      LayoutParamAttributes()

      ' Drops the cached UI boxes so the next render rebuilds them from the new geometry.
      OnDisplayExpired()
      Return MyBase.PerformLayout()
    End Function

    Protected Sub LayoutParamAttributes()
      LayoutInputParams()
      LayoutOutputParams()

      ' Gives the object box a 2-unit margin on every side before the parameter boxes are merged
      ' in.
      m_Extents.Inflate(2.0F, 2.0F)
      For Each iParam As IEH_Param In m_Owner.InputParams
        m_Extents = RectangleF.Union(m_Extents, iParam.Attributes.ObjectBox)
      Next
      For Each iParam As IEH_Param In m_Owner.OutputParams
        m_Extents = RectangleF.Union(m_Extents, iParam.Attributes.ObjectBox)
      Next

      ' A side with no parameters gets a jagged edge drawn along the extents instead of parameter
      ' boxes.
      If m_Owner.InputParams.Count = 0 Then _
        render_customshapes.Add(CreateJaggedEdge(m_Extents, AnchorStyles.Left))

      If m_Owner.OutputParams.Count = 0 Then _
       render_customshapes.Add(CreateJaggedEdge(m_Extents, AnchorStyles.Right))
    End Sub
    Protected Sub LayoutInputParams()
      Dim count As Integer = m_Owner.InputParams.Count
      If count <= 0 Then Exit Sub

      ' Every input box shares the widest nickname width plus 10 padding, and is never narrower
      ' than 15.
      Dim width As Integer = 15
      For Each param As IEH_Param In m_Owner.InputParams
        Dim curWidth As Integer = EH_FontServer.StringWidth(param.NickName, EH_FontServer.Standard) + 10
        width = Math.Max(width, curWidth)
      Next param

      ' Rows split the object box height evenly; e.g. a height of 50 with 3 inputs gives rows
      ' about 16.67 high, at Y offsets rounded to 0, 17 and 33.
      Dim itemHeight As Double = m_ObjectBox.Height / count
      For i As Integer = 0 To count - 1
        Dim iPar As IEH_Param = m_Owner.InputParams.Item(i)

        ' Input boxes end exactly at the object box's left edge, so they extend leftwards by the
        ' shared width.
        Dim X As Single = m_ObjectBox.X - width
        Dim Y As Single = m_ObjectBox.Y + Convert.ToInt32(i * itemHeight)

        Dim h As Single = Convert.ToSingle(itemHeight)

        iPar.Attributes.Pivot = New PointF(X, Y)
        iPar.Attributes.ObjectBox = New RectangleF(X, Y, width, h)
      Next i
    End Sub
    Protected Sub LayoutOutputParams()
      Dim count As Integer = m_Owner.OutputParams.Count
      If count <= 0 Then Exit Sub

      Dim width As Integer = 15
      For Each param As IEH_Param In m_Owner.OutputParams
        Dim curWidth As Integer = EH_FontServer.StringWidth(param.NickName, EH_FontServer.Standard) + 10
        width = Math.Max(width, curWidth)
      Next param

      Dim itemHeight As Double = m_ObjectBox.Height / count
      For i As Integer = 0 To count - 1
        Dim iPar As IEH_Param = m_Owner.OutputParams.Item(i)

        ' Output boxes start at the object box's right edge and extend rightwards; the rest
        ' mirrors LayoutInputParams.
        Dim X As Single = m_ObjectBox.Right
        Dim Y As Single = m_ObjectBox.Y + Convert.ToInt32(i * itemHeight)

        Dim h As Single = Convert.ToSingle(itemHeight)

        iPar.Attributes.Pivot = New PointF(X, Y)
        iPar.Attributes.ObjectBox = New RectangleF(X, Y, width, h)
      Next i
    End Sub

    ''' <summary>
    ''' Each edge is traversed in a direction that makes the teeth point outward; e.g. the left edge
    ''' runs bottom to top, so its offset points towards negative X.
    ''' </summary>
    Protected Function CreateJaggedEdge(ByVal Box As RectangleF, ByVal Edge As AnchorStyles) As GraphicsPath
      Select Case Edge
        Case AnchorStyles.Left : Return CreateJaggedEdge(New PointF(Box.Left, Box.Bottom), New PointF(Box.Left, Box.Top))
        Case AnchorStyles.Right : Return CreateJaggedEdge(New PointF(Box.Right, Box.Top), New PointF(Box.Right, Box.Bottom))
        Case AnchorStyles.Top : Return CreateJaggedEdge(New PointF(Box.Left, Box.Top), New PointF(Box.Right, Box.Top))
        Case AnchorStyles.Bottom : Return CreateJaggedEdge(New PointF(Box.Right, Box.Bottom), New PointF(Box.Left, Box.Bottom))
        Case Else
          Return Nothing
      End Select
    End Function
    Protected Function CreateJaggedEdge(ByVal A As PointF, ByVal B As PointF) As GraphicsPath
      Dim ln As New OnLine(New On3dPoint(A.X, A.Y, 0), New On3dPoint(B.X, B.Y, 0))
      Dim dpth As Double
      Dim nom As On3dVector = ln.Tangent
      ' Tangent crossed with +Z gives (ty, -tx), a perpendicular to the line, scaled to make each
      ' tooth 4 units deep.
      Dim cen As On3dVector = OnUtil.ON_CrossProduct(nom, New On3dVector(0, 0, 1))
      cen *= 4
      dpth = ln.Length
      Dim gp As New GraphicsPath
      ' About one tooth per 6 units, rounded; a 64-long edge gives 10.67, so 11 teeth with dist =
      ' 1/11.
      Dim subdivisions As Integer = Convert.ToInt32(dpth / 6)
      Dim dist As Double = 1 / subdivisions

      ' Stopping at 1 - dist/2 rather than 1 keeps rounding in the summed t from adding an extra
      ' tooth past the end.
      For t As Double = 0 To 1 - 0.5 * dist Step dist
        Dim p0 As On3dPoint = ln.PointAt(t + 0)
        ' Each tooth's apex sits over the middle of its segment, pushed out by the offset vector.
        Dim pC As On3dPoint = ln.PointAt(t + 0.5 * dist) + cen
        Dim p1 As On3dPoint = ln.PointAt(t + 1 * dist)

        Dim pf0 As New PointF(Convert.ToSingle(p0.x), Convert.ToSingle(p0.y))
        Dim pfC As New PointF(Convert.ToSingle(pC.x), Convert.ToSingle(pC.y))
        Dim pf1 As New PointF(Convert.ToSingle(p1.x), Convert.ToSingle(p1.y))

        gp.AddLine(pf0, pfC)
        gp.AddLine(pfC, pf1)
      Next t

      ' Closing the figure joins the last point back to the first, so the zigzag becomes a
      ' fillable region against the straight edge.
      gp.CloseAllFigures()

      Return gp
    End Function

#Region "component pathway"

    'Default component attributes already implement a Path property, but they can do so no longer.
    'Both Grasshopper and Canary support NickNames, which means that multiple components of the same instance
    'can have the same name... This similarly means that multiple component instances can have the same Path.
    Public Overrides ReadOnly Property PathName() As String
      Get
        ' E.g. a component with nickname "Pt" and name "Point" gives "Pt (Point)".
        Return String.Format("{0} ({1})", m_Owner.NickName, m_Owner.Name)
      End Get
    End Property

#End Region

#Region "top level rendering"

    Public Overrides Sub OnDisplayExpired()
      ' With either box null, GenerateUIData rebuilds both boxes and the tag positions on the next
      ' render.
      render_extentsbox = Nothing
      render_objectbox = Nothing
    End Sub

    Protected Overridable Sub GenerateUIData(ByVal iCanvas As EH_Painter)
      ' Lays out lazily if nothing has been measured yet.
      If m_ObjectBox.IsEmpty OrElse m_Extents.IsEmpty Then PerformLayout()
      ' The cache is only reused when both boxes exist.
      If (render_extentsbox IsNot Nothing) AndAlso (render_objectbox IsNot Nothing) Then Exit Sub

      ' The extents box colour follows the owner's runtime message level; any level other than
      ' warning or error stays white.
      Dim iPalette As EH_Box_Palette = EH_Box_Palette.White
      Select Case m_Owner.RuntimeMessageLevel
        Case EH_RuntimeMessageLevel.Warning : iPalette = EH_Box_Palette.Warning
        Case EH_RuntimeMessageLevel.Error : iPalette = EH_Box_Palette.Error
      End Select

      render_extentsbox = New EH_UI_Box(m_Extents, iPalette, 8.0F, 3)
      render_objectbox = New EH_UI_Box(m_ObjectBox, EH_Box_Palette.Black, m_Owner.NickName, EH_FontServer.Large, EH_Box_TextOrientation.Vertical, 8.0F, 3)

      'Define all parameter grips
      For Each iPar As IEH_Param In m_Owner.InputParams
        ' Grips are placed at the Y of each parameter's own grip point.
        render_extentsbox.AddInputGrip(iPar.Attributes.InputGrip.Y)
      Next
      For Each iPar As IEH_Param In m_Owner.OutputParams
        render_extentsbox.AddOutputGrip(iPar.Attributes.OutputGrip.Y)
      Next

      'Cache tag locations
      render_inputparam_tags.Clear()
      render_outputparam_tags.Clear()
      For Each iPar As IEH_Param In m_Owner.InputParams
        Dim Size As SizeF = EH_FontServer.MeasureString(iPar.NickName, EH_FontServer.Standard)
        ' Centres the nickname inside its parameter box; e.g. a 40-wide box and a 25-wide string
        ' put the text 7.5 in from the pivot.
        render_inputparam_tags.Add(New PointF(iPar.Attributes.Pivot.X + 0.5F * (iPar.Attributes.ObjectBox.Width - Size.Width), iPar.Attributes.Pivot.Y + 0.5F * (iPar.Attributes.ObjectBox.Height - Size.Height)))
      Next
      For Each iPar As IEH_Param In m_Owner.OutputParams
        Dim Size As SizeF = EH_FontServer.MeasureString(iPar.NickName, EH_FontServer.Standard)
        render_outputparam_tags.Add(New PointF(iPar.Attributes.Pivot.X + 0.5F * (iPar.Attributes.ObjectBox.Width - Size.Width), iPar.Attributes.Pivot.Y + 0.5F * (iPar.Attributes.ObjectBox.Height - Size.Height)))
      Next
    End Sub

    ''' <summary>
    ''' Cached UI boxes; both are null until GenerateUIData runs and again after OnDisplayExpired.
    ''' </summary>
    Protected render_extentsbox As EH_UI_Box
    Protected render_objectbox As EH_UI_Box
    ''' <summary>
    ''' Tag positions are stored in parameter order, one per parameter, so Render can index them
    ''' alongside the parameter lists.
    ''' </summary>
    Protected render_inputparam_tags As New List(Of PointF)
    Protected render_outputparam_tags As New List(Of PointF)
    ''' <summary>
    ''' Edge shapes rebuilt by each layout pass and filled black when the component renders.
    ''' </summary>
    Protected render_customshapes As New List(Of GraphicsPath)

    Public Overrides Sub Render(ByVal iCanvas As EH_Canvas, ByVal iChannel As EH_CanvasChannel)
      'Draw Containment Box
      GenerateUIData(iCanvas.Painter)

      ' Only the input parameters are asked to draw on the wires channel; the body is drawn on the
      ' objects channel.
      Select Case iChannel
        Case EH_CanvasChannel.Wires
          For Each iPar As IEH_Param In m_Owner.InputParams
            iPar.Attributes.Render(iCanvas, EH_CanvasChannel.Wires)
          Next
        Case EH_CanvasChannel.Objects
          ' Nothing is drawn when the extents, widened by 10, fall outside the visible viewport.
          If iCanvas.Viewport.IsVisible(m_Extents, 10.0F) = False Then Exit Sub

          Dim g As Graphics = iCanvas.Graphics
          g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

          ' Edge shapes are filled before the boxes so the boxes paint over the base of the teeth.
          For Each shp As GraphicsPath In render_customshapes
            iCanvas.Graphics.FillPath(Brushes.Black, shp)
          Next

          If DrawComponentIcons = True Then
            render_extentsbox.RenderToDevice(g, m_Selected, m_Owner.PreviewGeometry, False)

            'Render icon unless zoomed far out
            If iCanvas.Viewport.Zoom >= 0.5 Then
              ' Centres a 24x24 icon on the object box, which is also 24 wide.
              Dim x As Integer = Convert.ToInt32(0.5 * (m_ObjectBox.Left + m_ObjectBox.Right) - 12.0F)
              Dim y As Integer = Convert.ToInt32(0.5 * (m_ObjectBox.Top + m_ObjectBox.Bottom) - 12.0F)

              ' Bicubic smooths the icon when it is shrunk; at zoom 1 or above nearest neighbour
              ' keeps it crisp.
              If iCanvas.Viewport.Zoom < 1.0 Then
                iCanvas.Graphics.InterpolationMode = Drawing2D.InterpolationMode.Bicubic
              Else
                iCanvas.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
              End If

              If m_Owner.Icon_24x24 IsNot Nothing Then
                g.DrawImage(m_Owner.Icon_24x24, x, y, 24, 24)
              Else
                ' A built-in default icon stands in when the component supplies none.
                g.DrawImage(My.Resources.Default_24x24_WhiteIcon, x, y, 24, 24)
              End If
            End If
          Else
            ' Without icons the object box is drawn on top of the extents, carrying the vertical
            ' nickname.
            render_extentsbox.RenderToDevice(g, m_Selected, False)
            render_objectbox.RenderToDevice(g, m_Selected, m_Owner.PreviewGeometry, True)
          End If

          'Render Param Names
          If iCanvas.Viewport.Zoom > 0.4 Then
            Dim scaleX As Single = EH_UI_Box.TransformScale(g)
            ' ClearType is only used when the graphics transform is unscaled; scaled text uses
            ' plain anti-aliasing.
            If scaleX = 1.0F Then
              g.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
            Else
              g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            End If

            Dim iBrush As New SolidBrush(EH_UI_Box.TextColor(render_extentsbox.Palette, m_Selected))
            ' Indexes the tag lists cached in GenerateUIData, so they must match the current
            ' parameter counts.
            For i As Integer = 0 To m_Owner.InputParams.Count - 1
              g.DrawString(m_Owner.InputParams(i).NickName, EH_FontServer.Standard, iBrush, render_inputparam_tags(i))
            Next
            For i As Integer = 0 To m_Owner.OutputParams.Count - 1
              g.DrawString(m_Owner.OutputParams(i).NickName, EH_FontServer.Standard, iBrush, render_outputparam_tags(i))
            Next
            iBrush.Dispose()
          End If
      End Select
    End Sub

#End Region

  End Class
End Namespace
