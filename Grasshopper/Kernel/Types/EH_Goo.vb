' Gives goo types a base class with defaults for everything except duplication, ToString, TypeName
' and TypeDescription, which each subclass must supply. Unless overridden, an instance reports
' itself valid, emits no proxy and refuses every cast. It also treats both archive formats as
' successful reads and writes that touch nothing.
Imports GH_IO.Serialization
Imports Grasshopper.Archive
Imports Grasshopper.Kernel.Proxy

Namespace Kernel.Types
    ''' <summary>
    ''' Commonly used IEH_Goo methods can be found here.
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class EH_Goo
        Implements IEH_Goo

        Public MustOverride Function Duplicate() As IEH_Goo Implements IEH_Goo.Duplicate

        Public Overridable Function EmitProxy() As IEH_GooProxy Implements IEH_Goo.EmitProxy
            Return Nothing
        End Function

        Public MustOverride Overrides Function ToString() As String

        Public MustOverride ReadOnly Property TypeName() As String Implements IEH_Goo.TypeName
        Public MustOverride ReadOnly Property TypeDescription() As String Implements IEH_Goo.TypeDescription

        Public Overridable ReadOnly Property IsValid() As Boolean Implements IEH_Goo.IsValid
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Both casts fail until a subclass overrides them, leaving the target unchanged.
        ''' </summary>
        Public Overridable Function CastFrom(ByVal source As Object) As Boolean Implements IEH_Goo.CastFrom
            Return False
        End Function

        Public Overridable Function CastTo(Of T)(ByRef target As T) As Boolean Implements IEH_Goo.CastTo
            Return False
        End Function

        ''' <summary>
        ''' These return True without touching the archive, so types with no stored state load and
        ''' save without overriding any of the four methods.
        ''' </summary>
        Public Overridable Function Read_WRM(ByVal iReader As IEH_ArchiveReader) As Boolean Implements IEH_Goo.Read_WRM
            Return True
        End Function

        Public Overridable Function Write_WRM(ByVal iWriter As IEH_ArchiveWriter) As Boolean Implements IEH_Goo.Write_WRM
            Return True
        End Function

        Public Overridable Function Read(ByVal reader As GH_IReader) As Boolean Implements GH_ISerializable.Read
            Return True
        End Function

        Public Overridable Function Write(ByVal writer As GH_IWriter) As Boolean Implements GH_ISerializable.Write
            Return True
        End Function

    End Class

End Namespace
