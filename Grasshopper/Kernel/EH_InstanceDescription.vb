Imports System
Imports Grasshopper.Archive

Imports GH_IO.Serialization

Namespace Kernel
  ''' <summary>
  ''' System-wide instance descriptor, with unique Instance Guid.
  ''' </summary>
  Public Class EH_InstanceDescription
    Implements IEH_InstanceDescription

    Private m_Name As String
    Private m_NickName As String
    Private m_Description As String
    Private m_Abbreviation As String
    Private m_Category As String
    Private m_SubCategory As String
    ''' <summary>
    ''' Every new object gets a fresh GUID from this initializer. This includes copies made by the
    ''' duplicating constructor, which does not copy InstanceGuid.
    ''' </summary>
    Private m_UUID As Guid = Guid.NewGuid()

#Region "(De)constructors"
    ''' <summary>
    ''' Creates a new, empty instance information object.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates a new instance information object with provided name, abbreviation, description, and category.
    ''' </summary>
    ''' <param name="sName">Instance name.</param>
    ''' <param name="sAbbreviation">Instance abbreviation.</param>
    ''' <param name="sDescription">Instance description.</param>
    ''' <param name="sCategory">Instance category.</param>
    Public Sub New(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, ByVal sCategory As String)
      m_Name = sName
      m_Abbreviation = sAbbreviation
      ' NickName starts out equal to the abbreviation. The two can then be changed separately.
      m_NickName = sAbbreviation
      m_Description = sDescription

      ' The category string is split on '.'. Example: "Params.Primitive" gives Category "Params"
      ' and SubCategory "Primitive".
      SetCategory(sCategory, "."c)
    End Sub

    ''' <summary>
    ''' Creates a new instance information object with provided name, abbreviation, description, category, and sub-category.
    ''' </summary>
    ''' <param name="sName">Instance name.</param>
    ''' <param name="sAbbreviation">Instance abbreviation.</param>
    ''' <param name="sDescription">Instance description.</param>
    ''' <param name="sCategory">Instance category.</param>
    ''' <param name="sSubCategory">Instance sub-category.</param>
    Public Sub New(ByVal sName As String, ByVal sAbbreviation As String, ByVal sDescription As String, ByVal sCategory As String, ByVal sSubCategory As String)
      m_Name = sName
      m_Abbreviation = sAbbreviation
      m_NickName = sAbbreviation
      m_Description = sDescription
      m_Category = sCategory
      m_SubCategory = sSubCategory
    End Sub

    ''' <summary>
    ''' Duplicates an existing instance description.
    ''' </summary>
    ''' <param name="nPreDefObj">Source to duplicate.</param>
    Public Sub New(ByVal nPreDefObj As IEH_InstanceDescription)
      m_Name = nPreDefObj.Name
      m_Abbreviation = nPreDefObj.Abbreviation
      m_Description = nPreDefObj.Description
      m_NickName = nPreDefObj.NickName
      m_Category = nPreDefObj.Category
      m_SubCategory = nPreDefObj.SubCategory
    End Sub

    ''' <summary>
    ''' Empty entries are dropped, so "..Params..Curve" gives "Params" and "Curve". If nothing is
    ''' left (an empty path or delimiters only), the whole path becomes the category and SubCategory
    ''' is cleared. Parts after the second are ignored. With only one part, m_SubCategory keeps
    ''' whatever it held before.
    ''' </summary>
    Protected Sub SetCategory(ByVal CategoryPath As String, Optional ByVal Delimiter As Char = "."c)
      Dim _tmp As String() = CategoryPath.Split(New Char() {Delimiter}, StringSplitOptions.RemoveEmptyEntries)
      If _tmp Is Nothing OrElse _tmp.Length = 0 Then
        m_Category = CategoryPath
        m_SubCategory = Nothing
      Else
        m_Category = _tmp(0)
        If _tmp.Length > 1 Then m_SubCategory = _tmp(1)
      End If
    End Sub
#End Region

#Region "properties"
    Public Overridable Property Name() As String Implements IEH_InstanceDescription.Name
      Get
        Return m_Name
      End Get
      Set(ByVal value As String)
        m_Name = value
      End Set
    End Property
    Public Overridable Property NickName() As String Implements IEH_InstanceDescription.NickName
      Get
        Return m_NickName
      End Get
      Set(ByVal value As String)
        m_NickName = value
      End Set
    End Property
    Public Overridable Property Abbreviation() As String Implements IEH_InstanceDescription.Abbreviation
      Get
        Return m_Abbreviation
      End Get
      Set(ByVal value As String)
        m_Abbreviation = value
      End Set
    End Property
    Public Overridable Property Description() As String Implements IEH_InstanceDescription.Description
      Get
        Return m_Description
      End Get
      Set(ByVal value As String)
        m_Description = value
      End Set
    End Property
    ''' <summary>
    ''' Always the same value as Description. Overriding Description changes this as well.
    ''' </summary>
    Public Overridable ReadOnly Property InstanceDescription() As String Implements IEH_InstanceDescription.InstanceDescription
      Get
        Return Description
      End Get
    End Property
    Public Overridable ReadOnly Property Category() As String Implements IEH_InstanceDescription.Category
      Get
        Return m_Category
      End Get
    End Property
    Public Overridable ReadOnly Property SubCategory() As String Implements IEH_InstanceDescription.SubCategory
      Get
        Return m_SubCategory
      End Get
    End Property
    ''' <summary>
    ''' Nothing and the empty string both count as "no category".
    ''' </summary>
    Public ReadOnly Property HasCategory() As Boolean Implements IEH_InstanceDescription.HasCategory
      Get
        Return Not String.IsNullOrEmpty(m_Category)
      End Get
    End Property
    Public ReadOnly Property HasSubCategory() As Boolean Implements IEH_InstanceDescription.HasSubCategory
      Get
        Return Not String.IsNullOrEmpty(m_SubCategory)
      End Get
    End Property

    ''' <summary>
    ''' Assigns a new random GUID to this instance.
    ''' </summary>
    Public Sub NewInstanceGuid() Implements IEH_InstanceDescription.NewInstanceGuid
      m_UUID = Guid.NewGuid()
    End Sub
    ''' <summary>
    ''' Assigns a new GUID to this instance.
    ''' </summary>
    Public Sub NewInstanceGuid(ByVal UUID As Guid) Implements IEH_InstanceDescription.NewInstanceGuid
      ' Used by the readers to restore a stored identity. Two objects given the same GUID here are
      ' not told apart by InstanceGuid.
      m_UUID = UUID
    End Sub
    Public ReadOnly Property InstanceGuid() As Guid Implements IEH_InstanceDescription.InstanceGuid
      Get
        Return m_UUID
      End Get
    End Property
#End Region

#Region "i/o"

    ''' <summary>
    ''' Saves the current instance to the provided archive writer.
    ''' </summary>
    ''' <param name="iWriter">Archive writer to write to.</param>
    ''' <returns>True on success, otherwise false.</returns>
    Public Overridable Function Write_WRM(ByVal iWriter As IEH_ArchiveWriter) As Boolean Implements IEH_InstanceDescription.Write_WRM
      iWriter.WriteString(NickName)
      iWriter.WriteGuid(InstanceGuid)
      Return True
    End Function

    ''' <summary>
    ''' Reads the current instance from the provided archive reader.
    ''' </summary>
    ''' <param name="iReader">Archive reader to read from.</param>
    ''' <returns>True on success, otherwise false.</returns>
    Public Overridable Function Read_WRM(ByVal iReader As IEH_ArchiveReader) As Boolean Implements IEH_InstanceDescription.Read_WRM
      ' Replaces the GUID set at construction with the stored one, so a loaded object keeps its
      ' saved identity.
      NickName = iReader.ReadString()
      NewInstanceGuid(iReader.ReadGUID())
      Return True
    End Function
    ''' <summary>
    ''' Writes the current instance to the provided Generic Data Stream.
    ''' </summary>
    ''' <param name="writer">Generic Data Stream to write to.</param>
    ''' <returns>True on success, otherwise false.</returns>
    Public Overridable Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements IEH_InstanceDescription.Write
      writer.SetString("NickName", Me.NickName)
      writer.SetGuid("InstanceGuid", Me.InstanceGuid)
      Return True
    End Function
    ''' <summary>
    ''' Reads the current instance from the provided Generic Data Stream.
    ''' </summary>
    ''' <param name="reader">Generic Data Stream to read from.</param>
    ''' <returns>True on success, otherwise false.</returns>
    Public Overridable Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean Implements IEH_InstanceDescription.Read
      Me.NickName = reader.GetString("NickName")
      Me.NewInstanceGuid(reader.GetGuid(("InstanceGuid")))
      Return True
    End Function


#End Region

  End Class
End Namespace
