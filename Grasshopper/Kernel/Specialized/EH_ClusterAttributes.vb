' Lays out and draws a cluster object on the canvas: a central box with its remote input
' parameters stacked on the left and its outputs on the right. Collapsed, it draws that box, the
' parameter boxes and wires from outside sources. Expanded, it draws a hatched frame and lets each
' inner object render itself. PerformLayout sets the geometry and then calls OnDisplayExpired to
' clear the cached boxes, which GenerateUIData rebuilds lazily on the next Render. Selection and
' enabled state are pushed down to every inner attribute.
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.GUI
Imports System.Drawing.Drawing2D
Imports System.Math
Imports Grasshopper.GUI.Canvas

Namespace Kernel.Specialized

    Partial Public Class EH_ClusterAttributes
        Inherits EH_Attributes

#Region "Members"

        ''' <summary>
        ''' The Owner setter asserts that this is a non-null EH_ClusterObject.
        ''' </summary>
        Protected m_Owner As EH_ClusterObject
        Protected m_Collapsed As Boolean

        ''' <summary>
        ''' Cached drawing boxes; Nothing means they are rebuilt on the next render.
        ''' </summary>
        Protected render_clusterbox As EH_UI_Box
        Protected render_inputboxes As List(Of EH_UI_Box)
        Protected render_outputboxes As List(Of EH_UI_Box)

#End Region

#Region "IEH_Attributes"

        ''' <summary>
        ''' The copy shares the same owner and copies the default data and collapsed flag; the
        ''' render caches start empty and are rebuilt when drawn.
        ''' </summary>
        Public Overrides Function Duplicate() As IEH_Attributes
            Dim att As New EH_ClusterAttributes(m_Owner)
            att.CopyDefaultData(Me)
            att.m_Collapsed = m_Collapsed
            Return att
        End Function
        ''' <summary>
        ''' Adds this object first, then every input parameter's attributes, then every output's.
        ''' </summary>
        Public Overrides Sub AppendToAttributeTree(ByVal aList As List(Of IEH_Attributes))
            aList.Add(Me)
            For Each p As EH_RemoteParam In m_Owner.InputParams
                aList.Add(p.Attributes)
            Next
            For Each p As EH_RemoteParam In m_Owner.OutputParams
                aList.Add(p.Attributes)
            Next
        End Sub

        Public Overrides Property Owner() As IEH_DefinitionObject
            Get
                Return m_Owner
            End Get
            Set(ByVal value As IEH_DefinitionObject)
                ASSERT(Not (value Is Nothing), "EH_ClusterAttributes.Owner() flag cannot be null")
                ASSERT(TypeOf value Is EH_ClusterObject, "EH_ClusterAttributes.Owner() flag has to be an EH_ClusterObject")
                m_Owner = value
            End Set
        End Property

        ''' <summary>
        ''' The cluster itself has no grips (NaN), so wires attach to its remote parameter boxes
        ''' instead.
        ''' </summary>
        Public Overrides ReadOnly Property InputGrip() As PointF
            Get
                Return New PointF(Single.NaN, Single.NaN)
            End Get
        End Property
        Public Overrides ReadOnly Property OutputGrip() As PointF
            Get
                Return New PointF(Single.NaN, Single.NaN)
            End Get
        End Property

#End Region

#Region "IEH_ObjectAttributes"

        Public Property Collapsed() As Boolean
            Get
                Return m_Collapsed
            End Get
            Set(ByVal value As Boolean)
                ' Changing the value reruns layout, which also clears the caches so the collapsed
                ' boxes are regenerated.
                If value = m_Collapsed Then Return
                m_Collapsed = value
                PerformLayout()
            End Set
        End Property

        Public Overrides Property Selected() As Boolean
            Get
                Return MyBase.Selected
            End Get
            Set(ByVal value As Boolean)
                MyBase.Selected = value
                ' Every attribute inside the cluster follows the cluster's selection state.
                For Each att As IEH_Attributes In m_Owner.ClusterAttributes
                    att.Selected = value
                Next
            End Set
        End Property
        Public Overrides Property Enabled() As Boolean
            Get
                Return MyBase.Enabled
            End Get
            Set(ByVal value As Boolean)
                MyBase.Enabled = value
                For Each att As IEH_Attributes In m_Owner.ClusterAttributes
                    att.Enabled = value
                Next
            End Set
        End Property

        ''' <summary>
        ''' Places the pivot so that a box the size of Extents is centred on the union of the inner
        ''' objects' extents. For example, a union from (0,0) to (200,100) has centre (100,50), and
        ''' a 60x40 Extents gives pivot (70,30). An empty cluster leaves the pivot unchanged.
        ''' </summary>
        Public Sub CenterClusterBox()

            Dim objects As List(Of IEH_Attributes) = m_Owner.ClusterAttributes
            If objects.Count = 0 Then Return
            Dim extent As RectangleF = objects(0).Extents
            For Each obj As IEH_Attributes In objects
                extent = RectangleF.Union(extent, obj.Extents)
            Next

            Dim center As New PointF(0.5! * (extent.Right + extent.Left), 0.5! * (extent.Top + extent.Bottom))
            Dim box As RectangleF = Me.Extents
            Me.Pivot = New PointF(center.X - 0.5! * box.Width, center.Y - 0.5! * box.Height)

        End Sub

        Public Overrides Sub OnDisplayExpired()
            render_clusterbox = Nothing
            render_inputboxes = Nothing
            render_outputboxes = Nothing
        End Sub

        Public Overrides Function PerformLayout() As Boolean

            ' If the owner's instance cache is invalid, only the render caches are cleared and
            ' True is returned without any layout.
            If Not m_Owner.IsInstanceCacheValid Then OnDisplayExpired() : Return True

            Dim l As Integer = m_Owner.InputParams.Count
            Dim r = m_Owner.OutputParams.Count
            ' The box is 20 pixels per row of the longer parameter list, with at least one row.
            ' For example, 3 inputs and 5 outputs give height 100. The width keeps its current
            ' value but is at least 20.
            Dim minH As Integer = Max(Max(l, r), 1)
            m_ObjectBox.X = m_Pivot.X
            m_ObjectBox.Y = m_Pivot.Y
            m_ObjectBox.Height = minH * 20
            m_ObjectBox.Width = Max(m_ObjectBox.Width, 20)
            ' Extents start as the object box and grow to include the parameter boxes, so this
            ' must come after the two layout calls place them.
            m_Extents = m_ObjectBox

            LayoutInputParams()
            LayoutOutputParams()


            For Each ip As EH_RemoteParam In m_Owner.InputParams
                m_Extents = RectangleF.Union(m_Extents, ip.Attributes.Extents)
            Next
            For Each op As EH_RemoteParam In m_Owner.OutputParams
                m_Extents = RectangleF.Union(m_Extents, op.Attributes.Extents)
            Next

            ' On this path the function reaches its end without Return, so it yields False.
            OnDisplayExpired()

        End Function

        ''' <summary>
        ''' Each input gets an equal slice of the box height and a width of the widest nickname plus
        ''' 10, placed flush against the box's left edge. For example, height 100 with 4 inputs
        ''' gives slices of 25, and a widest nickname of 40 gives w = 50 at X = box.X - 50.
        ''' </summary>
        Protected Sub LayoutInputParams()

            If m_Owner.InputParams.Count = 0 Then Return

            Dim h As Single = ObjectBox.Height / m_Owner.InputParams.Count

            Dim w As Integer = -1
            For Each ip As EH_RemoteParam In m_Owner.InputParams
                w = Max(w, EH_FontServer.StringWidth(ip.NickName, EH_FontServer.Standard))
            Next
            w += 10

            Dim X As Single = ObjectBox.X - w
            Dim Y As Single = ObjectBox.Y
            For Each ip As EH_RemoteParam In m_Owner.InputParams
                ip.Attributes.Extents = New RectangleF(X, Y, w, h)
                ip.Attributes.ObjectBox = ip.Attributes.Extents
                Y += h
            Next

        End Sub
        ''' <summary>
        ''' Outputs sit against the box's right edge. Each one also overrides its target parameter's
        ''' output grip, so wires leaving the inner target start from the cluster's output box.
        ''' </summary>
        Protected Sub LayoutOutputParams()

            If m_Owner.OutputParams.Count = 0 Then Return

            Dim h As Single = ObjectBox.Height / m_Owner.OutputParams.Count
            Dim w As Integer = -1

            For Each op As EH_RemoteParam In m_Owner.OutputParams
                w = Max(w, EH_FontServer.StringWidth(op.NickName, EH_FontServer.Standard))
            Next
            w += 10

            Dim X As Single = ObjectBox.Right
            Dim Y As Single = ObjectBox.Y
            For Each op As EH_RemoteParam In m_Owner.OutputParams
                op.Attributes.Extents = New RectangleF(X, Y, w, h)
                op.Attributes.ObjectBox = op.Attributes.Extents
                op.Target.Attributes.OverrideOutputGrip(op.Attributes.OutputGrip)
                Y += h
            Next

        End Sub
        Protected Sub GenerateUIData(ByVal iPainter As EH_Painter)

            ' Layout runs only while Extents is empty. If it is still empty afterwards, no boxes
            ' are built and Render draws nothing.
            If m_Extents.IsEmpty Then PerformLayout()
            If m_Extents.IsEmpty Then Return


            If render_clusterbox Is Nothing Then
                render_clusterbox = New EH_UI_Box(m_ObjectBox, EH_Box_Palette.White, m_Owner.NickName, EH_FontServer.Standard, EH_Box_TextOrientation.Horizontal, 8, 3)
            End If

            ' Parameter boxes are only needed when collapsed; the expanded view draws the inner
            ' objects instead.
            If m_Collapsed Then
                If render_inputboxes Is Nothing Then
                    render_inputboxes = New List(Of EH_UI_Box)
                    For Each ip As EH_RemoteParam In m_Owner.InputParams
                        Dim box As New EH_UI_Box(ip.Attributes.ObjectBox, EH_Box_Palette.Black, ip.NickName, EH_FontServer.Standard, EH_Box_TextOrientation.Horizontal, 6, 3)
                        box.AddInputGrip(ip.Attributes.InputGrip.Y)
                        render_inputboxes.Add(box)
                    Next
                End If
                If render_outputboxes Is Nothing Then
                    render_outputboxes = New List(Of EH_UI_Box)
                    For Each op As EH_RemoteParam In m_Owner.OutputParams
                        Dim box As New EH_UI_Box(op.Attributes.ObjectBox, EH_Box_Palette.Black, op.NickName, EH_FontServer.Standard, EH_Box_TextOrientation.Horizontal, 6, 3)
                        box.AddOutputGrip(op.Attributes.OutputGrip.Y)
                        render_outputboxes.Add(box)
                    Next
                End If
            End If

        End Sub
        Public Overrides Sub Render(ByVal iCanvas As EH_Canvas, ByVal iChannel As EH_CanvasChannel)

            GenerateUIData(iCanvas.Painter)
            If render_clusterbox Is Nothing Then Return

            If m_Collapsed Then
                RenderCollapsed(iCanvas, iChannel)
            Else
                RenderExpanded(iCanvas, iChannel)
            End If

        End Sub

        ''' <summary>
        ''' In the Wires channel, a wire is drawn only from sources whose top-level object is not
        ''' inside the cluster, so connections inside the cluster stay hidden. The Objects channel
        ''' draws the cached cluster and parameter boxes.
        ''' </summary>
        Protected Sub RenderCollapsed(ByVal iCanvas As EH_Canvas, ByVal iChannel As EH_CanvasChannel)
            Select Case iChannel
                Case EH_CanvasChannel.Wires
                    Dim guids As SortedList(Of Guid, IEH_Attributes) = m_Owner.ClusterRecursiveGUIDs

                    If guids Is Nothing Then Return
                    If guids.Count = 0 Then Return

                    If m_Owner.InputParams Is Nothing Then Return
                    For Each ip As EH_RemoteParam In m_Owner.InputParams
                        For Each source As IEH_Param In ip.Sources
                            If Not guids.ContainsKey(source.Attributes.GetTopLevel.InstanceGuid) Then
                                iCanvas.Painter.DrawConnection(ip.Attributes.InputGrip, source.Attributes.OutputGrip, EH_WireDirection.Left, EH_WireDirection.Right, Selected, source.Attributes.Selected, EH_ConnectionType.Static)
                            End If
                        Next
                    Next

                Case EH_CanvasChannel.Objects
                    If render_clusterbox Is Nothing = False Then render_clusterbox.RenderToDevice(iCanvas.Graphics, Selected, True)
                    If render_inputboxes Is Nothing = False Then
                        For Each box As EH_UI_Box In render_inputboxes
                            box.RenderToDevice(iCanvas.Graphics, Selected, True)
                        Next
                    End If
                    If render_outputboxes Is Nothing = False Then
                        For Each box As EH_UI_Box In render_outputboxes
                            box.RenderToDevice(iCanvas.Graphics, Selected, True)
                        Next
                    End If
            End Select


        End Sub
        ''' <summary>
        ''' Reads ClusterObjects(0), so the expanded Wires pass expects at least one inner object.
        ''' The hatched frame is drawn only in the Wires channel, and every channel is then passed
        ''' to each inner object's own Render.
        ''' </summary>
        Protected Sub RenderExpanded(ByVal iCanvas As EH_Canvas, ByVal iChannel As EH_CanvasChannel)


            Select Case iChannel
                Case EH_CanvasChannel.Wires

                    Dim centerbox As RectangleF = m_Owner.ClusterObjects(0).Attributes.ObjectBox
                    For Each obj As IEH_DefinitionObject In m_Owner.ClusterObjects
                        centerbox = RectangleF.Union(centerbox, obj.Attributes.ObjectBox)
                    Next

                    ' The union is rounded to whole pixels and grown by 10 on each side. For
                    ' example, 100x50 at (0,0) becomes 120x70 at (-10,-10).
                    Dim rec As New Rectangle(Convert.ToInt32(centerbox.X), Convert.ToInt32(centerbox.Y), Convert.ToInt32(centerbox.Width), Convert.ToInt32(centerbox.Height))
                    rec.Inflate(10, 10)

                    Dim hB As New HatchBrush(HatchStyle.LargeConfetti, Color.Magenta, Color.Tomato)
                    Dim wire As New Pen(Color.Black, 1)
                    wire.DashStyle = DashStyle.Dot
                    iCanvas.Graphics.FillRectangle(hB, rec)
                    iCanvas.Graphics.DrawRectangle(wire, rec)
                    ' The brush and pen are created and disposed on every Wires pass.
                    hB.Dispose()
                    wire.Dispose()

            End Select

            For Each obj As IEH_DefinitionObject In m_Owner.ClusterObjects
                obj.Attributes.Render(iCanvas, iChannel)
            Next
        End Sub

#End Region

    End Class


End Namespace
