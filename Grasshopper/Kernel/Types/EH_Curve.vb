' Wraps a 3D curve that is either held locally or referenced from the active Rhino document by
' object id, optionally as a brep edge chosen by index. For references, LoadGeometry fetches and
' duplicates the document geometry on first access. ClearCaches drops that copy so the next access
' reloads it. Transform, Translate and MakeDeformable clear the id and edge index, which turns the
' instance into a local curve. Serialization writes only the id and edge index, never the curve
' itself. The nested proxy presents curve facts to a property grid, and GetCurve with
' PromptForObjectReference lets the user pick curves or edges to reference.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq
Imports System.Runtime.InteropServices

Imports RMA.OpenNURBS
Imports RMA.Rhino

Imports Grasshopper.Plugin
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data

Imports Grasshopper.Kernel.Special
Imports Grasshopper.Kernel.Attributes
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.Special


Namespace Kernel.Types
    ''' <summary>
    ''' 3D Curve Type
    ''' </summary>
    Public Class EH_Curve
        Inherits EH_GeometricGoo

#Region "Constructors"
        Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Stores a duplicate of the given curve and drops any reference; a Nothing curve leaves
        ''' the new instance empty.
        ''' </summary>
        Sub New(ByVal nCurve As IOnCurve)
            [Set](nCurve)
        End Sub
        Sub New(ByVal nUUID As Guid)
            MyBase.New(nUUID)
        End Sub
        ''' <summary>
        ''' The index is stored as given, without the clamping that the EdgeIndex setter applies.
        ''' </summary>
        Sub New(nUUID As Guid, edge_index As Int32)
            MyBase.New(nUUID)
            m_edge_index = edge_index
        End Sub
        Sub New(ByVal iOther As EH_Curve)
            [Set](iOther)
        End Sub
        ''' <summary>
        ''' Deep copy: the curve and bounding box are duplicated, so the two instances never share
        ''' geometry objects. Nothing leaves this instance unchanged.
        ''' </summary>
        Public Sub [Set](ByVal iOther As EH_Curve)
            If iOther Is Nothing Then Return
            m_UUID = iOther.m_UUID
            m_edge_index = iOther.m_edge_index
            m_Box = Nothing
            m_Curve = Nothing
            If iOther.m_Curve IsNot Nothing Then
                m_Curve = iOther.m_Curve.DuplicateCurve
            End If
            If iOther.m_Box IsNot Nothing Then
                m_Box = New OnBoundingBox(iOther.m_Box)
            End If

        End Sub
        Public Sub [Set](ByVal iCrv As IOnCurve)
            If iCrv Is Nothing Then Return
            ' Assigning a loose curve turns this into a local, unreferenced curve.
            m_UUID = Guid.Empty
            m_edge_index = -1
            m_Box = Nothing
            If iCrv Is Nothing Then
                m_Curve = Nothing
            Else
                m_Curve = iCrv.DuplicateCurve()
            End If
        End Sub
        Public Shared Narrowing Operator CType(ByVal instance As EH_Curve) As OnCurve
            If instance Is Nothing Then Return Nothing
            ' Goes through the Curve property, so a referenced curve is loaded first and may still
            ' come back Nothing.
            Return instance.Curve
        End Operator
#End Region


        Public Overrides Function DuplicateGeometry() As IEH_GeometricGoo
            Return DuplicateCurve()
        End Function
        Public Function DuplicateCurve() As EH_Curve
            ' The copy constructor duplicates the geometry, so the copy can be changed
            ' independently.
            Return New EH_Curve(Me)
        End Function

#Region "IEH_GooProxy"
        Public Class EH_CurveProxy
            Inherits EH_GooProxy(Of EH_Curve)

            Sub New(Value As EH_Curve)
                MyBase.New(Value)
            End Sub
            Public Overrides Function FromString(ByVal [in] As String) As Boolean
                ' A curve cannot be built from text, so parsing always fails.
                Return False
            End Function

            <Category("Reference"), Description("Object ID of referenced curve"), RefreshProperties(RefreshProperties.All), DisplayName("Object ID")> _
            Public Property ObjectID() As String
                Get
                    If (m_owner.IsReferencedGeometry) Then Return String.Format("{0}", m_owner.ReferenceID)
                    Return "none"
                End Get
                Set(ByVal value As String)
                    ' Ignored for local curves. A malformed Guid string throws inside the Try and
                    ' is swallowed, leaving the old id in place.
                    If m_owner.IsReferencedGeometry = False Then Return
                    Try
                        Dim uuid As New Guid(value)
                        m_owner.ReferenceID = uuid
                        ' Drops the loaded geometry so the next access loads the newly referenced
                        ' object.
                        m_owner.ClearCaches()
                    Catch ex As Exception
                    End Try
                End Set
            End Property
            <Category("Properties"), Description("Length of the curve")> _
            Public ReadOnly Property Length() As String
                Get
                    If m_owner.Curve Is Nothing Then Return "none"
                    Dim rc As Double
                    ' A failed length evaluation shows as "none"; otherwise three decimals
                    ' followed by the document unit symbol, e.g. 12.5 becomes "12.500" plus the
                    ' symbol.
                    If m_owner.Curve.GetLength(rc) = False Then Return "none"
                    Return String.Format("{0:0.000} {1}", rc, EH_DataConverter.RhinoUnitSymbol)
                End Get
            End Property
            <Category("Properties"), Description("Domain of the curve")> _
            Public ReadOnly Property Domain() As String
                Get
                    If m_owner.Curve Is Nothing Then Return "none"
                    Return EH_DataConverter.FormatInterval(m_owner.Curve.Domain())
                End Get
            End Property
            <Category("Geometry"), Description("True if curve is planar")> _
            Public ReadOnly Property Planar() As Boolean
                Get
                    If m_owner.Curve Is Nothing Then Return False
                    Return m_owner.Curve.IsPlanar()
                End Get
            End Property
            <Category("Properties"), Description("True of curve is linear")> _
            Public ReadOnly Property Linear() As Boolean
                Get
                    If m_owner.Curve Is Nothing Then Return False
                    Return m_owner.Curve.IsLinear()
                End Get
            End Property
            <Category("Properties"), Description("True for closed and periodic curves")> _
            Public ReadOnly Property Closed() As Boolean
                Get
                    If m_owner.Curve Is Nothing Then Return False
                    Return m_owner.Curve.IsClosed()
                End Get
            End Property
            <Category("Properties"), Description("True if curve is periodic")> _
            Public ReadOnly Property Periodic() As Boolean
                Get
                    If m_owner.Curve Is Nothing Then Return False
                    Return m_owner.Curve.IsPeriodic
                End Get
            End Property
            <Category("Properties"), Description("True if curve can be accurately deformed with squishy transformations")> _
            Public ReadOnly Property Deformable() As Boolean
                Get
                    If m_owner.Curve Is Nothing Then Return False
                    Return m_owner.Curve.IsDeformable()
                End Get
            End Property
            <Category("Properties"), Description("Type of curve"), DisplayName("Curve type")> _
            Public ReadOnly Property Type() As String
                Get
                    If m_owner.Curve Is Nothing Then Return "No curve"
                    Dim crv As OnCurve = m_owner.Curve
                    ' Tests run in this order and the first match wins; curves matching none of
                    ' them report "Other".
                    If crv.IsKindOf(OnArcCurve.m_ON_ArcCurve_class_id) Then Return "Arc"
                    If crv.IsKindOf(OnLineCurve.m_ON_LineCurve_class_id) Then Return "Line"
                    If crv.IsKindOf(OnPolylineCurve.m_ON_PolylineCurve_class_id) Then Return "Polyline"
                    If crv.IsKindOf(OnNurbsCurve.m_ON_NurbsCurve_class_id) Then Return "Nurbs curve"
                    If crv.IsKindOf(OnPolyCurve.m_ON_PolyCurve_class_id) Then Return "Polycurve"
                    Return "Other"
                End Get
            End Property

        End Class
        Public Overrides Function EmitProxy() As IEH_GooProxy
            Return New EH_CurveProxy(Me)
        End Function
#End Region

#Region "Properties"
        ''' <summary>
        ''' -1 means a whole curve object; 0 or more selects an edge of a referenced brep.
        ''' </summary>
        Private m_edge_index As Int32 = -1
        Public Property EdgeIndex() As Int32
            Get
                Return m_edge_index
            End Get
            Set(ByVal value As Int32)
                ' Negative values collapse to -1, so -5 is stored as -1.
                m_edge_index = Math.Max(value, -1)
            End Set
        End Property
        Private m_Curve As OnCurve
        Public Property Curve() As OnCurve
            Get
                ' Loads referenced geometry on demand, so the result can still be Nothing when the
                ' document object cannot be found.
                LoadGeometry()
                Return m_Curve
            End Get
            Set(ByVal value As OnCurve)
                ' Replaces the curve without touching the reference id, edge index or cached box.
                m_Curve = value
            End Set
        End Property
        Public Overrides Function CalculateBoundingBox() As OnBoundingBox
            If LoadGeometry() = False Then Return Nothing
            Dim rc As New OnBoundingBox
            ' Tight box of the loaded curve; Nothing is returned when no geometry can be loaded.
            m_Curve.GetTightBoundingBox(rc)
            Return rc
        End Function
        Public Overrides ReadOnly Property IsValid() As Boolean
            Get
                LoadGeometry()
                If m_Curve Is Nothing Then Return False
                Return m_Curve.IsValid
            End Get
        End Property
        Public Overrides ReadOnly Property TypeDescription() As String
            Get
                Return "Common denominator of all 3D curve types"
            End Get
        End Property
        Public Overrides ReadOnly Property TypeName() As String
            Get
                Return "Curve"
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return EH_DataConverter.FormatCurve(Me)
        End Function
        Public Overrides Sub ClearCaches()
            MyBase.ClearCaches()
            ' Referenced curves are discarded so they reload from the document; local curves are
            ' kept and only their cached box is cleared.
            If IsReferencedGeometry Then m_Curve = Nothing
            If m_Curve IsNot Nothing Then m_Curve.ClearBoundingBox()
        End Sub
        Public Overrides ReadOnly Property IsGeometryLoaded() As Boolean
            Get
                Return (m_Curve IsNot Nothing)
            End Get
        End Property
        Public Overrides Function LoadGeometry() As Boolean
            ' Already-loaded geometry wins. A local curve with no geometry has nothing to load
            ' from.
            If (m_Curve IsNot Nothing) Then Return True
            If IsReferencedGeometry = False Then Return False
            Dim rhObj As IRhinoObject = RhUtil.RhinoApp().ActiveDoc().LookupObject(ReferenceID)
            If rhObj Is Nothing Then Return False
            ' With no edge index the object must be a curve object; otherwise it must be a brep. A
            ' type mismatch fails without loading anything.
            If (m_edge_index < 0) Then
                If (rhObj.IsKindOf(MRhinoCurveObject.m_CRhinoCurveObject_class_id) = False) Then Return False
                Dim rhCrv As IRhinoCurveObject = MRhinoCurveObject.ConstCast(rhObj)
                ' Duplicates the document geometry, so later edits here do not change the document
                ' object.
                m_Curve = rhCrv.Curve.DuplicateCurve()
            Else
                If (rhObj.IsKindOf(MRhinoBrepObject.m_CRhinoBrepObject_class_id) = False) Then Return False
                Dim rhBrp As IRhinoBrepObject = MRhinoBrepObject.ConstCast(rhObj)
                ' Rejects indexes at or beyond the edge count; a brep with 4 edges accepts indexes
                ' 0 to 3.
                If (rhBrp.Brep.m_E.Count <= m_edge_index) Then Return False
                m_Curve = rhBrp.Brep.m_E.Item(m_edge_index).DuplicateCurve()
            End If
            Return True
        End Function
        Public Overrides Function AddToDocument(ByVal iDoc As MRhinoDoc, Optional ByVal obj_att As IRhinoObjectAttributes = Nothing) As IRhinoObject
            If LoadGeometry() = False Then Return Nothing
            If IsValid = False Then Return Nothing
            ' Falls back to the shared default bake attributes when the caller passes none.
            If obj_att Is Nothing Then obj_att = EH_ActiveObject.BakeGeometryDefaultAttributes
            Return iDoc.AddCurveObject(Curve, obj_att)
        End Function
        ''' <summary>
        ''' Duplicate a subset of this curve.
        ''' </summary>
        Public Function SubCurve(ByVal domain As IOnInterval) As OnNurbsCurve
            If (IsValid = False) Then Return Nothing
            Dim nc As New OnNurbsCurve
            ' Converts only the requested domain to NURBS at a tolerance of 1e-5, returning
            ' Nothing if the result is invalid.
            m_Curve.NurbsCurve(nc, 1.0E-05, domain)
            If (nc.IsValid() = False) Then Return Nothing
            Return nc
        End Function
        ''' <summary>
        ''' Converts this curve into a deformable curve. Simple curves like lines, conics, etc.
        ''' are converted into OnNurbsCurve instances.
        ''' </summary>
        Public Function MakeDeformable() As Boolean
            If IsValid = False Then Return False
            ' An already deformable curve is kept as is. It still loses its reference, because
            ' callers go on to modify it.
            If m_Curve.IsDeformable() Then
                m_edge_index = -1
                m_UUID = Guid.Empty
                Return True
            End If
            Dim nc As New OnNurbsCurve
            m_Curve.NurbsCurve(nc)
            If nc.IsValid() = False Then Return False
            m_Curve = nc
            m_edge_index = -1
            m_UUID = Guid.Empty
            Return True
        End Function
        Public Overrides Function Transform(ByVal xForm As IOnXform) As IEH_GeometricGoo
            If LoadGeometry() = False Then Return Nothing
            ' A transform that is not a similarity, such as a non-uniform scale, is applied to a
            ' NURBS form so that the result stays accurate.
            If xForm.IsSimilarity() = 0 Then
                If MakeDeformable() = False Then ASSERT(False, "Conversion from OnCurve into OnNurbsCurve failed.")
            End If
            m_Box = Nothing
            m_Curve.Transform(xForm)
            m_UUID = Guid.Empty
            m_edge_index = -1
            ' The curve is changed in place; the return value is always Nothing.
            Return Nothing
        End Function
        Public Overrides Function Morph(ByVal xMorph As IOnSpaceMorph) As IEH_GeometricGoo

            If LoadGeometry = False Then Return Nothing

            ' The HQMorphs setting chooses morphing through the document. Otherwise the curve is
            ' morphed in place, and unmorphable curves jump back to the document path.
            If EH_InstanceServer.SettingsServer.GetValue("HQMorphs", False) Then
HQMorph:
                ' A temporary curve object exists only to feed the document's MorphObject call.
                Dim object_ As New MRhinoCurveObject
                object_.SetCurve(m_Curve)

                Dim result As MRhinoObject = RhUtil.RhinoApp().ActiveDoc().MorphObject(object_, xMorph, False, False)


                ' If we fail report it.
                If (result Is Nothing) Then Return Nothing

                ' Give back the curve
                Dim rc As MRhinoCurveObject = MRhinoCurveObject.Cast(result)
                m_Curve = rc.Curve.DuplicateCurve()
            Else

                ' The curve is made deformable first so that the morph is as accurate as possible.
                If m_Curve.IsDeformable = False Then m_Curve.MakeDeformable()

                If (m_Curve.IsMorphable) Then
                    m_Curve.Morph(xMorph)
                Else
                    GoTo HQMorph
                End If
            End If
            m_UUID = Guid.Empty
            ClearCaches()
            Return Nothing
        End Function
        Public Overrides Sub Translate(ByVal vMove As IOn3dVector)
            If LoadGeometry() = False Then Return
            m_Curve.Translate(vMove)
            ' A translation keeps the box's size, so shifting both corners by the same vector
            ' avoids recomputing it.
            If m_Box IsNot Nothing Then
                m_Box.m_max += vMove
                m_Box.m_min += vMove
            End If
            m_UUID = Guid.Empty
            m_edge_index = -1
        End Sub
        Public Function Project(ByVal pt As IOn3dPoint, <Out> ByRef t As Double, <Out> ByRef p As On3dPoint) As Boolean
            If LoadGeometry() = False Then Return False
            If pt Is Nothing Then Return False
            ' On failure t and p are left as they were. On success, p is the closest point on the
            ' curve at parameter t.
            If (m_Curve.GetClosestPoint(pt, t) = False) Then Return False
            p = New On3dPoint(m_Curve.PointAt(t))
            Return True
        End Function
#End Region


#Region "I/O"
        ''' <summary>
        ''' Only the reference is written, so a local curve's geometry is not stored.
        ''' </summary>
        Public Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean
            iWriter.WriteGuid(m_UUID)
            iWriter.WriteInt32(m_edge_index)
            Return True
        End Function
        Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean
            m_UUID = Guid.Empty
            m_Box = Nothing
            m_Curve = Nothing
            ClearCaches()
            m_UUID = iReader.ReadGUID()
            ' Only archives newer than 0.3.2 contain the edge index; older ones are read as
            ' whole-curve references.
            If iReader.Archive.Version.CompareTo(0, 3, 2) = EH_VersionComparison.IAmNewer Then
                m_edge_index = iReader.ReadInt32
            Else
                m_edge_index = -1
            End If
            Return True
        End Function
        Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
            writer.SetGuid("RefID", m_UUID)
            writer.SetInt32("EdgeIndex", m_edge_index)
            Return True
        End Function
        ''' <summary>
        ''' Resets all state before reading. Geometry is not read here but reloaded lazily from the
        ''' document.
        ''' </summary>
        Public Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
            m_UUID = Guid.Empty
            m_Box = Nothing
            m_Curve = Nothing
            m_edge_index = -1
            ClearCaches()
            m_UUID = reader.GetGuid("RefID")
            m_edge_index = reader.GetInt32("EdgeIndex")
            Return True
        End Function


#End Region

        Public Shared Function GetCurve(Optional ObjectPrompt As String = "Curve objects to reference", _
                                        Optional bAllowPreselect As Boolean = False, _
                                        Optional bAllowMultiple As Boolean = True) As List(Of EH_Curve)
            ' The function's own name serves as the result list; picks are appended to it.
            GetCurve = New List(Of EH_Curve)
getcrv:
            Dim cnt As Int32 = GetCurve.Count
            Dim cmr As IRhinoCommand.result = PromptForObjectReference(GetCurve, bAllowPreselect, bAllowMultiple, ObjectPrompt)
            If cmr = IRhinoCommand.result.success Then Exit Function
            If cmr = IRhinoCommand.result.nothing_done Then Exit Function
            ' Cancel discards all picks by returning Nothing. Success or nothing_done returns the
            ' list, which may be empty.
            If cmr = IRhinoCommand.result.cancel Then GetCurve = Nothing : Exit Function
            GoTo getcrv
        End Function
        Public Shared Function PromptForObjectReference(ByVal rcList As List(Of EH_Curve), _
                                                        ByVal bAllowPreselect As Boolean, _
                                                        ByVal bAllowMultiple As Boolean, _
                                                        ByVal ObjectPrompt As String) As IRhinoCommand.result
            Dim go As New MRhinoGetObject
            go.SetCommandPrompt(ObjectPrompt)
            ' Pressing Enter without picking yields nothing_, which maps to nothing_done.
            go.AcceptNothing(True)
            go.EnablePreSelect(bAllowPreselect)
            go.SetGeometryFilter(IRhinoGetObject.GEOMETRY_TYPE_FILTER.curve_object Or _
                          IRhinoGetObject.GEOMETRY_TYPE_FILTER.edge_object)
            Dim cgr As IRhinoGet.result
            If bAllowMultiple Then
                ' Minimum 1 and maximum 0 allow any number of picks; (1, 1) allows exactly one.
                cgr = go.GetObjects(1, 0)
            Else
                cgr = go.GetObjects(1, 1)
            End If
            Dim rhCurve As IOnCurve
            Dim rhEdge As IOnBrepEdge
            Select Case cgr
                Case IRhinoGet.result.object_
                    For iE As Int32 = 0 To go.ObjectCount - 1
                        rhEdge = go.Object(iE).Edge
                        rhCurve = go.Object(iE).Curve
                        ' Edges are tested first, so a picked brep edge becomes a brep reference
                        ' with its edge index. Plain curves become references without an index,
                        ' and picks that are neither are skipped.
                        If (rhEdge IsNot Nothing) Then
                            rcList.Add(New EH_Curve(go.Object(iE).ObjectUuid, rhEdge.m_edge_index))
                        ElseIf rhCurve IsNot Nothing Then
                            rcList.Add(New EH_Curve(go.Object(iE).m_uuid))
                        End If
                    Next iE
                    Return IRhinoCommand.result.success
                Case IRhinoGet.result.nothing_
                    Return IRhinoCommand.result.nothing_done
                Case Else
                    Return IRhinoCommand.result.cancel
            End Select
        End Function

        Public Overrides Function CastFrom(ByVal source As Object) As Boolean
            Dim crv As EH_Curve = Me
            ' Passes itself as the target, so the converter fills this instance.
            Return EH_DataConverter.ToCurve(source, crv)
        End Function
        Public Overrides Function CastTo(Of T)(<Out> ByRef target As T) As Boolean
            ' Only answers when T can hold the curve type. The caller gets a duplicate, so it
            ' cannot alter the cached geometry.
            If GetType(T).IsAssignableFrom(EH_TypeLib.t_on_curve) Then
                If LoadGeometry() = False Then Return False
                Dim obj As Object = Curve.DuplicateCurve()
                target = DirectCast(obj, T)
                Return True
            End If
            Return False
        End Function

    End Class

End Namespace
