' Collects every valid geometry item during a solution and previews it with an optional shader and
' colour per item. Solution_Blank discards the item list, SolveInstance rebuilds it one item per
' iteration, and BakePreview registers a fresh bucket that reads that same list through its owner.
' The bucket meshes brep items on the mesher engine, draws wires and faces item by item, and grows
' the clipping box from the item bounding boxes. Items temporarily override conduit attributes
' through one shared save and restore slot.
Imports System.Drawing.Imaging
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports GH_IO
Imports Grasshopper.GUI.HTML
Imports Grasshopper.Display
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types
Imports Grasshopper.GUI

Namespace Kernel.Specialized
Public Class EH_CustomPreviewComponent
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Custom Preview", "Preview", "Allows for customized geometry previews", "Params", "Special")
    End Sub


    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{537B0419-BBC2-4ff4-BF08-AFE526367B2C}")
        End Get
    End Property

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_PreviewOverride
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_GeometryParam("Geometry", "G", "Geometry to preview", False)
        ' Preview is turned off on the geometry input so that the input does not draw its own
        ' default preview alongside the customised one.
        pManager(0).PreviewGeometry = False

        Dim p As New Param_OGLShader
        ' The shader input has a persistent default, so items get a YellowGreen material and
        ' colour even when nothing is connected.
        p.AddPersistentData(New EH_OGLShader(Color.YellowGreen))
        pManager.RegisterParam(p, "Shader", "S", "The preview shader override")
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)

    End Sub


    ''' <summary>
    ''' Exits when there is no conduit, preview is off or the geometry input holds no volatile data.
    ''' Otherwise any previous bucket is expired and replaced, so only the newest bucket is
    ''' registered.
    ''' </summary>
    Public Overrides Sub BakePreview(ByVal iConduit As EH_Conduit)
        If iConduit Is Nothing Then Return
        If PreviewGeometry=False Then Return
        If InputParams(0).VolatileDataCount = 0 Then Return

        If Not m_bucket Is Nothing Then
            m_bucket.Expired = True
            m_bucket = Nothing
        End If

        ' The bucket keeps this component as its owner and reads m_items when it draws, meshes or
        ' grows.
        m_bucket = New EH_CustomPreviewBucket(Me)
        iConduit.AddBucket(m_bucket)
    End Sub
    Protected Friend Overrides Sub Solution_Blank()
        MyBase.Solution_Blank()
        ' Setting the list to Nothing makes the next SolveInstance start a new list, and leaves
        ' the bucket with nothing to draw until then.
        m_items = Nothing
    End Sub
    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        If m_items Is Nothing Then
            m_items = New List(Of EH_CustomPreviewItem)
        End If

        Dim geo As IEH_GeometricGoo = Nothing
        Dim mat As EH_OGLShader = Nothing

        If iData.GetData(Of IEH_GeometricGoo)(0, geo) = False Then Return
        ' The shader is optional and its result is ignored. If it is missing, mat stays Nothing
        ' and the item draws with the conduit defaults.
        iData.GetData(Of EH_OGLShader)(1, mat)

        If geo.IsValid = False Then Return

        Dim item As New EH_CustomPreviewItem
        If Not mat Is Nothing Then
            item.m_mat = mat
            ' The wire colour comes from the shader's diffuse colour, so wires and faces share one
            ' tint.
            item.m_col = mat.m_diffuse
        End If
        ' The checks run in this order: point, plane, mesh, converter curve, converter brep, cast
        ' to curve, cast to brep. If none matches, the item is still added with no geometry, and
        ' BoundingBox returns Nothing for it.
        If TypeOf (geo) Is EH_Point Then
            item.m_point = CType(geo, EH_Point).Point
        ElseIf TypeOf (geo) Is EH_Plane Then
            item.m_plane = CType(geo, EH_Plane)
        ElseIf TypeOf (geo) Is EH_Mesh Then
            item.m_mesh = CType(geo, EH_Mesh).Mesh
        Else
            Dim c As IOnCurve = EH_DataConverter.ToCurve(geo)
            If Not c Is Nothing Then
                item.m_curve = c
            Else

                Dim b As IOnBrep = EH_DataConverter.ToBRep(geo)
                If Not b Is Nothing Then
                    item.m_brep = b
                Else

                    Dim curve As OnCurve = Nothing
                    If CType(geo, IEH_Goo).CastTo(Of OnCurve)(curve) Then
                        item.m_curve = curve
                    Else
                        Dim brep As OnBrep = Nothing
                        If CType(geo, IEH_Goo).CastTo(Of OnBrep)(brep) Then
                            item.m_brep = brep
                        End If
                    End If
                End If
            End If
        End If

        ' Items are added in the order of the solve iterations.
        m_items.Add(item)
    End Sub


    ''' <summary>
    ''' SolveInstance sets at most one geometry field, but BeginMeshing later fills m_mesh on brep
    ''' items, so a brep item can carry both m_brep and m_mesh.
    ''' </summary>
    Public Class EH_CustomPreviewItem
        Public m_col As OnColor
        Public m_mat As EH_OGLShader
        Public m_point As IOn3dPoint
        Public m_plane As IOnPlane
        Public m_curve As IOnCurve
        Public m_brep As IOnBrep
        Public m_mesh As IOnMesh

        Public Sub New()
            m_col = Nothing
            m_mat = Nothing
            m_point = Nothing
            m_plane = Nothing
            m_curve = Nothing
            m_brep = Nothing
            m_mesh = Nothing
        End Sub


        ''' <summary>
        ''' These are shared by every item, so each SaveState must be matched by its RestoreState
        ''' before any other item saves.
        ''' </summary>
        Private Shared mat_current As MDisplayPipelineMaterial
        Private Shared col_current As OnColor
        Private Shared Sub SaveState(ByVal Conduit As EH_Conduit)
            mat_current = Conduit.CurrentMaterial
            col_current = Conduit.CurrentWireColour
        End Sub
        ''' <summary>
        ''' Reapplies the saved material first and then the saved wire colour, skipping either one
        ''' that was captured as Nothing.
        ''' </summary>
        Private Shared Sub RestoreState(ByVal Conduit As EH_Conduit)
            If Not mat_current Is Nothing Then
                Conduit.SetupAttributes(mat_current)
            End If
            If Not col_current Is Nothing Then
                Conduit.SetupAttributes(col_current)
            End If
        End Sub
        ''' <summary>
        ''' Checks point, plane, curve, mesh, then brep, so a meshed brep returns its mesh's box. A
        ''' plane gets a cube of half-size 2 around its origin: an origin at (1,1,1) gives
        ''' (-1,-1,-1) to (3,3,3).
        ''' </summary>
        Public Function BoundingBox() As OnBoundingBox
            If Not m_point Is Nothing Then
                Return New OnBoundingBox(m_point, m_point)
            End If
            If Not m_plane Is Nothing Then
                Return New OnBoundingBox(New On3dPoint(m_plane.origin) - New On3dVector(2, 2, 2), New On3dPoint(m_plane.origin) + New On3dVector(2, 2, 2))
            End If
            If Not m_curve Is Nothing Then
                Return CType(m_curve, IOnGeometry).BoundingBox
            End If
            If Not m_mesh Is Nothing Then
                Return CType(m_mesh, IOnGeometry).BoundingBox
            End If
            If Not m_brep Is Nothing Then
                Return CType(m_brep, IOnGeometry).BoundingBox
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Draws only the first non-null of point, plane, curve or brep; meshes belong to the face
        ''' channel. With a colour set, the state is restored afterwards so later items start from
        ''' the defaults.
        ''' </summary>
        Public Sub DrawWireChannel(ByVal Conduit As EH_Conduit)
            If Not m_point Is Nothing Then
                If m_col Is Nothing Then
                    Conduit.DrawPoint(m_point)
                Else
                    SaveState(Conduit)
                    Conduit.SetupAttributes(m_col)
                    Conduit.DrawPoint(m_point)
                    RestoreState(Conduit)
                End If
                Exit Sub
            End If
            If Not m_plane Is Nothing Then
                If m_col Is Nothing Then
                    Conduit.DrawPlane(m_plane)
                Else
                    SaveState(Conduit)
                    Conduit.SetupAttributes(m_col)
                    Conduit.DrawPlane(m_plane)
                    RestoreState(Conduit)
                End If
                Exit Sub
            End If
            If Not m_curve Is Nothing Then
                If m_col Is Nothing Then
                    Conduit.DrawCurve(m_curve)
                Else
                    SaveState(Conduit)
                    Conduit.SetupAttributes(m_col)
                    Conduit.DrawCurve(m_curve)
                    RestoreState(Conduit)
                End If
                Exit Sub
            End If
            If Not m_brep Is Nothing Then
                If m_col Is Nothing Then
                    Conduit.DrawBRep(m_brep, 0)
                Else
                    SaveState(Conduit)
                    Conduit.SetupAttributes(m_col)
                    Conduit.DrawBRep(m_brep, 0)
                    RestoreState(Conduit)
                End If
                Exit Sub
            End If
        End Sub
        ''' <summary>
        ''' Only m_mesh is drawn here. A mesh produced from a brep draws only in shaded mode, while
        ''' a mesh input draws in any mode. The shader's material is applied first, after
        ''' RefreshReferenceData, and then the colour is applied on top.
        ''' </summary>
        Public Sub DrawFaceChannel(ByVal Conduit As EH_Conduit)
            If Not m_mesh Is Nothing Then
                If Not m_brep Is Nothing Then
                    If Not Conduit.Mode = EH_ConduitMode.shaded Then
                        Exit Sub
                    End If
                End If

                If m_mat Is Nothing Then
                    Conduit.DrawMesh(m_mesh)
                Else
                    SaveState(Conduit)
                    If Not m_mat Is Nothing Then
                        m_mat.RefreshReferenceData()
                        Dim mat As New MDisplayPipelineMaterial(m_mat)

                        Conduit.SetupAttributes(mat)
                    End If
                    If Not m_col Is Nothing Then
                        Conduit.SetupAttributes(m_col)
                    End If
                    Conduit.DrawMesh(m_mesh)
                    RestoreState(Conduit)
                End If
                Exit Sub
            End If
        End Sub
    End Class


    ''' <summary>
    ''' The meshing state runs from null to inprogress to completed, and the bucket shares the
    ''' owner's item list.
    ''' </summary>
    Public Class EH_CustomPreviewBucket
        Inherits EH_BasicBucket
        Implements IEH_BucketMesher

        Public Sub New(ByVal owner As EH_CustomPreviewComponent)
            MyBase.New(owner)
        End Sub

        Private m_meshing_state As EH_BucketMesherState = EH_BucketMesherState.null

        Public ReadOnly Property MeshingState() As EH_BucketMesherState Implements IEH_BucketMesher.MeshingState
            Get
                Return m_meshing_state
            End Get
        End Property
        Public Sub BeginMeshing(ByVal engine As EH_ThreadMesher) Implements IEH_BucketMesher.BeginMeshing
            m_meshing_state = EH_BucketMesherState.inprogress
            Dim owner As EH_CustomPreviewComponent = m_owner
            ' A missing or empty list completes at once without meshing.
            If owner.m_items Is Nothing Then m_meshing_state = EH_BucketMesherState.completed : Return
            If owner.m_items.Count = 0 Then m_meshing_state = EH_BucketMesherState.completed : Return

            For Each item As EH_CustomPreviewComponent.EH_CustomPreviewItem In owner.m_items
                If item Is Nothing Then Continue For
                If item.m_brep Is Nothing Then Continue For
                If item.m_mesh Is Nothing Then
                    ' Breps whose bounding box diagonal is longer than 1,000,000 units are skipped
                    ' and stay unmeshed, so they show no faces.
                    If CType(item.m_brep, IOnGeometry).BoundingBox.Diagonal.Length > 1000000.0 Then
                        Continue For
                    End If
                    Dim meshes() As OnMesh = Nothing
                    Dim mesh As OnMesh
                    ' The mesh pieces are appended into one OnMesh stored on the item. For
                    ' example, three face meshes become one mesh, which DrawFaceChannel then
                    ' draws.
                    item.m_brep.CreateMesh(EH_ThreadMesher.MeshParams, meshes)
                    If meshes Is Nothing Then Continue For
                    mesh = New OnMesh
                    For Each thismesh As OnMesh In meshes
                        mesh.Append(CType(thismesh, IOnMesh))
                    Next
                    item.m_mesh = mesh
                End If
            Next
            m_meshing_state = EH_BucketMesherState.completed
        End Sub
        ''' <summary>
        ''' Defaults are set once per channel, and each item's own colour or material is applied and
        ''' undone around its draw call.
        ''' </summary>
        Public Overrides Sub Draw(ByVal Conduit As EH_Conduit, ByVal Channel As EH_ConduitChannel)
            Dim owner As EH_CustomPreviewComponent = m_owner
            If owner.m_items Is Nothing Then Exit Sub
            If owner.m_items.Count = 0 Then Exit Sub

            If Channel = EH_ConduitChannel.wires Then
                Draw_SetupDefaultWireColour(Conduit)
                For Each item As EH_CustomPreviewComponent.EH_CustomPreviewItem In owner.m_items
                    item.DrawWireChannel(Conduit)
                Next
            End If
            If Channel = EH_ConduitChannel.faces Then
                Draw_SetupDefaultWireColour(Conduit)
                Draw_SetupDefaultMaterial(Conduit)
                For Each item As EH_CustomPreviewComponent.EH_CustomPreviewItem In owner.m_items
                    item.DrawFaceChannel(Conduit)
                Next
            End If
        End Sub
        ''' <summary>
        ''' The box is built once per bucket and then cached. It starts from a copy of the conduit's
        ''' current box, or from a point box at the origin if there is none, and then each item box
        ''' is unioned in. Items near (100,100,100) with no current box therefore give a box that
        ''' still reaches the origin.
        ''' </summary>
        Public Overrides Sub Grow(ByVal Conduit As IEH_ConduitClippingBox)
            If m_clipbox Is Nothing Then
                Dim owner As EH_CustomPreviewComponent = m_owner
                If owner.m_items Is Nothing Then Exit Sub
                If owner.m_items.Count = 0 Then Exit Sub


                m_clipbox = Conduit.CurrentBox
                If m_clipbox Is Nothing Then
                    m_clipbox = New OnBoundingBox(New On3dPoint(0, 0, 0), New On3dPoint(0, 0, 0))
                Else
                    ' Copying keeps Union from changing the conduit's own box.
                    m_clipbox = New OnBoundingBox(m_clipbox)
                End If

                For Each item As EH_CustomPreviewComponent.EH_CustomPreviewItem In owner.m_items
                    Dim box As OnBoundingBox = item.BoundingBox
                    If Not box Is Nothing Then
                        m_clipbox.Union(box)
                    End If
                Next
            End If
            If m_clipbox Is Nothing Then Exit Sub
            Conduit.GrowClippingBox(m_clipbox)
        End Sub
        Private m_clipbox As OnBoundingBox = Nothing
    End Class

    ''' <summary>
    ''' This list is shared with the bucket, which reads it through m_owner.
    ''' </summary>
    Private m_items As List(Of EH_CustomPreviewItem)
    Private m_bucket As EH_CustomPreviewBucket


End Class
End Namespace
