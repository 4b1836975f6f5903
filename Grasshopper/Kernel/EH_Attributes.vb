' Holds the shared geometry, state and persistence for the on-canvas attributes of objects,
' components and params. Derived types supply Duplicate and usually PerformLayout and Render.
' Every geometry setter calls PerformLayout so that dependent layout is recomputed. Extents serve
' box selection and the placeholder render, while ObjectBox serves point hit-tests and the default
' wire grips. Selected and Enabled live only on the top-level attributes of a parent chain. Grip
' overrides are transient runtime state: no writer stores them and CopyDefaultData does not copy
' them.
Imports GH_IO.Serialization
Imports GH_IO.Types
Imports Grasshopper.Archive
Imports Grasshopper.Kernel.Parameters
Imports GH = Grasshopper.GUI.Canvas

Namespace Kernel
    ''' <summary>
    ''' Defines an interface for attribute management. Three layers of abstraction are recognized:
    ''' Container: Can Contain other objects.
    ''' Link:      Has many-to-many or many-to-one links. Has input and output grips.
    ''' Component: Geometric entity. Volumetric and with visual representation.
    ''' </summary>
    Partial Public MustInherit Class EH_Attributes
        Implements IEH_Attributes

#Region " Interface members "
        Public MustOverride Function Duplicate() As IEH_Attributes Implements IEH_Attributes.Duplicate

#Region " Grip access "
        ''' <summary>
        ''' Pins the input grip to an explicit point until ReleaseGripOverrides is called. If the
        ''' owner is a remote param that is a target, the same point is forwarded to its Target's
        ''' attributes so both ends report one grip. A non-target remote param keeps the override
        ''' locally only.
        ''' </summary>
        Public Overridable Sub OverrideInputGrip(ByVal nPoint As PointF) Implements IEH_Attributes.OverrideInputGrip
            runtime_inputgripoverride = True
            runtime_inputgrip = nPoint

            If TypeOf Owner Is EH_RemoteParam Then
                Dim RP As EH_RemoteParam = DirectCast(Owner, EH_RemoteParam)
                If Not (RP.IsTarget) Then Return
                RP.Target.Attributes.OverrideInputGrip(nPoint)

            End If

        End Sub
        ''' <summary>
        ''' Output-side counterpart of OverrideInputGrip, with the same forwarding to a remote
        ''' param's Target.
        ''' </summary>
        Public Overridable Sub OverrideOutputGrip(ByVal nPoint As PointF) Implements IEH_Attributes.OverrideOutputGrip
            runtime_outputgripoverride = True
            runtime_outputgrip = nPoint

            If TypeOf Owner Is EH_RemoteParam Then
                Dim RP As EH_RemoteParam = DirectCast(Owner, EH_RemoteParam)
                If Not (RP.IsTarget) Then Return
                RP.Target.Attributes.OverrideOutputGrip(nPoint)

            End If

        End Sub
        Public Overridable Sub ReleaseGripOverrides() Implements IEH_Attributes.ReleaseGripOverrides

            ' Only the flags are cleared; the stored points stay but are ignored, so both grips
            ' fall back to the ObjectBox edges. Unlike the override methods, nothing is forwarded
            ' to a remote target.
            runtime_inputgripoverride = False
            runtime_outputgripoverride = False

        End Sub
        Public Overridable ReadOnly Property InputGrip() As PointF Implements IEH_Attributes.InputGrip
            Get
                If (runtime_inputgripoverride = True) Then
                    Return runtime_inputgrip
                End If

                ' Default grip is the middle of the box's left edge: a box with Left 10, Top 20
                ' and Bottom 60 gives (10, 40).
                Dim px As Single = m_ObjectBox.Left
                Dim py As Single = 0.5F * (m_ObjectBox.Top + m_ObjectBox.Bottom)
                Return New PointF(px, py)

            End Get
        End Property
        Public Overridable ReadOnly Property OutputGrip() As PointF Implements IEH_Attributes.OutputGrip
            Get

                If (runtime_outputgripoverride = True) Then
                    Return runtime_outputgrip
                End If

                ' Mirrors InputGrip on the right edge, so the same box with Right 110 gives (110,
                ' 40).
                Dim px As Single = m_ObjectBox.Right
                Dim py As Single = 0.5F * (m_ObjectBox.Top + m_ObjectBox.Bottom)
                Return New PointF(px, py)

            End Get
        End Property
#End Region

#Region " Geometry and virtuals "
        Public Overridable Property Pivot() As PointF Implements IEH_Attributes.Pivot
            Get
                Return m_Pivot
            End Get
            Set(ByVal value As PointF)
                ' Skips PerformLayout when the pivot is unchanged. The ObjectBox and Extents
                ' setters have no such check and always lay out again.
                If (m_Pivot = value) Then Return
                m_Pivot = value
                PerformLayout()
            End Set
        End Property

        Public Overridable Property ObjectBox() As RectangleF Implements IEH_Attributes.ObjectBox
            Get
                Return m_ObjectBox
            End Get
            Set(ByVal boxvalue As RectangleF)
                m_ObjectBox = boxvalue
                PerformLayout()
            End Set
        End Property

        Public Overridable Property Extents() As RectangleF Implements IEH_Attributes.Extents
            Get
                Return m_Extents
            End Get
            Set(ByVal value As RectangleF)
                ' Moves the pivot by the same offset as the extents' location, so the two keep
                ' their relative position. Example: extents moving from X 10 to X 25 push a pivot
                ' at X 12 to X 27. A change in size alone leaves the pivot where it is.
                Dim dX As Single = value.X - m_Extents.X
                Dim dY As Single = value.Y - m_Extents.Y

                m_Extents = value
                m_Pivot.X += dX
                m_Pivot.Y += dY

                PerformLayout()
            End Set
        End Property

        Public Overridable Function Contains(ByVal pt As PointF) As Boolean Implements IEH_Attributes.Contains
            Return m_ObjectBox.Contains(pt)
        End Function

        Public Overridable Function BoxRelation(ByVal box As RectangleF, ByVal bCrossingBox As Boolean) As Boolean Implements IEH_Attributes.BoxRelation
            ' A crossing box only needs to overlap the extents; otherwise the extents must lie
            ' wholly inside the box.
            If bCrossingBox Then
                Return box.IntersectsWith(m_Extents)
            End If

            Return box.Contains(m_Extents)
        End Function

        Public Overridable Sub OnDisplayExpired() Implements IEH_Attributes.OnDisplayExpired
        End Sub

        Public Overridable ReadOnly Property IsTopLevel() As Boolean Implements IEH_Attributes.IsTopLevel
            Get
                Return (Me.Parent Is Nothing)
            End Get
        End Property

        Public Overridable ReadOnly Property GetTopLevel() As IEH_Attributes Implements IEH_Attributes.GetTopLevel
            Get
                If (IsTopLevel()) Then Return Me
                ' Recurses up the Parent chain until it reaches attributes whose Parent is
                ' Nothing.
                Return Parent.GetTopLevel
            End Get
        End Property
        Public Overridable Property Parent() As IEH_Attributes Implements IEH_Attributes.Parent
            Get
                Return runtime_parent
            End Get
            Set(ByVal value As IEH_Attributes)
                runtime_parent = value
            End Set
        End Property
        Public Overridable ReadOnly Property PathName() As String Implements IEH_Attributes.PathName
            Get
                Return Owner.NickName
            End Get
        End Property
        Public ReadOnly Property InstanceGuid() As System.Guid Implements IEH_Attributes.InstanceGuid
            Get
                Return Owner.InstanceGuid
            End Get
        End Property
        Public Sub NewInstanceGuid() Implements IEH_Attributes.NewInstanceGuid
            DirectCast(Owner, IEH_InstanceDescription).NewInstanceGuid()
        End Sub
        Public Sub NewInstanceGuid(ByVal nUUID As System.Guid) Implements IEH_Attributes.NewInstanceGuid
            DirectCast(Owner, IEH_InstanceDescription).NewInstanceGuid(nUUID)
        End Sub
        Public Overridable Sub AppendToAttributeTree(ByVal aList As List(Of IEH_Attributes)) Implements IEH_Attributes.AppendToAttributeTree
            aList.Add(Me)
        End Sub

        Public Overridable Property Selected() As Boolean Implements IEH_Attributes.Selected
            Get
                ' Only the top-level m_Selected is ever read or written, so selecting any child
                ' selects its whole top-level object.
                If (IsTopLevel()) Then
                    Return m_Selected
                Else
                    Return GetTopLevel().Selected
                End If
            End Get
            Set(ByVal boolvalue As Boolean)
                If (IsTopLevel()) Then
                    m_Selected = boolvalue
                Else
                    GetTopLevel().Selected = boolvalue
                End If
            End Set
        End Property
        Public Overridable Property Enabled() As Boolean Implements IEH_Attributes.Enabled
            Get
                ' Same delegation as Selected: a child's own m_Enabled is bypassed in favour of
                ' the top-level value.
                If (IsTopLevel()) Then
                    Return m_Enabled
                Else
                    Return GetTopLevel().Enabled
                End If
            End Get
            Set(ByVal boolvalue As Boolean)
                If (IsTopLevel()) Then
                    m_Enabled = boolvalue
                Else
                    GetTopLevel().Enabled = boolvalue
                End If
            End Set
        End Property
        Public Overridable Property Referenced() As Boolean Implements IEH_Attributes.Referenced
            Get
                Return m_Referenced
            End Get
            Set(ByVal boolvalue As Boolean)
                m_Referenced = boolvalue
            End Set
        End Property
        Public Overridable ReadOnly Property ReferenceOwner() As IEH_DefinitionObject Implements IEH_Attributes.ReferenceOwner
            Get
                Return runtime_reference_owner
            End Get
        End Property
        Public Overridable Function Reference(ByVal new_owner As IEH_DefinitionObject) As Boolean Implements IEH_Attributes.Reference

            ' Nothing clears the reference and succeeds. A non-null owner is accepted only if its
            ' Definition is the very same instance as this owner's Definition; otherwise the
            ' method returns False and leaves the current reference untouched.
            If (new_owner Is Nothing) Then
                m_Referenced = False
                runtime_reference_owner = Nothing
            Else
                If (Me.Owner.Definition Is new_owner.Definition) Then
                    m_Referenced = True
                    runtime_reference_owner = new_owner
                Else
                    Return False
                End If
            End If

            Return True

        End Function
        Public Overridable Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean Implements IEH_Attributes.Write_WRM
            ' Field order here must match Read_WRM exactly. Selected and Enabled go through the
            ' properties, so child attributes write their top-level values.
            iWriter.WriteRectangleF(m_Extents)
            iWriter.WriteBoolean(Me.Selected)
            iWriter.WriteBoolean(Me.Enabled)
            iWriter.WriteBoolean(Me.Referenced)
            iWriter.WriteRectangleF(m_ObjectBox)
            iWriter.WritePointF(m_Pivot)

            Return True
        End Function
        Public Overridable Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean Implements IEH_Attributes.Read_WRM
            ' Archives older than the first threshold stored extents as an integer Rectangle, so
            ' the reader switches calls. The pivot starts at the extents' corner in both cases.
            Select Case iReader.Archive.Version.CompareTo(0, 1, 570)
                Case Plugin.EH_VersionComparison.IAmOlder
                    m_Extents = iReader.ReadRectangle()
                    m_Pivot = m_Extents.Location
                Case Else
                    m_Extents = iReader.ReadRectangleF()
                    m_Pivot = m_Extents.Location
            End Select

            m_Selected = iReader.ReadBoolean()
            m_Enabled = iReader.ReadBoolean()

            ' The Referenced flag is read only to keep the stream position aligned, then dropped.
            ' The reference state is reset below because the owner cannot be restored from the
            ' archive.
            iReader.ReadBoolean()

            m_Referenced = False
            runtime_reference_owner = Nothing

            ' Only archives newer than this threshold contain ObjectBox and Pivot. Older ones
            ' leave ObjectBox unchanged and keep the pivot at the extents' corner.
            Select Case iReader.Archive.Version.CompareTo(0, 1, 580)
                Case Plugin.EH_VersionComparison.IAmNewer
                    m_ObjectBox = iReader.ReadRectangleF()
                    m_Pivot = iReader.ReadPointF()
            End Select

            ' Lets derived layout rebuild itself from the freshly loaded geometry.
            PerformLayout()
            Return True
        End Function
        Public Overridable Function Write(ByVal writer As GH_IWriter) As Boolean Implements IEH_Attributes.Write
            ' Keyed storage, so order does not matter here. Referenced is written, but Read does
            ' not restore it.
            writer.SetDrawingRectangleF("Extents", m_Extents)
            writer.SetDrawingRectangleF("ObjectBox", m_ObjectBox)
            writer.SetDrawingPointF("Pivot", m_Pivot)
            writer.SetBoolean("Selected", Me.Selected)
            writer.SetBoolean("Enabled", Me.Enabled)
            writer.SetBoolean("Referenced", Me.Referenced)
            Return True
        End Function
        Public Overridable Function Read(ByVal reader As GH_IReader) As Boolean Implements IEH_Attributes.Read
            ' Reads assign the fields directly rather than through the property setters, so no
            ' intermediate layouts occur and the Extents setter's pivot shift is avoided; one
            ' PerformLayout runs at the end.
            m_Extents = reader.GetDrawingRectangleF("Extents")
            m_ObjectBox = reader.GetDrawingRectangleF("ObjectBox")
            m_Pivot = reader.GetDrawingPointF("Pivot")
            m_Selected = reader.GetBoolean("Selected")
            m_Enabled = reader.GetBoolean("Enabled")
            m_Referenced = False
            runtime_reference_owner = Nothing
            PerformLayout()
            Return True
        End Function


        Public Overridable ReadOnly Property RequiresTooltip() As Boolean Implements IEH_Attributes.RequiresTooltip
            Get
                Return True
            End Get
        End Property
        ''' <summary>
        ''' Base layout does nothing. Derived types override it to rebuild their boxes after the
        ''' geometry setters or the readers call it.
        ''' </summary>
        Public Overridable Function PerformLayout() As Boolean Implements IEH_Attributes.PerformLayout

            Return True

        End Function
        Public Overridable Sub Render(ByVal iCanvas As GH.EH_Canvas, ByVal iChannel As GH.EH_CanvasChannel) Implements IEH_Attributes.Render
            If (iChannel = GH.EH_CanvasChannel.Objects) Then
                ' Pen width 1/zoom keeps the dashed lines about one screen pixel wide at any zoom:
                ' at zoom 2 the width is 0.5 canvas units.
                Dim pn As New System.Drawing.Pen(Color.Black, 1 / iCanvas.Viewport.Zoom)
                pn.DashStyle = Drawing2D.DashStyle.Dash

                Dim br As Brush = Brushes.White
                If (Me.Selected) Then br = Brushes.OrangeRed

                With iCanvas.Graphics
                    .SmoothingMode = Drawing2D.SmoothingMode.None
                    ' Placeholder look: the extents are filled white, or orange-red when selected,
                    ' and crossed by two dashed diagonals.
                    .FillRectangle(br, m_Extents)
                    .DrawLine(pn, m_Extents.Left, m_Extents.Top, m_Extents.Right, m_Extents.Bottom)
                    .DrawLine(pn, m_Extents.Left, m_Extents.Bottom, m_Extents.Right, m_Extents.Top)
                End With
                pn.Dispose()
            End If
        End Sub
        Protected Sub RenderConnections(ByVal iPainter As GH.EH_Painter, ByVal Sources As List(Of IEH_Param))
            Dim pSource As IEH_Param
            For Each pSource In Sources
                ' One wire per source runs from this input grip to the source's output grip. Each
                ' end is highlighted by its own attributes' selection state, so grip overrides
                ' also reroute the wire.
                iPainter.DrawConnection(Me.InputGrip, pSource.Attributes.OutputGrip, GH.EH_WireDirection.Left, GH.EH_WireDirection.Right, Me.Selected, pSource.Attributes.Selected, GH.EH_ConnectionType.Static)
            Next
        End Sub
#End Region

#End Region

        ''' <summary>
        ''' Ensures that at least an empty constructor exists.
        ''' If your class defines a copy constructor, make sure that you also define this constructor.
        ''' </summary>
        Protected Sub New()
        End Sub

        ''' <summary>
        ''' Copies all cross-type data to another EH_Attributes instance. 
        ''' This is an internal store for all code shared between Objects, Components and Params.
        ''' Only data available to Attributes is copied. If you need additional type-specific data,
        ''' you will have to duplicate only that.
        ''' </summary>
        ''' <param name="iOther"></param>
        ''' <remarks>Aside from maintainability, this function does two things:
        ''' 1) If a derived class adds another member, this function becomes the 100% safe
        '''    and reliable way to duplicate its default data.
        ''' 2) It demands that the Duplicate() function is overridden in derived classes.
        ''' </remarks>
        Protected Sub CopyDefaultData(ByVal iOther As EH_Attributes)
            ' Parent and reference owner are copied as references, so the duplicate initially
            ' shares them with the source. Grip override state is not copied, so the copy starts
            ' with default grips.
            m_Extents = iOther.m_Extents
            m_ObjectBox = iOther.m_ObjectBox
            m_Pivot = iOther.m_Pivot
            m_Enabled = iOther.m_Enabled
            m_Selected = iOther.m_Selected
            m_Referenced = iOther.m_Referenced
            runtime_reference_owner = iOther.runtime_reference_owner
            runtime_parent = iOther.runtime_parent
        End Sub

#Region " Geometry and virtuals "
        ''' <summary>
        ''' The pivot, extents and object box are kept independently. Only the Extents setter moves
        ''' the pivot along with them.
        ''' </summary>
        Protected m_Pivot As PointF
        Protected m_Extents As RectangleF
        Protected m_ObjectBox As RectangleF

        Protected m_Enabled As Boolean = True
        Protected m_Selected As Boolean = False
        Protected m_Referenced As Boolean = False

        Protected runtime_reference_owner As IEH_DefinitionObject
        Protected runtime_parent As IEH_Attributes
#End Region

#Region " Grip overrides "
        ''' <summary>
        ''' While a flag is True the matching grip property returns the stored point instead of the
        ''' ObjectBox edge.
        ''' </summary>
        Protected runtime_inputgripoverride As Boolean = False
        Protected runtime_outputgripoverride As Boolean = False
        Protected runtime_inputgrip As PointF
        Protected runtime_outputgrip As PointF
#End Region

    End Class

End Namespace
