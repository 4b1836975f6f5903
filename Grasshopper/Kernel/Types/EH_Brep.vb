' Wraps a boundary-representation solid or surface for the Grasshopper data model. An instance
' either holds its own OnBrep or refers to a brep object in the active Rhino document by id, which
' LoadGeometry copies in on first use. Editing operations load the geometry, change the local copy
' in place, then reset the id and call ClearCaches so the result stops following the document.
' Serialization stores only the id. Shared helpers let the user pick surfaces or polysurfaces in
' Rhino, and a nested proxy shows topology and mass figures in a property grid.
Imports System.ComponentModel
Imports Grasshopper.Plugin
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace Kernel.Types
    ''' <summary>
    ''' Rhino's Boundary Representation object
    ''' </summary>
    Public Class EH_Brep
        Inherits EH_GeometricGoo

        ''' <summary>
        ''' Either a private copy owned by this instance, or a cache of a referenced document brep
        ''' that ClearCaches drops.
        ''' </summary>
        Protected m_BRep As OnBrep

#Region "constructors"
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Copies the given brep through Set; a Nothing argument leaves the instance empty.
        ''' </summary>
        Public Sub New(ByVal nBRep As IOnBrep)
            Me.Set(nBRep)
        End Sub
        ''' <summary>
        ''' Creates a reference-only instance; geometry is fetched later by LoadGeometry.
        ''' </summary>
        Public Sub New(ByVal nUUID As Guid)
            MyBase.New(nUUID)
        End Sub
        Public Sub New(ByVal iOther As EH_Brep)
            Me.Set(iOther)
        End Sub
#End Region

#Region "casts and conversion"
        Overloads Sub [Set](ByVal iOther As IOnBrep)
            If iOther Is Nothing Then Exit Sub
            ' Deep-copies so later edits to the argument cannot reach this instance, and resets
            ' the id so the copy is treated as local.
            m_BRep = New OnBrep(iOther)
            m_UUID = Guid.Empty
            Me.ClearCaches()
        End Sub
        Overloads Sub [Set](ByVal iOther As EH_Brep)
            If iOther Is Nothing Then Exit Sub
            ' The reference id is always taken over; whether geometry is copied depends on the
            ' source's kind.
            m_UUID = iOther.m_UUID
            If iOther.IsReferencedGeometry Then
                ' For a referenced source no geometry is copied, so the next access reloads it
                ' from the document.
                Me.ClearCaches()

            Else
                ' Brep and box are copied as new objects so the two instances never share mutable
                ' geometry.
                If Not iOther.m_BRep Is Nothing Then _
                m_BRep = New OnBrep(iOther.BRep)
                If Not iOther.m_Box Is Nothing Then _
                m_Box = New OnBoundingBox(iOther.m_Box)
            End If
            Me.ClearCaches()

        End Sub
        ''' <summary>
        ''' Switching to a new id leaves old cached geometry in place only if this instance is not
        ''' referenced, since ClearCaches drops it otherwise.
        ''' </summary>
        Overloads Sub [Set](ByVal iUUID As Guid)
            m_UUID = iUUID
            Me.ClearCaches()

        End Sub

        Public Overloads Shared Widening Operator CType(ByVal [in] As EH_Brep) As OnBrep
            If [in] Is Nothing Then Return Nothing
            ' Goes through the BRep property, so a referenced brep is loaded first; the held
            ' instance is returned, not a duplicate.
            Return [in].BRep
        End Operator

        ''' <summary>
        ''' Duplicates this geometry
        ''' </summary>
        Public Overrides Function DuplicateGeometry() As IEH_GeometricGoo
            Return DuplicateBRepGeometry()
        End Function
        ''' <summary>
        ''' Duplicates this geometry
        ''' </summary>
        Public Function DuplicateBRepGeometry() As EH_Brep
            ' The copy constructor routes through Set(EH_Brep), so a referenced brep duplicates as
            ' another reference to the same id.
            Return New EH_Brep(Me)
        End Function

        Public Overrides Function EmitProxy() As IEH_GooProxy
            Return New EH_BRepProxy(Me)
        End Function

#End Region


#Region "Properties"
        ''' <summary>
        ''' Check if object geometry is valid
        ''' </summary>
        Public Overrides ReadOnly Property IsValid() As Boolean
            Get
                ' Loading first means a referenced brep is checked against the document object; a
                ' missing or non-brep object yields False.
                Me.LoadGeometry()
                If m_BRep Is Nothing Then Return False
                Return m_BRep.IsValid
            End Get
        End Property
        ''' <summary>
        ''' Check if object geometry is loaded into memory or if it might be implicit in a document/UUID
        ''' </summary>
        Overrides ReadOnly Property IsGeometryLoaded() As Boolean
            Get
                ' Only reports whether a brep is held now; unlike IsValid it never triggers a
                ' load.
                Return Not m_BRep Is Nothing
            End Get
        End Property
        ''' <summary>
        ''' Get/set geometry as OnBrep object.
        ''' </summary>
        Public Property BRep() As OnBrep
            Get
                ' Lazily pulls referenced geometry in, so this may return Nothing when the
                ' document object is gone.
                Me.LoadGeometry()
                Return m_BRep
            End Get
            Set(ByVal Value As OnBrep)
                ' Assigns the given object without copying and without touching the reference id
                ' or caches.
                m_BRep = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns a complete textual description of this object.
        ''' </summary>
        Overrides Function ToString() As String
            Return EH_DataConverter.FormatBRep(Me)
        End Function
        Overrides ReadOnly Property TypeDescription() As String
            Get
                Return "3D Boundary-Representation"
            End Get
        End Property
        Overrides ReadOnly Property TypeName() As String
            Get
                Return "Brep"
            End Get
        End Property
#End Region


        Public Overrides Sub ClearCaches()
            MyBase.ClearCaches()
            ' Referenced geometry is discarded so the next LoadGeometry re-reads the current
            ' document state; local geometry is kept and only its cached box is reset.
            If Me.IsReferencedGeometry Then
                m_BRep = Nothing

            ElseIf Not m_BRep Is Nothing Then
                m_BRep.ClearBoundingBox()

            End If
        End Sub
        Overrides Function LoadGeometry() As Boolean

            ' Held geometry wins; a reference is resolved only when nothing is loaded yet.
            If Not m_BRep Is Nothing Then Return True
            If Not Me.IsReferencedGeometry Then Return False

            ' Looks in the active document, not in any document the id came from.
            Dim oRH As IRhinoObject = RhUtil.RhinoApp.ActiveDoc.LookupObject(m_UUID)
            If oRH Is Nothing Then Return False
            ' Objects of other kinds are rejected, so a reference to, say, a curve leaves the
            ' instance unloaded.
            If Not oRH.IsKindOf(MRhinoBrepObject.m_CRhinoBrepObject_class_id) Then Return False

            Dim oBrO As IRhinoBrepObject = MRhinoBrepObject.ConstCast(oRH)
            ' Copies the document brep so later in-place edits never modify the object in the
            ' Rhino document.
            m_BRep = New OnBrep(oBrO.Brep)
            Return True
        End Function
        Public Overrides Function CalculateBoundingBox() As OnBoundingBox
            ' Returns Nothing when neither local nor referenced geometry is available.
            If Not LoadGeometry() Then Return Nothing

            Dim oBndBox As OnBoundingBox = BRepTightBoundingBox(m_BRep)
            If Not oBndBox Is Nothing Then Return oBndBox

            ' Fallback is reached only when the helper gives Nothing, for example when the brep's
            ' rough box cannot be obtained.
            oBndBox = New OnBoundingBox
            m_BRep.GetTightBoundingBox(oBndBox)
            Return oBndBox
        End Function
        ''' <summary>
        ''' Wrapper function to get tight bounding box of BRep
        ''' </summary>
        Overloads Shared Function BRepTightBoundingBox(ByVal [in] As IOnBrep) As OnBoundingBox
            ' Estimates a tight box by pulling six far-away probe points onto the brep and boxing
            ' the results.
            If [in] Is Nothing Then Return Nothing

            ' The brep's stored, possibly loose, box only serves to place the probes.
            Dim MaxBBox As OnBoundingBox = [in].BoundingBox
            If MaxBBox Is Nothing Then
                If Not [in].GetBoundingBox(MaxBBox) Then _
                Return Nothing
            End If

            'Deviate max BoundingBox: 
            Dim CPos As On3dPoint = MaxBBox.Center
            ' Puts probes far outside the brep. For a box from (0,0,0) to (2,2,2) the center is
            ' (1,1,1), the diagonal about 3.464 and DVal about 3464, so the first probe sits at
            ' (-3463,1,1).
            Dim DVal As Double = 1000 * MaxBBox.Diagonal.Length


            Dim DvPoints As New On3dPointArray
            Dim dParamU, dParamV As Double
            ' Six copies of the center, one per axis direction, adjusted below.
            For i As Integer = 0 To 5
                DvPoints.Append(CPos)
            Next
            'Adjust Points:
            DvPoints.X(0) -= DVal
            DvPoints.X(1) += DVal
            DvPoints.Y(2) -= DVal
            DvPoints.Y(3) += DVal
            DvPoints.Z(4) -= DVal
            DvPoints.Z(5) += DVal

            'Align points:
            Dim cc As OnCOMPONENT_INDEX = New OnCOMPONENT_INDEX
            Dim p As On3dPoint
            For i As Integer = 0 To DvPoints.Count - 1
                p = New On3dPoint
                ' The closest point to a probe far along an axis lies near the brep's extreme in
                ' that direction, so the six pulled points span its extent.
                If RhUtil.RhinoBrepClosestPoint([in], DvPoints.Item(i), cc, dParamU, dParamV, p) Then
                    DvPoints.Item(i) = p
                Else
                    ' A failed projection falls back to the center, which lies inside the rough
                    ' box and cannot enlarge the result.
                    DvPoints.Item(i) = CPos
                End If
            Next

            ' The box of the six pulled points; it may be smaller than the true extent where the
            ' closest points miss the extremes.
            Return DvPoints.BoundingBox
        End Function
        ''' <summary>
        ''' Tranforms geometry using given transformation matrix
        ''' </summary>
        Public Overrides Function Transform(ByVal xForm As IOnXform) As IEH_GeometricGoo
            ' Edits in place and returns Nothing on every path, so callers keep using this
            ' instance.
            If Not Me.LoadGeometry Then Return Nothing


            ' In OpenNURBS IsSimilarity returns 0 for a non-similarity such as a non-uniform
            ' scale, which needs deformable NURBS geometry.
            If xForm.IsSimilarity = 0 AndAlso Not m_BRep.IsDeformable Then m_BRep.MakeDeformable()
            m_BRep.Transform(xForm)
            ' A return of -1 marks an orientation-reversing similarity, such as a mirror; flipping
            ' restores outward face normals.
            If xForm.IsSimilarity = -1 Then
                m_BRep.Flip()
            End If

            ' The id is reset before ClearCaches, because ClearCaches discards m_BRep while the
            ' instance counts as referenced.
            m_UUID = Guid.Empty
            ClearCaches()

            Return Nothing
        End Function
        ''' <summary>
        ''' Perform a morphing operation on this goo object.
        ''' </summary>
        Public Overrides Function Morph(ByVal xMorph As IOnSpaceMorph) As IEH_GeometricGoo
            If Not Me.LoadGeometry Then Return Nothing

            ' The HQMorphs setting, False by default, chooses document-side morphing; the lite
            ' path also falls through to it when the brep cannot be morphed directly.
            If Not EH_InstanceServer.SettingsServer.GetValue("HQMorphs", False) Then GoTo LiteMorph

HQMorph:
            Dim oBrep As New MRhinoBrepObject
            ' Wraps the brep in a temporary document-style object, since MorphObject works on
            ' Rhino objects.
            oBrep.SetBrep(m_BRep)

            Dim mrObject As MRhinoObject = RhUtil.RhinoApp.ActiveDoc.MorphObject(oBrep, xMorph, False, False)
            ' On failure the brep stays unchanged and the id is not reset.
            If mrObject Is Nothing Then Return Nothing
            Dim mBrO As MRhinoBrepObject = MRhinoBrepObject.Cast(mrObject)
            ' Copies the morphed result out so this instance owns its geometry.
            m_BRep = New OnBrep(mBrO.Brep)
            GoTo Exit_
LiteMorph:
            ' Deformable conversion is needed before IsMorphable can succeed on non-NURBS
            ' surfaces.
            If Not m_BRep.IsDeformable Then m_BRep.MakeDeformable()
            If m_BRep.IsMorphable Then
                m_BRep.Morph(xMorph)
            Else
                GoTo HQMorph
            End If


Exit_:
            ' Same ordering as Transform: drop the reference before ClearCaches so the morphed
            ' brep survives.
            m_UUID = Guid.Empty
            ClearCaches()
            Return Nothing
        End Function
        ''' <summary>
        ''' Translates geometry along a vector
        ''' </summary>
        Overrides Sub Translate(ByVal vMove As IOn3dVector)
            ' Does nothing if no geometry can be loaded.
            If Not Me.LoadGeometry Then Exit Sub

            m_BRep.Translate(vMove)
            m_UUID = Guid.Empty
            ClearCaches()

        End Sub


        ''' <summary>
        ''' Finds the brep point closest to pt; False if no geometry, pt is Nothing, or the search
        ''' fails.
        ''' </summary>
        Public Function Project(ByVal pt As IOn3dPoint, ByRef p As On3dPoint) As Boolean

            If Not Me.LoadGeometry Then Return False
            If pt Is Nothing Then Return False

            Dim cc As New OnCOMPONENT_INDEX
            Dim t1, t2 As Double
            ' p is replaced before the search, so on a failed search the caller gets a fresh point
            ' rather than its old one.
            p = New On3dPoint
            Return RhUtil.RhinoBrepClosestPoint(m_BRep, pt, cc, t1, t2, p)
        End Function


        ''' <summary>
        ''' Bake object in a particular Rhino Document
        ''' </summary>
        ''' <param name="iDoc">Target Rhino document for baking</param>
        ''' <param name="obj_att">Optional attributes of baked object. If left unset, default attributes will be used.</param>
        Public Overrides Function AddToDocument(ByVal iDoc As MRhinoDoc, Optional ByVal obj_att As IRhinoObjectAttributes = Nothing) As IRhinoObject
            If Not Me.LoadGeometry Then Return Nothing

            ' Missing attributes are replaced by the shared default bake attributes.
            If obj_att Is Nothing Then obj_att = EH_ActiveObject.BakeGeometryDefaultAttributes

            ' BRep is passed as held; no copy is made here.
            Return iDoc.AddBrepObject(Me.BRep, obj_att)
        End Function

        Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean
            ' Only the reference id is written; geometry held locally is not stored in this
            ' format.
            iWriter.WriteGuid(m_UUID)

            Return True
        End Function
        Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean

            ' State is wiped before reading so no stale geometry or box survives under the new id.
            m_UUID = Guid.Empty
            m_Box = Nothing
            m_BRep = Nothing
            Me.ClearCaches()

            m_UUID = iReader.ReadGUID
            Return True
        End Function

        Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
            ' As with Write_WRM, only the id is saved, under the key "RefID".
            writer.SetGuid("RefID", m_UUID)
            Return True
        End Function
        Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
            ' Reset first for the same reason as Read_WRM; geometry is reloaded lazily from the
            ' document.
            m_UUID = Guid.Empty
            m_Box = Nothing
            m_BRep = Nothing
            Me.ClearCaches()
            m_UUID = reader.GetGuid("RefID")
            Return True
        End Function


        ''' <summary>
        ''' Keeps prompting, accumulating picks in DvList. With single selection it returns after
        ''' the first pick; with multiple it loops until the user accepts nothing. Cancel returns
        ''' Nothing, dropping earlier picks.
        ''' </summary>
        Public Shared Function GetBRep(Optional ByVal ObjectPrompt As String = "BRep objects to reference", Optional ByVal bAllowPreselect As Boolean = False, Optional ByVal bAllowMultiple As Boolean = True) As List(Of EH_Brep)
            Dim DvList As New List(Of EH_Brep)
            Dim DCount As Integer = -1
            Do
                DCount = DvList.Count

                Select Case PromptForObjectReference(DvList, bAllowPreselect, bAllowMultiple, ObjectPrompt)
                    Case EH_RhinoGetterResult.Preselected
                        If bAllowMultiple = False Then Return DvList

                    Case EH_RhinoGetterResult.PickedOne, EH_RhinoGetterResult.PickedMore
                        If bAllowMultiple = False Then Return DvList

                    Case EH_RhinoGetterResult.Nothing
                        Return DvList

                    Case EH_RhinoGetterResult.Cancel
                        Return Nothing

                End Select

                ' Redraws between prompts so edges added to the preview conduit show up before the
                ' next pick.
                RhUtil.RhinoApp.ActiveDoc.Regen()
            Loop
        End Function
        Public Shared Function PromptForObjectReference(ByVal rcList As List(Of EH_Brep), ByVal bAllowPreselect As Boolean, ByVal bAllowMultiple As Boolean, ByVal ObjectPrompt As String) As EH_RhinoGetterResult
            Dim oGO As New MRhinoGetObject
            oGO.SetCommandPrompt(ObjectPrompt)
            ' Lets the user finish with Enter, which arrives as result.nothing.
            oGO.AcceptNothing(True)
            oGO.EnablePreSelect(bAllowPreselect)
            ' Only surface and polysurface objects can be picked.
            oGO.SetGeometryFilter(IRhinoGetObject.GEOMETRY_TYPE_FILTER.surface_object _
            Or IRhinoGetObject.GEOMETRY_TYPE_FILTER.polysrf_object)

            Dim Result As IRhinoGet.result
            If bAllowMultiple Then
                ' A maximum of -1 in GetObjects means no upper limit.
                Result = oGO.GetObjects(1, -1)
            Else
                Result = oGO.GetObjects(1, 1)
            End If

            Select Case Result

                Case IRhinoGet.result.object
                    Dim i, Count As Integer
                    For i = 0 To oGO.ObjectCount - 1
                        ' Each pick is stored as a reference by id, not as copied geometry.
                        rcList.Add(New EH_Brep(oGO.Object(i).m_uuid))

                        ' Picked edges are shown as temporary curves only when a preview conduit
                        ' is active.
                        If EH_InstanceServer.ActiveConduit Is Nothing = False Then
                            Dim oBrep As IOnBrep = oGO.Object(i).Brep
                            For Each oBrepEdge As IOnBrepEdge In oBrep.m_E
                                EH_InstanceServer.ActiveConduit.AddTempCurve(oBrepEdge)
                            Next
                        End If

                    Next
                    ' Preselection takes priority over the count when classifying the result.
                    If oGO.ObjectsWerePreSelected = True Then Return EH_RhinoGetterResult.Preselected
                    If oGO.ObjectCount = 1 Then Return EH_RhinoGetterResult.PickedOne Else Return EH_RhinoGetterResult.PickedMore

                Case IRhinoGet.result.nothing
                    Return EH_RhinoGetterResult.Nothing

                Case Else
                    ' Any result other than object or nothing, such as an escape, is treated as
                    ' cancel.
                    Return EH_RhinoGetterResult.Cancel
            End Select
        End Function


#Region "casts"
        Public Overrides Function CastFrom(ByVal source As Object) As Boolean
            ' Conversion rules live in the shared converter, which fills this instance.
            Return EH_DataConverter.ToBRep(source, Me)
        End Function
        Public Overrides Function CastTo(Of T)(ByRef target As T) As Boolean
            ' Matches when T is the OnBrep type or a base of it.
            If GetType(T).IsAssignableFrom(EH_TypeLib.t_on_brep) Then
                If Not Me.LoadGeometry Then Return False
                ' A duplicate is handed out so the caller cannot change this instance's geometry.
                Dim ptr As Object = Me.BRep.Duplicate
                target = DirectCast(ptr, T)
                Return True
            End If
            Return False
        End Function
#End Region

#Region "public property-classes"

        Public Class EH_BRepProxy
            Inherits EH_GooProxy(Of EH_Brep)

            Public Sub New(ByVal Value As EH_Brep)
                MyBase.New(Value)
            End Sub

            Public Overrides Function FromString(ByVal [in] As String) As Boolean
                ' Text input is not supported, so this always fails.
                Return False
            End Function

            <RefreshProperties(RefreshProperties.All)> _
            <Category("Reference")> _
            <Description("Object ID of referenced BRep")> _
            <DisplayName("Object ID")> _
            Public Property ObjectID() As String
                Get
                    ' Non-referenced geometry shows "none".
                    If m_owner.IsReferencedGeometry Then Return String.Format("{0}", m_owner.ReferenceID)
                    Return "none"
                End Get
                Set(ByVal value As String)
                    ' Edits are ignored unless the owner already refers to a document object.
                    If m_owner.IsReferencedGeometry = False Then Exit Property
                    Try
                        ' A string that is not a valid GUID throws here; the exception is
                        ' swallowed and the id stays as it was.
                        Dim nGuid As New Guid(value)
                        m_owner.ReferenceID = nGuid
                        ' Drops geometry loaded for the old id so the next access loads the new
                        ' object.
                        m_owner.ClearCaches()
                    Catch ex As Exception
                    End Try
                End Set
            End Property

            <Category("Topology")> _
            <Description("Number of faces")> _
            Public ReadOnly Property FaceCount() As Integer
                Get
                    ' BRep triggers a load, so counts come from the document object for references
                    ' and are 0 when unavailable.
                    If m_owner.BRep Is Nothing Then Return 0
                    Return m_owner.BRep.m_F.Count
                End Get
            End Property
            <Category("Topology")> _
            <Description("Number of edges")> _
            Public ReadOnly Property EdgeCount() As Integer
                Get
                    If m_owner.BRep Is Nothing Then Return 0
                    Return m_owner.BRep.m_E.Count
                End Get
            End Property
            <Category("Topology")> _
            <Description("Number of vertices")> _
            Public ReadOnly Property VertexCount() As Integer
                Get
                    If m_owner.BRep Is Nothing Then Return 0
                    Return m_owner.BRep.m_V.Count
                End Get
            End Property
            <Category("Topology")> _
            <Description("Number of loops")> _
            Public ReadOnly Property LoopCount() As Integer
                Get
                    If m_owner.BRep Is Nothing Then Return 0
                    Return m_owner.BRep.m_L.Count
                End Get
            End Property

            <Category("Topology")> _
            <Description("Solid (closed) BRep")> _
            Public ReadOnly Property Solid() As Boolean
                Get
                    If m_owner.BRep Is Nothing Then Return False
                    Return m_owner.BRep.IsSolid
                End Get
            End Property
            <Category("Topology")> _
            <Description("Manifold BRep geometry")> _
            Public ReadOnly Property Manifold() As Boolean
                Get
                    If m_owner.BRep Is Nothing Then Return False
                    Return m_owner.BRep.IsManifold
                End Get
            End Property

            <Category("Geometry")> _
            <Description("Added surface area of all faces")> _
            Public ReadOnly Property Area() As String
                Get
                    If m_owner.BRep Is Nothing Then Return String.Format("{0}", Double.NaN)
                    Dim AM As New OnMassProperties
                    ' Only the area is computed; the remaining flags skip the first and second
                    ' moments and product moments.
                    m_owner.BRep.AreaMassProperties(AM, True, False, False, False)
                    ' Formatted to three decimals with the document's unit symbol, squared.
                    Return String.Format("{0:0.000} {1}²", AM.Area(), EH_DataConverter.RhinoUnitSymbol)
                End Get
            End Property
            <Category("Geometry")> _
            <Description("Volume of closed BRep")> _
            Public ReadOnly Property Volume() As String
                Get
                    If m_owner.BRep Is Nothing Then Return String.Format("{0}", Double.NaN)
                    ' Volume is reported only for closed, manifold breps; otherwise a text reason
                    ' is shown.
                    If m_owner.BRep.IsSolid = False Then Return "Non-solid B-Rep"
                    If m_owner.BRep.IsManifold = False Then Return "Non-manifold B-Rep"
                    Dim VM As New OnMassProperties
                    ' Uses the owner's bounding-box center as the base point for the volume
                    ' integration.
                    m_owner.BRep.VolumeMassProperties(VM, True, False, False, False, m_owner.Boundingbox.Center)
                    Return String.Format("{0:0.000} {1}³", VM.Volume(), EH_DataConverter.RhinoUnitSymbol)
                End Get
            End Property

        End Class

#End Region

    End Class


End Namespace
