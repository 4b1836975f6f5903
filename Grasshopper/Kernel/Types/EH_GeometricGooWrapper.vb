' Wraps a geometric goo of any type so it can travel as generic geometry. Each IEH_GeometricGoo
' member is forwarded to the held object, and empty defaults are returned when nothing is held.
' Serialization stores the concrete type's assembly-qualified name next to a data chunk named from
' a freshly generated GUID. Reading rebuilds the object by reflection through CreateGooInstance,
' then lets that object read its own chunk, and Read_WRM also accepts two older archive layouts
' chosen by the archive version. Casting in stores a duplicate of the source geometry, and casting
' out returns a duplicate or defers to the held object.
Imports Grasshopper.Kernel
Imports Grasshopper.Archive
Imports Grasshopper.Plugin
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports GH_IO.Serialization

Namespace Kernel.Types
    ''' <summary>
    ''' Simply wraps around a non-typed geometric object.
    ''' </summary>
    ''' <remarks>Best used as an output wrapper for custom classes: 
    ''' SetData(i, New EH_GeometricGooWrapper(geo))</remarks>
    Public NotInheritable Class EH_GeometricGooWrapper
        Implements IEH_GeometricGoo

        ''' <summary>
        ''' Held geometry; Nothing is a valid empty state that the members check before forwarding.
        ''' </summary>
        Protected m_goo As IEH_GeometricGoo = Nothing

        Public Sub New()
            Me.m_goo = Nothing
        End Sub

        Public Sub New(ByVal goo As IEH_GeometricGoo)
            Me.m_goo = goo
        End Sub

        Public Function Duplicate() As IEH_Goo Implements IEH_Goo.Duplicate
            Return Me.DuplicateGeometry
        End Function

        Public Function DuplicateGeometry() As IEH_GeometricGoo Implements IEH_GeometricGoo.DuplicateGeometry
            ' An empty wrapper duplicates to a new empty wrapper; otherwise the result of the held
            ' goo's DuplicateGeometry is wrapped.
            If (Me.m_goo Is Nothing) Then Return New EH_GeometricGooWrapper()
            Return New EH_GeometricGooWrapper(Me.m_goo.DuplicateGeometry)
        End Function

        Public Function InternalGoo() As IEH_GeometricGoo
            Return Me.m_goo
        End Function

        Public Function EmitProxy() As IEH_GooProxy Implements IEH_Goo.EmitProxy
            Return Nothing
        End Function

        Public Overrides Function ToString() As String
            If (Me.m_goo Is Nothing) Then Return "Empty geometry wrapper"
            ' Braces mark wrapped content, so inner text "Point" shows as "{Point}"; the doubled
            ' braces in the format string are escapes.
            Return String.Format("{{{0}}}", m_goo.ToString)
        End Function

        Public Function Write_WRM(ByVal iWriter As IEH_ArchiveWriter) As Boolean Implements IEH_Serializable.Write_WRM
            ' The layout is a Boolean presence flag, then the type name, then the GUID text, then
            ' the goo's own data in a chunk named Goo_ followed by that GUID. An empty wrapper
            ' writes only False.
            If (Me.m_goo Is Nothing) Then
                iWriter.WriteBoolean(False)
                Return True
            End If
            iWriter.WriteBoolean(True)
            iWriter.WriteString(m_goo.GetType.AssemblyQualifiedName)
            ' A new GUID per write names the chunk, and the stored string lets Read_WRM find that
            ' chunk again.
            Dim uuid As System.Guid = Guid.NewGuid
            iWriter.WriteString(String.Format("{0}", uuid))
            Dim subwriter As IEH_ArchiveWriter = iWriter.EmitChunk(String.Format("Goo_{0}", uuid))
            Return m_goo.Write_WRM(subwriter)
        End Function
        Public Function Read_WRM(ByVal iReader As IEH_ArchiveReader) As Boolean Implements IEH_Serializable.Read_WRM
            ' The held goo is cleared first, so an empty or failed read leaves the wrapper empty.
            Me.m_goo = Nothing
            ' Archives older than 0.3.55 store a short type tag instead of a type name, and they
            ' keep the geometry in the same reader rather than in a chunk.
            If (iReader.Archive.Version.CompareTo(0, 3, 55) = EH_VersionComparison.IAmOlder) Then
                Select Case iReader.ReadString
                    Case "EH_PointGeometry" : Me.m_goo = New Types.EH_Point
                    ' Point cloud data is reported as an error but still returns True, so loading
                    ' can continue with an empty wrapper; unknown tags are handled the same way
                    ' below.
                    Case "EH_PointCloudGeometry" : iReader.Archive.AddMessage("Pointcloud data is no longer supported", EH_ArchiveMessageLevel.Error) : Return True
                    Case "EH_CurveGeometry" : Me.m_goo = New Types.EH_Curve
                    Case "EH_SurfaceGeometry" : Me.m_goo = New Types.EH_Surface
                    Case "EH_BRepGeometry" : Me.m_goo = New Types.EH_Brep
                    Case "EH_MeshGeometry" : Me.m_goo = New Types.EH_Mesh
                    Case "EH_BoxGeometry" : Me.m_goo = New Types.EH_Box
                End Select
                If (Not Me.m_goo Is Nothing) Then Return Me.m_goo.Read_WRM(iReader)
                iReader.Archive.AddMessage("Geometry was of an unknown type and failed to deserialize.", EH_ArchiveMessageLevel.Error)
                Return True
            ElseIf (iReader.Archive.Version.CompareTo(0, 5, 38) = EH_VersionComparison.IAmOlder) Then
                If Not iReader.ReadBoolean Then Return True
                Dim subreader As IEH_ArchiveReader = iReader("Goo")
                Dim typename As String = iReader.ReadString
                Try
                    Me.m_goo = CreateGooInstance(typename)
                    Return m_goo.Read_WRM(subreader)
                Catch ex As Exception
                    iReader.Archive.AddMessage("An error occured while parsing geometric data: " & ex.Message, EH_ArchiveMessageLevel.Error)
                End Try
            Else
                ' The current layout mirrors Write_WRM: flag, type name, GUID text, then the chunk
                ' named from that GUID.
                If Not iReader.ReadBoolean Then Return True
                Dim typename As String = iReader.ReadString()
                Dim uuid As String = iReader.ReadString()
                Dim subreader As IEH_ArchiveReader = iReader(String.Format("Goo_{0}", uuid))
                Try
                    Me.m_goo = CreateGooInstance(typename)
                    Return m_goo.Read_WRM(subreader)
                Catch ex As Exception
                    iReader.Archive.AddMessage("An error occured while parsing geometric data: " & ex.Message, EH_ArchiveMessageLevel.Error)
                End Try
            End If
            ' Reached only when creating the type or its read threw; the error message has already
            ' been added to the archive by then.
            Return False
        End Function

        Public Function Write(ByVal writer As GH_IWriter) As Boolean Implements GH_ISerializable.Write
            ' An empty wrapper writes no items, and Read recognizes this state by the missing
            ' TypeName item.
            If (Me.m_goo Is Nothing) Then Return True
            writer.SetString("TypeName", m_goo.GetType.AssemblyQualifiedName)
            Dim uuid As System.Guid = Guid.NewGuid
            writer.SetString("ChunkID", String.Format("{0}", uuid))
            Dim subwriter As GH_IWriter = writer.CreateChunk("Goo_" & String.Format("{0}", uuid))
            Return m_goo.Write(subwriter)
        End Function
        Public Function Read(ByVal reader As GH_IReader) As Boolean Implements GH_ISerializable.Read
            Me.m_goo = Nothing
            Me.ClearCaches()
            ' A missing TypeName means the wrapper was saved empty, which counts as success.
            If Not reader.ItemExists("TypeName") Then Return True
            Dim typename As String = reader.GetString("TypeName")
            Dim uuid As String = reader.GetString("ChunkID")
            Dim subreader As GH_IReader = reader.FindChunk("Goo_" & uuid)
            ' A recorded chunk ID with no matching chunk fails the read.
            If (subreader Is Nothing) Then Return False
            Try
                Me.m_goo = CreateGooInstance(typename)
                Return m_goo.Read(subreader)
            Catch ex As Exception
                DirectCast(reader, GH_IChunk).AddMessage("An error occured while instantiating geometric data: " & ex.Message, GH_Message_Type.error)
            End Try

            Return False
        End Function

        Private Shared Function CreateGooInstance(ByVal typename As String) As IEH_GeometricGoo
            ' Resolves the stored assembly-qualified name and rejects a resolved type that is not
            ' geometric goo with InvalidCastException.
            Dim tp As Type = Type.GetType(typename)
            If (tp IsNot Nothing) AndAlso Not GetType(IEH_GeometricGoo).IsAssignableFrom(tp) Then
                Throw New InvalidCastException(String.Format("{0} is not a geometric data type", tp.FullName))
            End If
            ' Activator.CreateInstance needs a public parameterless constructor and throws if the
            ' type could not be resolved; callers catch these exceptions and report them.
            Dim inst As Object = Activator.CreateInstance(tp)
            Return DirectCast(inst, IEH_GeometricGoo)
        End Function

        Public Function AddToDocument(ByVal iDoc As MRhinoDoc, Optional ByVal obj_att As IRhinoObjectAttributes = Nothing) As IRhinoObject Implements IEH_GeometricGoo.AddToDocument
            ' Adding to a document is delegated to the held goo; an empty wrapper adds nothing.
            If (Me.m_goo Is Nothing) Then Return Nothing
            Return m_goo.AddToDocument(iDoc, obj_att)
        End Function

        Public Function CalculateBoundingBox() As OnBoundingBox Implements IEH_GeometricGoo.CalculateBoundingBox
            If (Me.m_goo Is Nothing) Then Return Nothing
            Return Me.m_goo.CalculateBoundingBox
        End Function

        Public ReadOnly Property Boundingbox() As OnBoundingBox Implements IEH_GeometricGoo.Boundingbox
            Get
                If (Me.m_goo Is Nothing) Then Return Nothing
                ' Uses the held goo's own cached box, so the wrapper keeps no cache of its own.
                Return Me.m_goo.Boundingbox
            End Get
        End Property

        Public Sub ClearCaches() Implements IEH_GeometricGoo.ClearCaches
            If (Me.m_goo Is Nothing) Then Return
            Me.m_goo.ClearCaches()
        End Sub

        Public Function LoadGeometry() As Boolean Implements IEH_GeometricGoo.LoadGeometry
            If (Me.m_goo Is Nothing) Then Return False
            Return Me.m_goo.LoadGeometry
        End Function

        Public ReadOnly Property IsGeometryLoaded() As Boolean Implements IEH_GeometricGoo.IsGeometryLoaded
            Get
                If (Me.m_goo Is Nothing) Then Return False
                Return Me.m_goo.IsGeometryLoaded
            End Get
        End Property

        Public ReadOnly Property IsReferencedGeometry() As Boolean Implements IEH_GeometricGoo.IsReferencedGeometry
            Get
                If (Me.m_goo Is Nothing) Then Return False
                Return Me.m_goo.IsReferencedGeometry
            End Get
        End Property

        Public Property ReferenceID() As System.Guid Implements IEH_GeometricGoo.ReferenceID
            Get
                If (Me.m_goo Is Nothing) Then Return System.Guid.Empty
                Return Me.m_goo.ReferenceID
            End Get
            Set(ByVal value As System.Guid)
                If (Me.m_goo Is Nothing) Then Return
                Me.m_goo.ReferenceID = value
            End Set
        End Property

        Public Function Transform(ByVal xForm As IOnXform) As IEH_GeometricGoo Implements IEH_GeometricGoo.Transform
            If (Me.m_goo Is Nothing) Then Return Nothing
            Dim res As IEH_GeometricGoo = Me.m_goo.Transform(xForm)
            ' A non-null result replaces the held goo, so the wrapper updates itself in place and
            ' the method returns Nothing. A Nothing result keeps the current geometry.
            If Not (res Is Nothing) Then
                Me.m_goo = res
            End If
            Return Nothing
        End Function

        Public Function Morph(ByVal xMorph As IOnSpaceMorph) As IEH_GeometricGoo Implements IEH_GeometricGoo.Morph
            If (Me.m_goo Is Nothing) Then Return Nothing
            Dim res As IEH_GeometricGoo = Me.m_goo.Morph(xMorph)
            ' Uses the same in-place replacement as Transform.
            If Not (res Is Nothing) Then
                Me.m_goo = res
            End If
            Return Nothing
        End Function

        Public Sub Translate(ByVal vMove As IOn3dVector) Implements IEH_GeometricGoo.Translate
            If (Me.m_goo Is Nothing) Then Return
            m_goo.Translate(vMove)
        End Sub

        Public ReadOnly Property IsValid() As Boolean Implements IEH_GeometricGoo.IsValid
            Get
                If (Me.m_goo Is Nothing) Then Return False
                Return Me.m_goo.IsValid
            End Get
        End Property

        Public ReadOnly Property TypeDescription() As String Implements IEH_GeometricGoo.TypeDescription
            Get
                If (Me.m_goo Is Nothing) Then Return "A generic geometry wrapper object"
                Return String.Format("{{{0}}}", m_goo.TypeDescription)
            End Get
        End Property

        Public ReadOnly Property TypeName() As String Implements IEH_GeometricGoo.TypeName
            Get
                If (Me.m_goo Is Nothing) Then Return "Generic geometry"
                Return String.Format("{{{0}}}", Me.m_goo.TypeName)
            End Get
        End Property

        Public Function CastFrom(ByVal source As Object) As Boolean Implements IEH_Goo.CastFrom
            If (source Is Nothing) Then Return False
            ' Another wrapper contributes a duplicate of its held goo, and an empty source wrapper
            ' empties this one; both cases count as success.
            If (TypeOf (source) Is EH_GeometricGooWrapper) Then
                Dim wrap As EH_GeometricGooWrapper = DirectCast(source, EH_GeometricGooWrapper)
                If (wrap.m_goo Is Nothing) Then Me.m_goo = Nothing : Return True
                Me.m_goo = wrap.m_goo.DuplicateGeometry
                Return True
            ElseIf (GetType(IEH_GeometricGoo).IsAssignableFrom(source.GetType)) Then
                Dim v As IEH_GeometricGoo = DirectCast(source, IEH_GeometricGoo)
                Me.m_goo = v.DuplicateGeometry
                Return True
            End If
            Return False
        End Function

        Public Function CastTo(Of T)(ByRef target As T) As Boolean Implements IEH_Goo.CastTo
            If (Me.m_goo Is Nothing) Then Return False
            ' When T can hold an IEH_GeometricGoo, for example when T is Object or
            ' IEH_GeometricGoo, the target receives a duplicate of the held goo. Otherwise the
            ' held goo's own CastTo decides.
            If (GetType(T).IsAssignableFrom(GetType(IEH_GeometricGoo))) Then
                target = DirectCast(DirectCast(m_goo.DuplicateGeometry, Object), T)
                Return True
            End If
            Return m_goo.CastTo(Of T)(target)
        End Function

    End Class


End Namespace
