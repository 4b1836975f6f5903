' Serves as the abstract base for geometric data, leaving duplication, transforms, bounding box
' computation and serialization to subclasses. It caches the bounding box lazily and keeps an
' optional reference ID, where an empty GUID means the geometry is not tied to a document object.
' The remaining members supply defaults a subclass may override: no proxy, always valid, nothing
' added to a document, no loading and no casts.
Imports RMA.OpenNURBS
Imports Grasshopper.Kernel
Imports System.Drawing
Imports GH_IO.Serialization

Namespace Kernel.Types
    ''' <summary>
    ''' EH_GeometricGoo is an abstract implementation of an IEH_GeometricGoo object.
    ''' References to geometry can be kept as GUIDs and ALL the plumbing for Non-Referenced geometry is implemented here.
    ''' </summary>
    Public MustInherit Class EH_GeometricGoo
        Implements IEH_GeometricGoo

#Region " Members "
        ''' <summary>
        ''' Cached bounding box; Nothing means it has not been computed since construction or since
        ''' the last ClearCaches.
        ''' </summary>
        Protected m_Box As OnBoundingBox
        ''' <summary>
        ''' Document object ID for referenced geometry; Guid.Empty marks local geometry, which is
        ''' what IsReferencedGeometry tests.
        ''' </summary>
        Protected m_UUID As Guid = Guid.Empty

#End Region

#Region " Required overloads "
        ''' <summary>
        ''' Must be overloaded to create a copy of the "me" object.
        ''' </summary>
        Public MustOverride Function DuplicateGeometry() As IEH_GeometricGoo Implements IEH_GeometricGoo.DuplicateGeometry

        Public MustOverride Overrides Function ToString() As String

        Public MustOverride ReadOnly Property TypeName() As String Implements IEH_Goo.TypeName
        Public MustOverride ReadOnly Property TypeDescription() As String Implements IEH_Goo.TypeDescription
        Public MustOverride ReadOnly Property IsGeometryLoaded() As Boolean Implements IEH_GeometricGoo.IsGeometryLoaded

        Public MustOverride Function CalculateBoundingBox() As OnBoundingBox Implements IEH_GeometricGoo.CalculateBoundingBox

        Public MustOverride Function Transform(ByVal xForm As IOnXform) As IEH_GeometricGoo Implements IEH_GeometricGoo.Transform

        Public MustOverride Function Morph(ByVal xMorph As IOnSpaceMorph) As IEH_GeometricGoo Implements IEH_GeometricGoo.Morph

        Public MustOverride Function Write_WRM(ByVal iWriter As Grasshopper.Archive.IEH_ArchiveWriter) As Boolean Implements Grasshopper.Archive.IEH_Serializable.Write_WRM

        Public MustOverride Function Read_WRM(ByVal iReader As Grasshopper.Archive.IEH_ArchiveReader) As Boolean Implements Grasshopper.Archive.IEH_Serializable.Read_WRM

        Public MustOverride Function Write(ByVal writer As GH_IWriter) As Boolean Implements GH_ISerializable.Write

        Public MustOverride Function Read(ByVal reader As GH_IReader) As Boolean Implements GH_ISerializable.Read

#End Region

#Region " Constructors "

        Protected Sub New()
            ' Do nothing.
        End Sub
        Protected Sub New(ByVal uuid As System.Guid)
            Me.m_UUID = uuid
        End Sub

#End Region

#Region " Duplication "
        Public Overridable Function Duplicate() As IEH_Goo Implements IEH_Goo.Duplicate
            ' Generic duplication goes through DuplicateGeometry, so subclasses implement copying
            ' only once.
            Return DuplicateGeometry()
        End Function

#End Region

#Region " Proxy "

        Public Overridable Function EmitProxy() As IEH_GooProxy Implements IEH_Goo.EmitProxy
            Return Nothing
        End Function

#End Region

#Region " BoundingBox "
        Public ReadOnly Property Boundingbox() As OnBoundingBox Implements IEH_GeometricGoo.Boundingbox
            Get
                ' The first read computes and stores the box, and later reads return the stored
                ' value until ClearCaches runs. Subclasses that change their geometry must clear
                ' the cache, or callers see a stale box.
                If Not Me.m_Box Is Nothing Then Return Me.m_Box
                Me.m_Box = Me.CalculateBoundingBox
                Return Me.m_Box
            End Get
        End Property

#End Region

#Region " Transformation "
        Public Overridable Sub Translate(ByVal vMove As IOn3dVector) Implements IEH_GeometricGoo.Translate
            Dim xf As OnXform = New OnXform()
            ' The goo returned by Transform is not kept, so translating only has an effect where
            ' Transform changes this instance itself.
            xf.Translation(vMove.x, vMove.y, vMove.z)
            Me.Transform(xf)
        End Sub

#End Region

#Region " Creation of geometry "
        Public Overridable ReadOnly Property IsValid() As Boolean Implements IEH_GeometricGoo.IsValid
            Get
                Return True
            End Get
        End Property

        Public Overridable Function AddToDocument(ByVal iDoc As RMA.Rhino.MRhinoDoc, Optional ByVal obj_att As RMA.Rhino.IRhinoObjectAttributes = Nothing) As RMA.Rhino.IRhinoObject _
            Implements IEH_GeometricGoo.AddToDocument
            ' The default adds nothing and returns Nothing; geometry that can be added to a
            ' document overrides this.
            Return Nothing
        End Function

#End Region

#Region " Geometry links "
        Public Overridable Function LoadGeometry() As Boolean Implements IEH_GeometricGoo.LoadGeometry
            ' Returns False by default, since nothing is loaded unless a subclass implements
            ' loading.
            Return False
        End Function

        Public ReadOnly Property IsReferencedGeometry() As Boolean Implements IEH_GeometricGoo.IsReferencedGeometry
            Get
                Return Not (Me.m_UUID = Guid.Empty)
            End Get
        End Property

        Public Property ReferenceID() As Guid Implements IEH_GeometricGoo.ReferenceID
            Get
                Return Me.m_UUID
            End Get
            Set(ByVal value As Guid)
                Me.m_UUID = value
            End Set
        End Property

#End Region

#Region " Cache management "

        Public Overridable Sub ClearCaches() Implements IEH_GeometricGoo.ClearCaches
            ' Dropping the box makes Boundingbox recompute it on the next access.
            Me.m_Box = Nothing
        End Sub

#End Region

#Region " Casting "

        ''' <summary>
        ''' Both casts fail by default, so a subclass supports conversions only by overriding them.
        ''' </summary>
        Public Overridable Function CastFrom(ByVal source As Object) As Boolean Implements IEH_Goo.CastFrom
            Return False
        End Function

        Public Overridable Function CastTo(Of T)(ByRef target As T) As Boolean Implements IEH_Goo.CastTo
            Return False
        End Function

#End Region

    End Class

End Namespace
