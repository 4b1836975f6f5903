' Version number with major, minor and revision parts. Versions are compared part by part, most
' significant first, formatted as text, and archived as three Int32 values.
Namespace Plugin

''' <summary>
''' General definition of a version number. Consists of a Major, Minor and Revision part. 
''' You may add more ranks.
''' </summary>
Public Class EH_Version
    Implements Archive.IEH_Serializable

#Region "MembersConstructorsAndDestructors"

    Protected m_Major As Integer
    Protected m_Minor As Integer
    Protected m_Revision As Integer

    Public Sub New()
        m_Major = 0
        m_Minor = 0
        m_Revision = 0
    End Sub
    Public Sub New(ByVal nMajor As Integer, ByVal nMinor As Integer, ByVal nRevision As Integer)
        m_Major = nMajor
        m_Minor = nMinor
        m_Revision = nRevision
    End Sub
    ''' <summary>
    ''' Copies the three parts, so the new instance does not track later changes to iOther; iOther
    ''' must not be Nothing.
    ''' </summary>
    Public Sub New(ByVal iOther As EH_Version)
        m_Major = iOther.Major
        m_Minor = iOther.Minor
        m_Revision = iOther.Revision
    End Sub

#End Region

#Region "ComparisonMethods"

    ''' <summary>
    ''' The first differing part decides the result. For 1.2.5 against 1.3.0, the majors are equal
    ''' and minor 2 &lt; 3 gives IAmOlder, even though revision 5 &gt; 0.
    ''' </summary>
    Public Function CompareTo(ByVal iMajor As Integer, ByVal iMinor As Integer, ByVal iRevision As Integer) As EH_VersionComparison
        If Me.Major > iMajor Then Return EH_VersionComparison.IAmNewer
        If Me.Major < iMajor Then Return EH_VersionComparison.IAmOlder
        If Me.Minor > iMinor Then Return EH_VersionComparison.IAmNewer
        If Me.Minor < iMinor Then Return EH_VersionComparison.IAmOlder
        If Me.Revision > iRevision Then Return EH_VersionComparison.IAmNewer
        If Me.Revision < iRevision Then Return EH_VersionComparison.IAmOlder

        Return EH_VersionComparison.Identical
    End Function
    ''' <summary>
    ''' Same ordering as the integer overload.
    ''' </summary>
    Public Function CompareTo(ByVal iOther As EH_Version) As EH_VersionComparison
        If Me.Major > iOther.Major Then Return EH_VersionComparison.IAmNewer
        If Me.Major < iOther.Major Then Return EH_VersionComparison.IAmOlder
        If Me.Minor > iOther.Minor Then Return EH_VersionComparison.IAmNewer
        If Me.Minor < iOther.Minor Then Return EH_VersionComparison.IAmOlder
        If Me.Revision > iOther.Revision Then Return EH_VersionComparison.IAmNewer
        If Me.Revision < iOther.Revision Then Return EH_VersionComparison.IAmOlder

        Return EH_VersionComparison.Identical
    End Function

#End Region

#Region "Properties"

    Public ReadOnly Property Major() As Integer
        Get
            Return m_Major
        End Get
    End Property

    Public ReadOnly Property Minor() As Integer
        Get
            Return m_Minor
        End Get
    End Property

    Public ReadOnly Property Revision() As Integer
        Get
            Return m_Revision
        End Get
    End Property


    Public ReadOnly Property StringFormat() As String
        Get
            ' The revision is padded to at least four digits: 1.2.3 gives "1.2.0003", while a
            ' revision of 12345 prints in full.
            Return String.Format("{0}.{1}.{2:0000}", Me.Major, Me.Minor, Me.Revision)
        End Get
    End Property

#End Region

#Region "ArchiveMethods"

    ''' <summary>
    ''' Three Int32 values in Major, Minor, Revision order, which Read_WRM reads back positionally.
    ''' </summary>
    Public Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean Implements Archive.IEH_Serializable.Write_WRM
        iWriter.WriteInt32(Me.Major)
        iWriter.WriteInt32(Me.Minor)
        iWriter.WriteInt32(Me.Revision)
        Return True
    End Function
    Public Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean Implements Archive.IEH_Serializable.Read_WRM
        ' Assigns the fields directly because the properties are read-only.
        m_Major = iReader.ReadInt32
        m_Minor = iReader.ReadInt32
        m_Revision = iReader.ReadInt32

        Return True
    End Function

#End Region

End Class

End Namespace
