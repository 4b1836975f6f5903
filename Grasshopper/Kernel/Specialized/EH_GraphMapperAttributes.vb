' Draws two kinds of Grasshopper canvas objects: a graph mapper and a fixed-size placeholder box
' that shows a message. Both classes use the same cycle. PerformLayout moves the extents to the
' pivot and shrinks them into an inner object box. It then clears the cached UI box, so the next
' Render rebuilds that box lazily. Render draws wires on the Wires channel, and draws the box and
' its contents on the Objects channel. The graph mapper gives its inner box to the owner's graph
' container, which draws the graph inside it.
Imports System
Imports System.Drawing
Imports Microsoft.VisualBasic

Imports RMA.Rhino
Imports RMA.OpenNURBS
Imports RMA.OpenGL
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Graphs
Imports System.Drawing.Text

Namespace Kernel.Specialized
  ''' <summary>
  ''' Attributes for an EH_GraphMapper. The graph is drawn by the owner's container inside the inset
  ''' object box, not by this class.
  ''' </summary>
  Public Class EH_GraphMapperAttributes : Inherits EH_Attributes

#Region "members"
    ''' <summary>
    ''' Owner kept as an EH_GraphMapper so that Graph, Container and Sources can be reached without
    ''' casting the base Owner.
    ''' </summary>
    Protected m_Owner As EH_GraphMapper
    ''' <summary>
    ''' Cached box shape. Nothing means it must be rebuilt on the next render, which is how layout
    ''' and display expiry force a redraw at new extents.
    ''' </summary>
    Protected render_graphbox As EH_UI_Box
    ''' <summary>
    ''' Passed to the container's Render to switch domain tags on or off. It is on by default.
    ''' </summary>
    Protected m_draw_domain_tags As Boolean = True
#End Region

    ''' <summary>Default constructor. Owner should never be null</summary>
    Public Sub New(ByVal nOwner As EH_GraphMapper)
      MyBase.New()
      ASSERT(nOwner IsNot Nothing, _
        "Attributes cannot be constructed with a null-reference")

      m_Owner = nOwner
      ' The starting extents are 150 by 150 at the origin. PerformLayout later moves them to the
      ' pivot and insets the object box.
      m_Extents = New Rectangle(0, 0, 150, 150)
      m_ObjectBox = m_Extents
    End Sub
    ''' <summary>Duplicates this set of GDI Attributes</summary>
    Public Overrides Function Duplicate() As IEH_Attributes
      ' The duplicate gets the same owner instance. CopyDefaultData then brings over the
      ' base-class data.
      Dim nAtt As EH_GraphMapperAttributes = New EH_GraphMapperAttributes(m_Owner)
      nAtt.CopyDefaultData(Me)
      Return nAtt
    End Function
    ''' <summary>Gets/Sets the parent object.</summary>
    Public Overrides Property Owner() As IEH_DefinitionObject
      Get
        Return m_Owner
      End Get
      Set(ByVal Value As IEH_DefinitionObject)
        ' The setter rejects null and any owner that is not an EH_GraphMapper before casting, so
        ' m_Owner always holds the typed owner.
        ASSERT(Value IsNot Nothing, _
          "Owner property of EH_GraphMapperAttributes cannot be null")
        ASSERT(TypeOf Value Is EH_GraphMapper, _
          "Owner property of EH_GraphMapperAttributes cannot be a non-EH_GraphMapper object")

        m_Owner = CType(Value, EH_GraphMapper)
      End Set
    End Property
    Public Overrides ReadOnly Property PathName() As String
      Get
        Return "GraphMapper"
      End Get
    End Property
    ''' <summary>Checks if the supplied location lies within this object's borders.</summary>
    Public Overrides Function Contains(ByVal pt As PointF) As Boolean
      ' Hit-testing uses the full extents, including the 6-unit border outside the object box.
      Return m_Extents.Contains(pt)
    End Function

    ''' <summary>Layout all objects using this as a pivot</summary>
    Public Overrides Function PerformLayout() As Boolean
      ' Only the location follows the pivot. Width and height keep their previous values unless
      ' they are below the minimum.
      m_Extents.Location = Pivot
      'Enforce a certain minimal size
      If m_Extents.Width < 100.0F Then m_Extents.Width = 100
      ' Sizes under 100 are raised to 100, so the first layout keeps the constructor's 150 by 150.
      If m_Extents.Height < 100.0F Then m_Extents.Height = 100
      m_ObjectBox = m_Extents
      ' The inset is 6 on each side. For example, 150 by 150 extents give a 138 by 138 region, and
      ' that region is also handed to the container.
      m_ObjectBox.Inflate(-6.0F, -6.0F)

      'Update Container
      If m_Owner.Container IsNot Nothing Then m_Owner.Container.Region = m_ObjectBox

      ' Clearing the cached box makes the next Render rebuild it at the new position.
      OnDisplayExpired()
      Return True
    End Function
    Public Overrides Sub OnDisplayExpired()
      render_graphbox = Nothing
    End Sub
    Public Overrides ReadOnly Property OutputGrip() As PointF
      Get
        ' A runtime override replaces the computed grip. Otherwise the grip sits on the right edge
        ' at half height; for example, top 0 and bottom 150 give y 75.
        If (runtime_outputgripoverride) Then Return runtime_outputgrip
        Return New PointF(m_Extents.Right, (0.5! * (m_Extents.Top + m_Extents.Bottom)))
      End Get
    End Property
    Public Overrides ReadOnly Property InputGrip() As PointF
      Get
        If (runtime_inputgripoverride) Then Return runtime_inputgrip
        ' Mirrors the output grip on the left edge.
        Return New PointF(m_Extents.Left, (0.5! * (m_Extents.Top + m_Extents.Bottom)))
      End Get
    End Property

    Public Property DrawDomainTags() As Boolean
      Get
        Return m_draw_domain_tags
      End Get
      Set(ByVal value As Boolean)
        m_draw_domain_tags = value
      End Set
    End Property

#Region "CanvasSupport"
    Protected Sub GenerateUIData()
      ' Returns at once while a cached box exists, so the palette choice below is only
      ' reconsidered after OnDisplayExpired.
      If render_graphbox IsNot Nothing Then Return
      ' The Error palette is used only when the runtime message level is Error. Every other level
      ' gets the Black palette.
      If m_Owner.RuntimeMessageLevel = EH_RuntimeMessageLevel.Error Then
        render_graphbox = New Grasshopper.GUI.Canvas.EH_UI_Box(m_Extents, EH_Box_Palette.Error, 30, 5)
      Else
        render_graphbox = New Grasshopper.GUI.Canvas.EH_UI_Box(m_Extents, EH_Box_Palette.Black, 30, 5)
      End If
      ' Grip markers are placed at the current grip heights, including any runtime override.
      render_graphbox.AddInputGrip(InputGrip.Y)
      render_graphbox.AddOutputGrip(OutputGrip.Y)
    End Sub
    Public Overrides Sub Render(ByVal iCanvas As Grasshopper.GUI.Canvas.EH_Canvas, ByVal iChannel As Grasshopper.GUI.Canvas.EH_CanvasChannel)
      If iChannel = EH_CanvasChannel.Wires Then
        ' Wires are drawn only when the owner has at least one source.
        If m_Owner.SourceCount > 0 Then RenderConnections(iCanvas.Painter, m_Owner.Sources)
      End If

      If iChannel = EH_CanvasChannel.Objects Then
        ' The box is drawn first, so the graph or the empty background is painted on top of it.
        GenerateUIData()
        render_graphbox.RenderToDevice(iCanvas.Graphics, Selected, False)

        'draw graph
        If m_Owner.Graph Is Nothing Then
            ' Without a graph, only the background is filled into the object box.
            EH_GraphContainer.Render_GraphBackground(iCanvas.Graphics, m_ObjectBox, False)
        Else
            ' With a graph, the container draws it in the region it was given during
            ' PerformLayout.
            m_Owner.Container.Render(iCanvas.Graphics, m_draw_domain_tags)
        End If
      End If
    End Sub
#End Region

  End Class


  ''' <summary>
  ''' Attributes for EH_GraphMapperPlaceholder. They draw an Error-palette box with a centred
  ''' message instead of a graph.
  ''' </summary>
  Public Class EH_GraphMapperPlaceholderAttributes : Inherits EH_Attributes

#Region "Members"
    Protected m_Owner As EH_GraphMapperPlaceholder
    Protected render_box As Grasshopper.GUI.Canvas.EH_UI_Box
#End Region

    Public Sub New(ByVal nOwner As EH_GraphMapperPlaceholder)
      MyBase.New()
      ASSERT(nOwner IsNot Nothing, _
        "Placeholder Attributes cannot be constructed with a null-reference")
      m_Owner = nOwner
      ' These sizes only hold until the first layout, which always overwrites them with 200 by
      ' 150.
      m_Extents = New Rectangle(0, 0, 100, 100)
      m_ObjectBox = m_Extents
    End Sub
    Public Overrides Function Duplicate() As IEH_Attributes
      Dim nAtt As EH_GraphMapperPlaceholderAttributes = New EH_GraphMapperPlaceholderAttributes(m_Owner)
      nAtt.CopyDefaultData(Me)
      Return nAtt
    End Function
    Public Overrides Property Owner() As IEH_DefinitionObject
      Get
        Return m_Owner
      End Get
      Set(ByVal Value As IEH_DefinitionObject)
        ASSERT(Value IsNot Nothing, _
          "Owner property of EH_PlaceholderAttributes cannot be null")
        ASSERT(TypeOf Value Is EH_GraphMapperPlaceholder, _
          "Owner property of EH_PlaceholderAttributes cannot be a non-EH_Placeholder object")

        m_Owner = CType(Value, EH_GraphMapperPlaceholder)
      End Set
    End Property
    Public Overrides ReadOnly Property PathName() As String
      Get
        Return "Placeholder"
      End Get
    End Property
    Public Overrides Function Contains(ByVal pt As PointF) As Boolean
      Return m_Extents.Contains(pt)
    End Function

    Public Overrides ReadOnly Property InputGrip() As PointF
      Get
        If (runtime_inputgripoverride) Then Return runtime_inputgrip
        Return New PointF(m_Extents.Left, (0.5! * (m_Extents.Top + m_Extents.Bottom)))
      End Get
    End Property
    Public Overrides ReadOnly Property OutputGrip() As PointF
      Get
        If (runtime_outputgripoverride) Then Return runtime_outputgrip
        Return New PointF(m_Extents.Right, (0.5! * (m_Extents.Top + m_Extents.Bottom)))
      End Get
    End Property
    Public Overrides Function PerformLayout() As Boolean
      'Modify extents to match the current Pivot values.
      m_Extents.Location = Pivot
      ' The size is fixed whatever the previous extents were. The object box is then inset 5 per
      ' side, which leaves 190 by 140 for the text.
      m_Extents.Width = 200
      m_Extents.Height = 150
      m_ObjectBox = m_Extents
      m_ObjectBox.Inflate(-5.0F, -5.0F)

      OnDisplayExpired()
      Return True
    End Function
    Public Overrides Sub OnDisplayExpired()
      render_box = Nothing
    End Sub

#Region "CanvasSupport"
    Protected Sub GenerateUIData()
      If render_box IsNot Nothing Then Return
      ' Built once per layout and always in the Error palette, whatever the owner's message level.
      render_box = New Grasshopper.GUI.Canvas.EH_UI_Box(m_Extents, EH_Box_Palette.Error, 15, 15)
      render_box.AddInputGrip(InputGrip.Y)
      render_box.AddOutputGrip(OutputGrip.Y)
    End Sub
    Public Overrides Sub Render(ByVal iCanvas As Grasshopper.GUI.Canvas.EH_Canvas, ByVal iChannel As Grasshopper.GUI.Canvas.EH_CanvasChannel)
      ' The Wires channel draws connections without checking the source count. The Objects channel
      ' draws the box and the text. Any other channel draws nothing.
      If Not iChannel = EH_CanvasChannel.Wires Then
        If iChannel = EH_CanvasChannel.Objects Then
          GenerateUIData()
          render_box.RenderToDevice(iCanvas.Graphics, Selected, False)

          ' At exactly zoom 1, text uses ClearType grid fitting. At any other zoom it uses plain
          ' antialiasing.
          If iCanvas.Viewport.Zoom = 1.0F Then
            iCanvas.Graphics.TextRenderingHint = TextRenderingHint.ClearTypeGridFit
          Else
            iCanvas.Graphics.TextRenderingHint = TextRenderingHint.AntiAlias
          End If

          Dim msg As String = "Due to sweeping changes in the core of Grasshopper, we have been unable to maintain readability for Graph Mapper objects." + vbCrLf _
            + "You'll have to create a new Graph Mapper and switch it out with this placeholder." + vbCrLf + vbCrLf _
            + "We apologize for the inconvenience..."
          Dim msgFont As Font = EH_FontServer.StandardItalic
          Dim strformat As New StringFormat
          strformat.Alignment = StringAlignment.Center
          strformat.LineAlignment = StringAlignment.Center
          ' The text is centred both ways in the object box and is cut at a word with an ellipsis
          ' when it does not fit.
          strformat.Trimming = StringTrimming.EllipsisWord
          iCanvas.Graphics.DrawString(msg, msgFont, Brushes.Black, m_ObjectBox, strformat)
          ' The StringFormat is disposed after drawing. The font comes from the shared font server
          ' and is not disposed here.
          strformat.Dispose()
        End If
      Else
        RenderConnections(iCanvas.Painter, m_Owner.Sources)
      End If
    End Sub

#End Region

  End Class
End Namespace
