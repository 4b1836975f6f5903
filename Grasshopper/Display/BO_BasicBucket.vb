' Groups geometry into buckets that draw themselves on a conduit channel and enlarge the conduit's
' clipping box. A common base holds the owning object and an expiry flag. It also picks selected
' or unselected colours and materials from the owner's selection state. A list-based layer adds a
' data list and a bounding box cached at construction. Typed buckets fill that list and cache in
' their constructors, then draw on the wires or faces channel. A generic bucket sorts mixed goo
' into typed lists, builds one typed bucket per non-empty list, and forwards drawing, growing and
' brep meshing to them.
#Region "Imports"

Imports RMA.OpenNURBS
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Attributes
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Expressions
Imports Grasshopper.Display


#End Region

Namespace Display

    ''' <summary>
    ''' Base for every bucket: keeps the owner whose selection state drives the default colours, and
    ''' leaves drawing and clipping-box growth to subclasses.
    ''' </summary>
    Public MustInherit Class EH_BasicBucket
        Implements IEH_ConduitBucket

#Region "members"

        ''' <summary>
        ''' Both default setup helpers read this, so it must not be Nothing once drawing starts.
        ''' </summary>
        Protected m_owner As IEH_ActiveObject
        ''' <summary>
        ''' Plain flag behind Expired; within this file only the property reads or writes it.
        ''' </summary>
        Protected m_expired As Boolean = False

#End Region

#Region "Constructors"

        Protected Sub New(ByVal nOwner As IEH_ActiveObject)
            m_owner = nOwner
        End Sub

#End Region

#Region "Private properties"

        Public Overridable ReadOnly Property Owner As IEH_ActiveObject Implements IEH_ConduitBucket.Owner
            Get
                Return m_owner
            End Get
        End Property
        Public MustOverride Sub Draw(ByVal Conduit As EH_Conduit, ByVal Channel As EH_ConduitChannel) Implements IEH_ConduitBucket.Draw
        Public MustOverride Sub Grow(ByVal Conduit As IEH_ConduitClippingBox) Implements IEH_ConduitBucket.Grow

        ''' <summary>
        ''' Call before wire drawing: it uses the selected colour when the owner's attributes report
        ''' it selected and the unselected colour otherwise, so the wires follow the owner's
        ''' selection.
        ''' </summary>
        Protected Sub Draw_SetupDefaultWireColour(ByVal conduit As EH_Conduit)

            If m_owner.Attributes.Selected Then
                conduit.SetupAttributes(conduit.default_SelectedWireColour)
            Else
                conduit.SetupAttributes(conduit.default_UnselectedWireColour)
            End If

        End Sub

        ''' <summary>
        ''' Same choice as the wire-colour helper, but for the shaded material used on the faces
        ''' channel.
        ''' </summary>
        Protected Sub Draw_SetupDefaultMaterial(ByVal conduit As EH_Conduit)

            If m_owner.Attributes.Selected Then
                conduit.SetupAttributes(conduit.default_SelectedMaterial)
            Else
                conduit.SetupAttributes(conduit.default_UnselectedMaterial)
            End If

        End Sub

        Public Overridable Property Expired As Boolean Implements IEH_ConduitBucket.Expired
            Get
                Return m_expired
            End Get
            Set(ByVal value As Boolean)
                m_expired = value
            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Adds a typed item list and a bounding box cache. Subclass constructors fill the cache once,
    ''' and it stays Nothing when no items were given, which Grow relies on.
    ''' </summary>
    Public MustInherit Class EH_AbstractBucket(Of T)
        Inherits EH_BasicBucket

#Region "Members"

        ''' <summary>
        ''' Items to draw; Draw methods check its Count to skip empty buckets before setting up
        ''' colours.
        ''' </summary>
        Protected m_Data As New List(Of T)
        ''' <summary>
        ''' Only subclass constructors compute this, so items added later through Data do not
        ''' enlarge it.
        ''' </summary>
        Protected m_BBoxCache As OnBoundingBox

#End Region

#Region "Constructors"

        Protected Sub New(ByVal nOwner As IEH_ActiveObject)

            MyBase.New(nOwner)

        End Sub

        ''' <summary>
        ''' Copies the incoming items into the bucket's own list; a Nothing list leaves the bucket
        ''' empty instead of failing.
        ''' </summary>
        Protected Sub New(ByVal nOwner As IEH_ActiveObject,
                          ByVal nData As List(Of T))

            Me.New(nOwner)

            If nData IsNot Nothing Then
                m_Data.AddRange(nData)
            End If

        End Sub

#End Region

#Region "Private Properties"

        ''' <summary>
        ''' Returns the live list, not a copy, so changes made through it affect what Draw shows.
        ''' </summary>
        Public ReadOnly Property Data As List(Of T)
            Get
                Return m_Data
            End Get

        End Property

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' A bucket built from no items has no cache and leaves the clipping box untouched.
        ''' </summary>
        Public Overrides Sub Grow(ByVal Conduit As IEH_ConduitClippingBox)

            If Not m_BBoxCache Is Nothing Then
                Conduit.GrowClippingBox(m_BBoxCache)
            End If

        End Sub

#End Region


    End Class

    Public Class EH_PointBucket
        Inherits EH_AbstractBucket(Of On3dPoint)

#Region "Constructors"

        Sub New(ByVal nOwner As IEH_ActiveObject,
                ByVal List As List(Of On3dPoint))

            MyBase.New(nOwner, List)

            ' The box starts with the first point on both corners and grows with each point. A
            ' single point at (2,3,4) therefore gives a zero-size box from (2,3,4) to (2,3,4).
            ' Visiting the first point twice changes nothing.
            If List IsNot Nothing AndAlso List.Count > 0 Then

                m_BBoxCache = New OnBoundingBox(List(0), List(0))

                For Each p In List

                    m_BBoxCache.Set(p, True)

                Next

            End If


        End Sub

#End Region

#Region "Public Methods"

        Overrides Sub Draw(ByVal Conduit As EH_Conduit,
                           ByVal Channel As EH_ConduitChannel)

            ' Points draw on the wires channel only; a faces call does nothing.
            If Channel = EH_ConduitChannel.wires Then

                If m_Data.Count = 0 Then Return
                Draw_SetupDefaultWireColour(Conduit)
                Conduit.DrawPoints(m_Data)

            End If

        End Sub

#End Region

    End Class

    Public Class EH_PlaneBucket
        Inherits EH_AbstractBucket(Of EH_Plane)

#Region "Constructors"

        Sub New(ByVal nOwner As IEH_ActiveObject,
                ByVal List As List(Of EH_Plane))

            MyBase.New(nOwner, List)

            If List IsNot Nothing AndAlso List.Count > 0 Then

                m_BBoxCache = New OnBoundingBox(List(0).origin, List(0).origin)

                For Each p In List

                    m_BBoxCache.Set(p.origin, True)

                Next

                ' Pads the box by one unit on every axis around the plane origins. One plane at
                ' (0,0,0) gives a box from (-1,-1,-1) to (1,1,1) instead of a single point. Only
                ' origins are measured, not how far each drawn plane reaches.
                m_BBoxCache.m_min -= New On3dVector(1, 1, 1)
                m_BBoxCache.m_max += New On3dVector(1, 1, 1)

            End If

        End Sub

#End Region

#Region "Public Methods"

        Overrides Sub Draw(ByVal Conduit As EH_Conduit,
                           ByVal Channel As EH_ConduitChannel)

            If Channel = EH_ConduitChannel.wires Then

                If m_Data.Count = 0 Then Return
                Draw_SetupDefaultWireColour(Conduit)

                For Each p In m_Data

                    Conduit.DrawPlane(p)

                Next

            End If

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Stores each line as two parallel point lists: m_Data holds start points and m_Data_B holds
    ''' end points at the same index, so both lists keep equal length.
    ''' </summary>
    Public Class EH_LineBucket
        Inherits EH_AbstractBucket(Of On3dPoint)

#Region "members"

        Protected m_Data_B As New List(Of On3dPoint)

#End Region

#Region "Constructors"

        Sub New(ByVal nOwner As IEH_ActiveObject,
                ByVal List As List(Of EH_Line))

            ' The list is not passed to the base because it holds lines while the base list holds
            ' points; this constructor fills both lists itself.
            MyBase.New(nOwner)

            If List IsNot Nothing AndAlso List.Count > 0 Then

                m_BBoxCache = New OnBoundingBox(List(0).Boundingbox)

                For Each p In List

                    m_Data.Add(p.from)
                    m_Data_B.Add(p.to)
                    m_BBoxCache.Union(p.BoundingBox)

                Next

            End If

        End Sub

#End Region

#Region "Public Methods"

        Overrides Sub Draw(ByVal Conduit As EH_Conduit,
                           ByVal Channel As EH_ConduitChannel)

            If Channel = EH_ConduitChannel.wires Then

                If m_Data.Count = 0 Then Return
                Draw_SetupDefaultWireColour(Conduit)

                ' Reads both lists with the same n; adding to one list without the other would
                ' break the pairing.
                For n As Integer = 0 To m_Data.Count - 1

                    Conduit.DrawLine(m_Data(n), m_Data_B(n))

                Next

            End If

        End Sub

#End Region

    End Class

    Public Class EH_CircleBucket
        Inherits EH_AbstractBucket(Of EH_Circle)

#Region "Constructors"

        Sub New(ByVal nOwner As IEH_ActiveObject,
                ByVal List As List(Of EH_Circle))

            MyBase.New(nOwner, List)

            If List IsNot Nothing AndAlso List.Count > 0 Then

                ' Seeds the cache with the first item's box and unions every item's box, the first
                ' one again included, so the result encloses all items.
                m_BBoxCache = New OnBoundingBox(List(0).Boundingbox)

                For Each c In List

                    m_BBoxCache.Union(c.Boundingbox)

                Next

            End If

        End Sub

#End Region

#Region "Public Methods"

        Overrides Sub Draw(ByVal Conduit As EH_Conduit,
                           ByVal Channel As EH_ConduitChannel)

            If Channel = EH_ConduitChannel.wires Then

                If m_Data.Count = 0 Then Return
                Draw_SetupDefaultWireColour(Conduit)

                For Each C In m_Data

                    Conduit.DrawCircle(C)

                Next

            End If

        End Sub

#End Region

    End Class

    Public Class EH_CurveBucket
        Inherits EH_AbstractBucket(Of OnCurve)

#Region "Constructors"

        Sub New(ByVal nOwner As IEH_ActiveObject,
                ByVal List As List(Of OnCurve))

            MyBase.New(nOwner, List)

            If List IsNot Nothing AndAlso List.Count > 0 Then

                m_BBoxCache = New OnBoundingBox(List(0).BoundingBox)

                For Each c In List

                    m_BBoxCache.Union(c.BoundingBox)

                Next

            End If

        End Sub

#End Region

#Region "Public Methods"

        Overrides Sub Draw(ByVal Conduit As EH_Conduit,
                           ByVal Channel As EH_ConduitChannel)

            If Channel = EH_ConduitChannel.wires Then

                If m_Data.Count = 0 Then Return
                Draw_SetupDefaultWireColour(Conduit)

                For Each C In m_Data

                    Conduit.DrawCurve(C)

                Next

            End If

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Draws breps as wireframes from copies of their edge curves and, once meshed, as shaded
    ''' meshes. The item list holds the edge copies, while the breps themselves are kept for
    ''' meshing.
    ''' </summary>
    Public Class EH_BRepBucket
        Inherits EH_AbstractBucket(Of OnCurve)
        Implements IEH_BucketMesher

#Region "Members"

        ''' <summary>
        ''' The caller's list itself, held by reference for BeginMeshing.
        ''' </summary>
        Protected m_originals As List(Of OnBrep)
        Protected m_meshes As List(Of OnMesh)
        ''' <summary>
        ''' Starts at null and changes only in BeginMeshing; Draw shows shaded faces only after it
        ''' reaches completed.
        ''' </summary>
        Protected m_meshing_state As EH_BucketMesherState = EH_BucketMesherState.null

#End Region

#Region "Constructors"

        Sub New(ByVal nOwner As IEH_ActiveObject,
                ByVal List As List(Of OnBrep))

            MyBase.New(nOwner)
            m_originals = List

            If List IsNot Nothing AndAlso List.Count > 0 Then

                m_BBoxCache = New OnBoundingBox(List(0).BoundingBox)

                For Each BRep In List

                    m_BBoxCache.Union(BRep.BoundingBox)

                    For n As Integer = 0 To BRep.m_E.Count - 1

                        ' Each edge is duplicated, so the wire list owns its own curves apart from
                        ' the brep's edges.
                        m_Data.Add(CType(BRep.m_E(n), OnCurve).DuplicateCurve)

                    Next

                Next

            End If

        End Sub

#End Region

#Region "Public methods"

        Overrides Sub Draw(ByVal Conduit As EH_Conduit,
                           ByVal channel As EH_ConduitChannel)

            If channel = EH_ConduitChannel.wires Then

                If m_Data.Count = 0 Then Return
                Draw_SetupDefaultWireColour(Conduit)

                For Each C In m_Data

                    Conduit.DrawCurve(C)

                Next

            ElseIf channel = EH_ConduitChannel.faces Then

                ' This test must come first: m_meshes stays Nothing until BeginMeshing runs, so
                ' the Count test below would fail on a bucket that was never meshed.
                If m_meshing_state <> EH_BucketMesherState.completed Then Return
                ' Shaded meshes appear only while the conduit is in shaded mode.
                If Conduit.Mode <> EH_ConduitMode.shaded Then Return
                If m_meshes.Count = 0 Then Return

                'assign default material
                Draw_SetupDefaultMaterial(Conduit)

                For Each M In m_meshes

                    Conduit.DrawMeshShaded(M)

                Next

            End If

        End Sub

        ReadOnly Property MeshingState() As EH_BucketMesherState Implements IEH_BucketMesher.MeshingState
            Get
                Return m_meshing_state
            End Get
        End Property

        ''' <summary>
        ''' The state is set to inprogress before any work so that readers can see meshing has
        ''' started. With no originals the state jumps straight to completed with an empty mesh
        ''' list.
        ''' </summary>
        Sub BeginMeshing(ByVal engine As EH_ThreadMesher) Implements IEH_BucketMesher.BeginMeshing

            m_meshing_state = EH_BucketMesherState.inprogress
            m_meshes = New List(Of OnMesh)
            If m_originals Is Nothing Then m_meshing_state = EH_BucketMesherState.completed : Exit Sub
            If m_originals.Count = 0 Then m_meshing_state = EH_BucketMesherState.completed : Exit Sub

            For Each B In m_originals

                If B Is Nothing Then Continue For
                ' A brep whose bounding-box diagonal is longer than 10^6 units gets no mesh, but
                ' it still draws as wires from its edges.
                If B.BoundingBox.Diagonal.Length > 10 ^ 6 Then Continue For

                ' Only breps with at most 50 faces are meshed; one with 51 faces is skipped
                ' without notice and shows only as wires.
                If B.m_F.Count <= 50 Then
                    Dim M() As OnMesh = Nothing
                    ' CreateMesh fills M using the shared mesh parameters; a Nothing result skips
                    ' this brep.
                    B.CreateMesh(EH_ThreadMesher.MeshParams, M)

                    If M Is Nothing Then Continue For
                    m_meshes.AddRange(M)

                End If


            Next


            ' Reached after every brep was tried, so completed means the loop finished, not that
            ' every brep produced a mesh.
            m_meshing_state = EH_BucketMesherState.completed
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Meshes draw on the faces channel only; a wires call does nothing.
    ''' </summary>
    Public Class EH_MeshBucket
        Inherits EH_AbstractBucket(Of OnMesh)

#Region "Constructors"

        Sub New(ByVal nOwner As IEH_ActiveObject,
                ByVal List As List(Of OnMesh))

            MyBase.New(nOwner, List)

            If List IsNot Nothing AndAlso List.Count > 0 Then

                m_BBoxCache = New OnBoundingBox(List(0).BoundingBox)

                For Each M In List

                    m_BBoxCache.Union(M.BoundingBox)

                Next

            End If

        End Sub

#End Region

#Region "Public Methods"

        Overrides Sub Draw(ByVal Conduit As EH_Conduit,
                           ByVal Channel As EH_ConduitChannel)

            If Channel = EH_ConduitChannel.faces Then

                If m_Data.Count = 0 Then Return
                ' Both the material and the wire colour are set from the owner's selection state
                ' before any mesh is drawn.
                Draw_SetupDefaultMaterial(Conduit)
                Draw_SetupDefaultWireColour(Conduit)

                For Each M In m_Data

                    Conduit.DrawMesh(M)

                Next

            End If

        End Sub

#End Region

    End Class

    Partial Public Class EH_GenericBucket
        Inherits EH_BasicBucket
        Implements IEH_BucketMesher

#Region "Members"

        ''' <summary>
        ''' A typed bucket exists only when its list received items, so any of these may be Nothing;
        ''' every method below checks before use.
        ''' </summary>
        Protected m_brep_bucket As EH_BRepBucket
        Protected m_mesh_bucket As EH_MeshBucket
        Protected m_point_bucket As EH_PointBucket
        Protected m_plane_bucket As EH_PlaneBucket
        Protected m_curve_bucket As EH_CurveBucket
        Protected m_box_bucket As EH_BoxBucket

#End Region

#Region "Constructors"

        Sub New(ByVal nOwner As IEH_ActiveObject,
                ByVal iList As List(Of IEH_Goo))

            MyBase.New(nOwner)

            If iList IsNot Nothing AndAlso iList.Count > 0 Then

                Dim points As New List(Of On3dPoint)
                Dim plns As New List(Of EH_Plane)
                Dim crvs As New List(Of OnCurve)
                Dim bxs As New List(Of EH_Box)
                Dim brps As New List(Of OnBrep)
                Dim msehs As New List(Of OnMesh)

                ' Items that are Nothing, or are neither geometric goo nor VAR_Point, are ignored.
                For Each G In iList

                    If G Is Nothing Then Continue For
                    If TypeOf G Is IEH_GeometricGoo Then
                        ParseIEH_GeometricGoo(G, points, plns, crvs, bxs, brps, msehs)
                        Continue For

                    ElseIf TypeOf G Is VAR_Point Then
                        Dim P As VAR_Point = G
                        ' A VAR_Point is converted to a new point built from its X, Y and Z.
                        points.Add(New On3dPoint(P.X, P.Y, P.Z))
                        Continue For

                    End If

                Next

                ' A bucket is built only from a non-empty list.
                If points.Count > 0 Then
                    m_point_bucket = New EH_PointBucket(nOwner, points)
                End If
                If plns.Count > 0 Then
                    m_plane_bucket = New EH_PlaneBucket(nOwner, plns)
                End If
                If crvs.Count > 0 Then
                    m_curve_bucket = New EH_CurveBucket(nOwner, crvs)
                End If
                If bxs.Count > 0 Then
                    m_box_bucket = New EH_BoxBucket(nOwner, bxs)
                End If
                If brps.Count > 0 Then
                    m_brep_bucket = New EH_BRepBucket(nOwner, brps)
                End If
                If msehs.Count > 0 Then
                    m_mesh_bucket = New EH_MeshBucket(nOwner, msehs)
                End If

            End If

        End Sub

        ''' <summary>
        ''' Sorts one geometric item into the matching list and drops invalid items. Surfaces and
        ''' breps both go to the brep list. Lines, circles and arcs become line or arc curves in the
        ''' curve list, so they draw through the curve bucket. The checks run in order and the first
        ''' matching type wins.
        ''' </summary>
        Private Sub ParseIEH_GeometricGoo(ByVal G As IEH_GeometricGoo,
                                          ByVal lst_points As List(Of On3dPoint),
                                          ByVal lst_planes As List(Of EH_Plane),
                                          ByVal lst_curves As List(Of OnCurve),
                                          ByVal lst_boxes As List(Of EH_Box),
                                          ByVal lst_breps As List(Of OnBrep),
                                          ByVal lst_meshes As List(Of OnMesh))

            If TypeOf G Is EH_Point Then
                Dim p As EH_Point = G
                If Not p.IsValid Then Exit Sub
                lst_points.Add(p.Point)
            ElseIf TypeOf G Is EH_Box Then
                Dim b As EH_Box = G
                If Not b.IsValid Then Exit Sub
                lst_boxes.Add(b)
            ElseIf TypeOf G Is EH_Surface Then
                Dim s As EH_Surface = G
                If Not s.IsValid Then Exit Sub
                lst_breps.Add(s.BRep)
            ElseIf TypeOf G Is EH_Brep Then
                Dim s As EH_Brep = G
                If Not s.IsValid Then Exit Sub
                lst_breps.Add(s.BRep)
            ElseIf TypeOf G Is EH_Mesh Then
                Dim m As EH_Mesh = G
                If Not m.IsValid Then Exit Sub
                lst_meshes.Add(m.Mesh)
            ElseIf TypeOf G Is EH_Curve Then
                Dim c As EH_Curve = G
                If Not c.IsValid Then Exit Sub
                lst_curves.Add(c.Curve)
            ElseIf TypeOf G Is EH_Line Then
                Dim l As EH_Line = G
                If Not l.IsValid Then Exit Sub
                lst_curves.Add(New OnLineCurve(l))
            ElseIf TypeOf G Is EH_Circle Then
                Dim c As EH_Circle = G
                If Not c.IsValid Then Exit Sub
                lst_curves.Add(New OnArcCurve(c))
            ElseIf TypeOf G Is EH_Arc Then
                Dim a As EH_Arc = G
                If Not a.IsValid Then Exit Sub
                lst_curves.Add(New OnArcCurve(a))
            ElseIf TypeOf G Is EH_Plane Then
                Dim p As EH_Plane = G
                If Not p.IsValid Then Exit Sub
                lst_planes.Add(p)
            End If

        End Sub

#End Region

#Region "IEH_BucketMesher implementation"
        ''' <summary>
        ''' Only the brep bucket needs meshing; without breps this does nothing.
        ''' </summary>
        Public Sub BeginMeshing(ByVal engine As EH_ThreadMesher) Implements IEH_BucketMesher.BeginMeshing
            If m_brep_bucket IsNot Nothing Then
                m_brep_bucket.BeginMeshing(engine)
            End If
        End Sub

        ''' <summary>
        ''' Reports the brep bucket's state. Without a brep bucket, the getter ends without a Return
        ''' and yields the enum's default value.
        ''' </summary>
        Public ReadOnly Property MeshingState As EH_BucketMesherState Implements IEH_BucketMesher.MeshingState
            Get
                If m_brep_bucket IsNot Nothing Then
                    Return m_brep_bucket.MeshingState
                End If
            End Get
        End Property
#End Region

        Public Overrides Sub Draw(ByVal Conduit As EH_Conduit,
                                  ByVal Channel As EH_ConduitChannel)

            ' Sub-buckets draw in this fixed order; the mesh bucket's own Draw ignores the wires
            ' channel.
            If Channel = EH_ConduitChannel.wires Then

                If m_box_bucket IsNot Nothing Then m_box_bucket.Draw(Conduit, Channel)
                If m_brep_bucket IsNot Nothing Then m_brep_bucket.Draw(Conduit, Channel)
                If m_mesh_bucket IsNot Nothing Then m_mesh_bucket.Draw(Conduit, Channel)
                If m_point_bucket IsNot Nothing Then m_point_bucket.Draw(Conduit, Channel)
                If m_plane_bucket IsNot Nothing Then m_plane_bucket.Draw(Conduit, Channel)
                If m_curve_bucket IsNot Nothing Then m_curve_bucket.Draw(Conduit, Channel)

            End If

            ' Points, planes and curves are not given the faces channel; their Draw methods act
            ' only on wires.
            If Channel = EH_ConduitChannel.faces Then

                If m_box_bucket IsNot Nothing Then m_box_bucket.Draw(Conduit, Channel)
                If m_brep_bucket IsNot Nothing Then m_brep_bucket.Draw(Conduit, Channel)
                If m_mesh_bucket IsNot Nothing Then m_mesh_bucket.Draw(Conduit, Channel)

            End If

        End Sub

        ''' <summary>
        ''' Each present bucket adds its cached box, so the clipping box ends up enclosing all of
        ''' them.
        ''' </summary>
        Public Overrides Sub Grow(ByVal Conduit As IEH_ConduitClippingBox)

            If m_box_bucket IsNot Nothing Then m_box_bucket.Grow(Conduit)
            If m_brep_bucket IsNot Nothing Then m_brep_bucket.Grow(Conduit)
            If m_mesh_bucket IsNot Nothing Then m_mesh_bucket.Grow(Conduit)
            If m_point_bucket IsNot Nothing Then m_point_bucket.Grow(Conduit)
            If m_plane_bucket IsNot Nothing Then m_plane_bucket.Grow(Conduit)
            If m_curve_bucket IsNot Nothing Then m_curve_bucket.Grow(Conduit)

        End Sub

    End Class

End Namespace
