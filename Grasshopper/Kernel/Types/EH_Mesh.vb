' Wraps a polygon mesh for Grasshopper data, held either as a private OnMesh copy or as a
' reference to a mesh object in the active Rhino document, identified by m_UUID. For referenced
' data, the mesh is loaded lazily: LoadGeometry copies it from the document the first time Mesh,
' IsValid, bounding box or transform code needs it, and ClearCaches drops it again so it can be
' reloaded. Edits such as Transform and Translate change the local copy and clear the id, so the
' result stops tracking the document object. Serialization stores only the id. A nested proxy
' class shows topology and size figures in a property grid. Shared helpers prompt the user to pick
' meshes and return them as references.
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Attributes
Imports Grasshopper.Kernel
Imports Grasshopper.GUI
Imports Grasshopper.Kernel.Data
Imports System.Drawing
Imports System.ComponentModel
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports RMA.Rhino.RhUtil

Namespace Kernel.Types
    Public Class EH_Mesh : Inherits EH_GeometricGoo

        Protected m_Mesh As OnMesh


#Region "Constructors & Initializers"

        Sub New()
            MyBase.New()
        End Sub
        Sub New(ByVal nMesh As IOnMesh)
            [Set](nMesh)
        End Sub

        Sub New(ByVal nUUID As Guid)
            MyBase.New(nUUID)
        End Sub

        Sub New(ByVal iOther As EH_Mesh)
            [Set](iOther)
        End Sub


        ''' <summary> Initialization routine. </summary>
        Overloads Sub [Set](ByVal iOther As IOnMesh)

            ' A null argument is ignored rather than clearing the mesh.
            If iOther Is Nothing Then Return 'Leaves current data intact...

            m_Mesh = New OnMesh(iOther)
            ' The id is cleared before ClearCaches runs, because ClearCaches discards m_Mesh
            ' whenever IsReferencedGeometry is true.
            m_UUID = System.Guid.Empty

            ClearCaches()
        End Sub

        ''' <summary> Initialization routine by copy-constructing. </summary>
        Overloads Sub [Set](ByVal iOther As EH_Mesh)

            If iOther Is Nothing Then Return 'Leaves current data intact...

            ' The mesh is deep-copied through the OnMesh copy constructor, so the two instances
            ' never share geometry. A source with no loaded mesh leaves this instance's own m_Mesh
            ' unchanged.
            If Not iOther.m_Mesh Is Nothing Then m_Mesh = New OnMesh(iOther.Mesh)
            m_UUID = iOther.m_UUID

            ' If the copied id makes this instance referenced geometry, ClearCaches drops the copy
            ' just made, and the mesh is read again from the document on next access.
            ClearCaches()
        End Sub

        ''' <summary> Re-initialization routine. </summary>
        Overloads Sub [Set](ByVal iUUID As Guid)
            ' Only the id changes; ClearCaches then clears cached state so nothing derived from
            ' the old id survives.
            m_UUID = iUUID
            ClearCaches()
        End Sub

#End Region


#Region "Methods"
        Overloads Shared Widening Operator CType(ByVal [in] As EH_Mesh) As OnMesh
            If [in] Is Nothing Then Return Nothing
            ' Goes through the Mesh property, so a referenced mesh is loaded first. The caller
            ' gets the internal instance, not a copy.
            Return [in].Mesh
        End Operator

        Public Overrides Function DuplicateGeometry() As IEH_GeometricGoo
            Return DuplicateMeshGeometry()
        End Function
        Public Function DuplicateMeshGeometry() As EH_Mesh
            ' Uses the copy constructor, so the duplicate gets its own OnMesh and the same
            ' reference id.
            Return New EH_Mesh(Me)
        End Function

        Public Overrides Function EmitProxy() As IEH_GooProxy
            Return New EH_MeshProxy(Me)
        End Function

        Public Class EH_MeshProxy
            Inherits EH_GooProxy(Of EH_Mesh)
            Sub New(ByVal Value As EH_Mesh)
                MyBase.New(Value)
            End Sub

#Region " Properties "

            <RefreshProperties(RefreshProperties.All), Category("Reference"), _
             Description("Object ID of referenced mesh"), DisplayName("Object ID")> _
            Overloads Property ObjectID() As String
                Get
                    ' Local meshes report the literal text "none".
                    If m_owner.IsReferencedGeometry Then Return String.Format("{0}", m_owner.ReferenceID)
                    Return "none"
                End Get
                Set(ByVal newID As String)
                    ' Only referenced meshes accept a new id; the setter does nothing for local
                    ' geometry.
                    If Not m_owner.IsReferencedGeometry Then Return
                    Try
                        ' A string that is not a valid Guid throws here and is swallowed below,
                        ' leaving the old id in place.
                        Dim new_id As New Guid(newID)
                        m_owner.ReferenceID = new_id
                        ' ClearCaches drops the mesh loaded for the old id, so the next access
                        ' loads the object with the new id.
                        m_owner.ClearCaches()
                    Catch ex As Exception
                    End Try
                End Set
            End Property

            <Description("Number of faces"), Category("Topology")> _
            Overloads ReadOnly Property FaceCount() As Integer
                Get
                    If m_owner.Mesh Is Nothing Then Return 0
                    Return m_owner.Mesh.m_F.Count
                End Get
            End Property

            <Description("Number of edges"), Category("Topology")> _
            Overloads ReadOnly Property EdgeCount() As Integer
                Get
                    If m_owner.Mesh Is Nothing Then Return 0
                    If m_owner.Mesh.Topology Is Nothing Then Return 0
                    ' Edges come from the mesh topology. ClearCaches destroys that topology on
                    ' local meshes, and a missing topology counts as zero edges.
                    Return m_owner.Mesh.Topology.m_tope.Count
                End Get
            End Property

            <Description("Number of vertices"), Category("Topology")> _
            Overloads ReadOnly Property VertexCount() As Integer
                Get
                    If m_owner.Mesh Is Nothing Then Return 0
                    Return m_owner.Mesh.m_V.Count
                End Get
            End Property

            <Description("Solid (closed) BRep"), Category("Topology")> _
            Overloads ReadOnly Property Solid() As Boolean
                Get
                    If m_owner.Mesh Is Nothing Then Return False
                    Return m_owner.Mesh.IsClosed()
                End Get
            End Property

            <Description("Manifold BRep geometry"), Category("Topology")> _
            Overloads ReadOnly Property Manifold() As Boolean
                Get
                    If m_owner.Mesh Is Nothing Then Return False
                    Return m_owner.Mesh.IsManifold(True)
                End Get
            End Property

            <Description("Added surface area of all faces"), Category("Geometry")> _
            Overloads ReadOnly Property Area() As String
                Get
                    If m_owner.Mesh Is Nothing Then Return String.Format("{0}", Double.NaN)

                    Dim rAMP As OnMassProperties = New OnMassProperties
                    ' Only the area flag is set, so only rAMP.Area is filled. For example, an area
                    ' of 12.3456 in a document using metres shows as "12.346 m²".
                    m_owner.Mesh.AreaMassProperties(rAMP, True, False, False, False)

                    Return String.Format("{0:0.000} {1}²", rAMP.Area, EH_DataConverter.RhinoUnitSymbol)
                End Get
            End Property

            <Description("Volume of closed BRep"), Category("Geometry")> _
            Overloads ReadOnly Property Volume() As String
                Get
                    If m_owner.Mesh Is Nothing Then Return String.Format("{0}", Double.NaN)
                    ' Volume is only computed for meshes that are both closed and manifold;
                    ' otherwise a text explanation is shown instead of a number.
                    If Not Solid Then Return "Non-solid Mesh"
                    If Not Manifold Then Return "Non-manifold Mesh"

                    Dim rVMP As OnMassProperties = New OnMassProperties
                    ' The centre of the owner's bounding box is passed as the base point for the
                    ' volume computation.
                    m_owner.Mesh.VolumeMassProperties(rVMP, True, False, False, False, m_owner.Boundingbox.Center)

                    Return String.Format("{0:0.000} {1}³", rVMP.Volume, EH_DataConverter.RhinoUnitSymbol)
                End Get
            End Property
#End Region

        End Class

        Public Overrides ReadOnly Property IsValid() As Boolean
            Get
                ' Validity forces a load, so a referenced mesh whose document object is gone or is
                ' not a mesh reports False.
                Call LoadGeometry()
                If m_Mesh Is Nothing Then Return False
                Return m_Mesh.IsValid
            End Get
        End Property

        Public Overrides ReadOnly Property IsGeometryLoaded() As Boolean
            Get
                ' Unlike IsValid, this does not try to load; it only reports whether a mesh is
                ' currently held.
                Return Not m_Mesh Is Nothing
            End Get
        End Property

        Public Overloads Overrides Function ToString() As String
            Return EH_DataConverter.FormatMesh(Me)
        End Function

        Public Overrides ReadOnly Property TypeDescription() As String
            Get
                Return "3D Polygonal mesh"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeName() As String
            Get
                Return "Mesh"
            End Get
        End Property

        Public Property Mesh() As OnMesh
            Get
                Call LoadGeometry()
                Return m_Mesh
            End Get
            Set(ByVal Value As OnMesh)
                ' Assigns the instance directly, without copying it, resetting the id or clearing
                ' caches.
                m_Mesh = Value
            End Set
        End Property

        Public Overrides Sub ClearCaches()
            MyBase.ClearCaches()
            ' Referenced meshes throw away their copy entirely, since it can be reloaded from the
            ' document. Local meshes keep their data and only drop derived state (bounding box and
            ' topology).
            If IsReferencedGeometry Then
                m_Mesh = Nothing
            ElseIf (Not m_Mesh Is Nothing) Then
                m_Mesh.ClearBoundingBox()
                m_Mesh.DestroyTopology()
            End If
        End Sub

        Public Overrides Function LoadGeometry() As Boolean
            ' Any held mesh counts as loaded, even for a referenced instance whose document object
            ' has since changed.
            If Not m_Mesh Is Nothing Then Return True
            If Not IsReferencedGeometry() Then Return False

            Dim rhObject As IRhinoObject = RhinoApp().ActiveDoc.LookupObject(m_UUID)
            If rhObject Is Nothing Then Return False

            ' The id may point at a non-mesh object; that case fails instead of casting.
            If Not rhObject.IsKindOf(MRhinoMeshObject.m_CRhinoMeshObject_class_id) Then Return False

            Dim rhMesh As IRhinoMeshObject = MRhinoMeshObject.ConstCast(rhObject)

            ' The document mesh is copied, so later edits here do not change the Rhino object.
            m_Mesh = New OnMesh(rhMesh.Mesh)
            Return True
        End Function

        Public Overrides Function CalculateBoundingBox() As OnBoundingBox
            If (Not LoadGeometry()) Then Return Nothing
            Return m_Mesh.BoundingBox
        End Function

        Public Overrides Function Transform(ByVal xForm As IOnXform) As IEH_GeometricGoo
            If Not LoadGeometry() Then Return Nothing

            m_Mesh.Transform(xForm)
            ' An orientation-reversing similarity (IsSimilarity returns -1, as with a mirror)
            ' would turn face normals inward, so the faces are flipped back.
            If (xForm.IsSimilarity() = -1) Then m_Mesh.Flip()

            ' After transformation the geometry no longer matches the document object, so the
            ' reference is dropped and the edited mesh becomes local. Nothing is returned because
            ' the change is made in place.
            m_UUID = System.Guid.Empty
            ClearCaches()

            Return Nothing
        End Function

        Public Overrides Function Morph(ByVal xMorph As IOnSpaceMorph) As IEH_GeometricGoo
            If Not LoadGeometry() Then Return Nothing
            ' Only the cached box is reset here; the mesh is morphed in place and the reference id
            ' is dropped.
            m_Box = Nothing
            m_Mesh.Morph(xMorph)
            m_UUID = System.Guid.Empty
            Return Nothing
        End Function

        Public Overrides Sub Translate(ByVal vMove As IOn3dVector)
            If Not LoadGeometry() Then Return

            m_Mesh.Translate(vMove)
            m_UUID = System.Guid.Empty
            ClearCaches()
        End Sub

        Public Overrides Function AddToDocument(ByVal iDoc As MRhinoDoc, Optional ByVal obj_att As IRhinoObjectAttributes = Nothing) As IRhinoObject
            If Not LoadGeometry() Then Return Nothing
            ' Without explicit attributes, the default bake attributes from EH_ActiveObject are
            ' used.
            If obj_att Is Nothing Then obj_att = EH_ActiveObject.BakeGeometryDefaultAttributes()
            Return iDoc.AddMeshObject(Mesh, obj_att)
        End Function

        Public Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean
            ' Only the reference id is archived; the mesh data itself is not written.
            Call iWriter.WriteGuid(m_UUID)
            Return True
        End Function

        Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean
            ' All state is reset before the id is read, so nothing loaded earlier survives a read.
            m_UUID = System.Guid.Empty
            m_Box = Nothing
            m_Mesh = Nothing
            ClearCaches()
            m_UUID = iReader.ReadGUID
            Return True
        End Function


        Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
            ' As with the archive writer, only the id is stored, under the key "RefID".
            writer.SetGuid("RefID", m_UUID)
            Return True
        End Function

        Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
            m_UUID = System.Guid.Empty
            m_Box = Nothing
            m_Mesh = Nothing
            ClearCaches()

            m_UUID = reader.GetGuid("RefID")
            Return True
        End Function

        Public Overrides Function CastFrom(ByVal source As Object) As Boolean
            Return EH_DataConverter.ToMesh(source, Me)
        End Function

        Public Overrides Function CastTo(Of T)(ByRef target As T) As Boolean
            ' Any T that an OnMesh value can be assigned to, such as the type in
            ' EH_TypeLib.t_on_mesh or a base of it, receives a duplicate. The caller can then edit
            ' it without touching this instance.
            If GetType(T).IsAssignableFrom(EH_TypeLib.t_on_mesh) Then
                If Not LoadGeometry() Then Return False
                Dim vobject As Object = Mesh.Duplicate()
                target = CType(vobject, T)
                Return True
            End If
            Return False
        End Function

#End Region


#Region "Statics"
        Public Overloads Shared Function GetMesh(Optional ByVal ObjectPrompt As String = "Mesh objects to reference", _
                                                 Optional ByVal bAllowPreselect As Boolean = False, _
                                                 Optional ByVal bAllowMultiple As Boolean = True) As List(Of EH_Mesh)
            Dim rML As List(Of EH_Mesh) = New List(Of EH_Mesh)
            Dim iRetVal As EH_RhinoGetterResult
            Dim iEntryCount As Integer

            ' Every listed result returns at once; only a result outside these cases would loop
            ' and prompt again.
            Do
                iEntryCount = rML.Count
                iRetVal = PromptForObjectReference(rML, bAllowPreselect, bAllowMultiple, ObjectPrompt)

                Select Case iRetVal
                    Case EH_RhinoGetterResult.Preselected
                        Return rML
                    Case EH_RhinoGetterResult.PickedOne, EH_RhinoGetterResult.PickedMore
                        Return rML
                    Case EH_RhinoGetterResult.Nothing
                        Return rML
                    Case EH_RhinoGetterResult.Cancel
                        Return Nothing
                End Select
            Loop

        End Function

        Public Overloads Shared Function PromptForObjectReference(ByVal rcList As List(Of EH_Mesh), ByVal bAllowPreselect As Boolean, ByVal bAllowMultiple As Boolean, ByVal ObjectPrompt As String) As EH_RhinoGetterResult
            Dim rGetObject As MRhinoGetObject = New MRhinoGetObject()
            rGetObject.SetCommandPrompt(ObjectPrompt)
            ' Accepting nothing lets the user press Enter with no selection, which returns
            ' EH_RhinoGetterResult.Nothing rather than Cancel.
            rGetObject.AcceptNothing(True)
            rGetObject.EnablePreSelect(bAllowPreselect)
            ' The filter limits picks to mesh objects, so every returned reference can be loaded
            ' by LoadGeometry.
            rGetObject.SetGeometryFilter(IRhinoGetObject.GEOMETRY_TYPE_FILTER.mesh_object)
            Dim rc As IRhinoGet.result

            If bAllowMultiple Then
                ' A maximum of -1 allows any number of picks above the minimum of one; the other
                ' branch requires exactly one.
                rc = rGetObject.GetObjects(1, -1)
            Else
                rc = rGetObject.GetObjects(1, 1)
            End If

            If rc = IRhinoGet.result.object Then
                Dim i As Integer
                For i = 0 To rGetObject.ObjectCount - 1
                    ' Each pick becomes a reference-only EH_Mesh built from its object id. Its
                    ' geometry is read lazily on first use.
                    rcList.Add(New EH_Mesh(CType(rGetObject.Object(i), OnObjRef).m_uuid))
                Next

                ' Preselection takes priority. For example, two objects picked interactively give
                ' PickedMore, while two preselected objects give Preselected.
                If rGetObject.ObjectsWerePreSelected Then
                    Return EH_RhinoGetterResult.Preselected
                Else
                    If rGetObject.ObjectCount = 1 Then
                        Return EH_RhinoGetterResult.PickedOne
                    Else
                        Return EH_RhinoGetterResult.PickedMore
                    End If
                End If

            ElseIf rc = IRhinoGet.result.nothing Then
                Return EH_RhinoGetterResult.Nothing
            Else
                Return EH_RhinoGetterResult.Cancel
            End If
        End Function
#End Region

    End Class

End Namespace
