' Holds the options for Rhino's mesher as public fields, exposes them for editing through a
' property-grid proxy, and converts them into OnMeshParameters for meshing. Copies go through the
' copy constructor, which Duplicate and DuplicateMesherSettings both use. The proxy setters clamp
' input into ranges and translate units; for example, the refine angle is shown in degrees but
' stored in radians. Write and Read save and restore the settings under named keys. The casts and
' the older archive methods always report failure.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Namespace MeshUtil
  Public Class RhMesherSettings
    Implements IEH_Goo

#Region "Constructors"
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Copies all twelve settings fields; any new field must be added here too, or duplicates will
    ''' carry its initializer value instead.
    ''' </summary>
    Public Sub New(ByVal other As RhMesherSettings)
      Me.m_iGridMaxCount = other.m_iGridMaxCount
      Me.m_iGridMinCount = other.m_iGridMinCount
      Me.m_bJaggedSeams = other.m_bJaggedSeams
      Me.m_fMaxEdgeLength = other.m_fMaxEdgeLength
      Me.m_fMinEdgeLength = other.m_fMinEdgeLength
      Me.m_fMinTolerance = other.m_fMinTolerance
      Me.m_bRefine = other.m_bRefine
      Me.m_fRefineAngle = other.m_fRefineAngle
      Me.m_fRelativeTolerance = other.m_fRelativeTolerance
      Me.m_bSimplePlanes = other.m_bSimplePlanes
      Me.m_fTolerance = other.m_fTolerance
      Me.m_fAspectRatio = other.m_fAspectRatio
    End Sub

#Region "Duplication"
    ''' <summary>
    ''' Both duplication paths go through the copy constructor, so the result is a separate instance
    ''' with equal field values.
    ''' </summary>
    Public Function Duplicate() As IEH_Goo Implements IEH_Goo.Duplicate
      Return Me.DuplicateMesherSettings()
    End Function
    Public Function DuplicateMesherSettings() As RhMesherSettings
      Return New RhMesherSettings(Me)
    End Function
    ''' <summary>
    ''' Each call builds a new instance from the field initializers, so a caller may modify the
    ''' result without changing later defaults.
    ''' </summary>
    Public Shared ReadOnly Property [Default]() As RhMesherSettings
      Get
        Return New RhMesherSettings()
      End Get
    End Property
#End Region



    Public m_bRefine As Boolean = False ' Refine or not
    ''' <summary>
    ''' True leaves seams between faces jagged; the proxy shows this flag inverted as Stitch Edges.
    ''' </summary>
    Public m_bJaggedSeams As Boolean = True
    Public m_bSimplePlanes As Boolean = True
    Public m_iGridMinCount As Integer = 16
    Public m_iGridMaxCount As Integer = 400
    ''' <summary>
    ''' The tolerance, angle and edge length fields start at zero and pass to the mesher unchanged.
    ''' </summary>
    Public m_fTolerance As Double = 0.0
    Public m_fAspectRatio As Double = 20.0
    ''' <summary>
    ''' Stored in radians; the AngleTolerance property converts to and from degrees.
    ''' </summary>
    Public m_fRefineAngle As Double = 0.0
    ''' <summary>
    ''' The minimum and relative tolerances have no proxy property, so the dialog cannot change
    ''' them, but they are still copied, saved and passed to the mesher.
    ''' </summary>
    Public m_fMinTolerance As Double = 0.0
    Public m_fRelativeTolerance As Double = 0.0
    Public m_fMinEdgeLength As Double = 0.0
    Public m_fMaxEdgeLength As Double = 0.0

#End Region


#Region "Proxy"
    Public Function EmitProxy() As IEH_GooProxy Implements IEH_Goo.EmitProxy
      Return New RhMesherSettings_Proxy(Me)
    End Function
    ''' <summary>
    ''' Exposes the owner's fields as categorized properties for a property grid. Each getter and
    ''' setter works directly on the owner's fields, so edits take effect on that instance at once.
    ''' </summary>
    Public Class RhMesherSettings_Proxy
      Inherits EH_GooProxy(Of RhMesherSettings)

      Public Sub New(ByVal owner As RhMesherSettings)
        MyBase.New(owner)
      End Sub

      Public Overrides ReadOnly Property IsParsable() As Boolean
        Get
          Return False
        End Get
      End Property



#Region "Initial Grid Parameters"

      ''' <summary>
      ''' The DefaultValue attributes match the field initializers, which lets a property grid mark
      ''' changed values and reset them.
      ''' </summary>
      <System.ComponentModel.Category("Initial Grid"), _
      DefaultValue(True), _
      DisplayName("Simple Planes"), _
      Description("Mesh planar BRep faces with a minimum amount of mesh triangles.")> _
      Public Property SimplePlanes() As Boolean
        Get
          Return m_owner.m_bSimplePlanes
        End Get
        Set(ByVal value As Boolean)
          m_owner.m_bSimplePlanes = value
        End Set
      End Property
      <System.ComponentModel.Category("Initial Grid"), _
       DefaultValue(20.0), _
       DisplayName("Aspect Ratio"), _
       Description("Specifies maximum acceptable aspect ratio of quads in the initial grid.")> _
      Public Property AspectRatio() As Double
        Get
          Return m_owner.m_fAspectRatio
        End Get
        Set(ByVal value As Double)
          ' Values below 1.5 are raised to 1.5, so entering 1 stores 1.5.
          value = Math.Max(value, 1.5)
          m_owner.m_fAspectRatio = value
        End Set
      End Property
      <System.ComponentModel.Category("Initial Grid"), _
       DefaultValue(16), _
       DisplayName("Minimum Grid size"), _
       Description("Defines minimum initial grid size (number of quads) per BRep face.")> _
      Public Property GridMinCount() As Integer
        Get
          Return m_owner.m_iGridMinCount
        End Get
        Set(ByVal value As Integer)
          ' Zero or negative entries become 1, so each face gets at least one quad.
          value = Math.Max(value, 1)
          m_owner.m_iGridMinCount = value
        End Set
      End Property
      <System.ComponentModel.Category("Initial Grid"), _
       DefaultValue(400), _
       DisplayName("Maximum Grid size"), _
       Description("Defines maximum initial grid size (number of quads) per BRep face.")> _
      Public Property GridMaxCount() As Integer
        Get
          Return m_owner.m_iGridMaxCount
        End Get
        Set(ByVal value As Integer)
          ' Anything below 16 is raised to 16, the default minimum count.
          value = Math.Max(value, 16)
          m_owner.m_iGridMaxCount = value
        End Set
      End Property

#End Region

#Region "Refinement Parameters"
      <System.ComponentModel.Category("Refinement"), _
       DefaultValue(False), _
       Description("Refine mesh faces when they exceed tolerance accuracy.")> _
      Public Property Refine() As Boolean
        Get
          Return m_owner.m_bRefine
        End Get
        Set(ByVal value As Boolean)
          m_owner.m_bRefine = value
        End Set
      End Property
      <System.ComponentModel.Category("Refinement"), _
       DefaultValue(0.0), _
       DisplayName("Deviation Tolerance"), _
       Description("Specifies maximum distance from center of edge to underlying BRep face.")> _
      Public Property Tolerance() As Double
        Get
          Return m_owner.m_fTolerance
        End Get
        Set(ByVal value As Double)
          ' Negative deviations are clamped to zero, as are the edge lengths below.
          value = Math.Max(value, 0.0)
          m_owner.m_fTolerance = value
        End Set
      End Property
      <System.ComponentModel.Category("Refinement"), _
       DefaultValue(0.0), _
       DisplayName("Angle Tolerance"), _
       Description("Specifies maximum angle (in degrees) between surface normals evaluated at adjacent vertices.")> _
      Public Property AngleTolerance() As Double
        Get
          ' Converts the stored radians to degrees and rounds to two decimals, so a stored 0.7854
          ' reads back as 45.
          Dim toReturn As Double
          toReturn = 180.0 * m_owner.m_fRefineAngle / Math.PI
          Return Math.Round(toReturn, 2)
        End Get
        Set(ByVal value As Double)
          ' Input is clamped to 0 through 180 degrees and then converted to radians; entering 200
          ' stores π, and entering 90 stores about 1.5708.
          value = Math.Max(value, 0.0)
          value = Math.Min(value, 180.0)
          value = value / 180.0 * Math.PI
          m_owner.m_fRefineAngle = value
        End Set
      End Property
      <System.ComponentModel.Category("Refinement"), _
       DefaultValue(0.0), _
       DisplayName("Minimum Edge Length"), _
       Description("Specifies minimum length of edges that qualify for refinement.")> _
      Public Property MinEdgeLength() As Double
        Get
          Return m_owner.m_fMinEdgeLength
        End Get
        Set(ByVal value As Double)
          value = Math.Max(value, 0.0)
          m_owner.m_fMinEdgeLength = value
        End Set
      End Property
      <System.ComponentModel.Category("Refinement"), _
       DefaultValue(0.0), _
       DisplayName("Maximum Edge Length"), _
       Description("Specifies maximum length of edges that is allowed without refinement.")> _
      Public Property MaxEdgeLength() As Double
        Get
          Return m_owner.m_fMaxEdgeLength
        End Get
        Set(ByVal value As Double)
          value = Math.Max(value, 0.0)
          m_owner.m_fMaxEdgeLength = value
        End Set
      End Property
#End Region

#Region "Post-process Parameters"
      <System.ComponentModel.Category("Post-process"), _
       DefaultValue(False), _
       DisplayName("Stitch Edges"), _
       Description("Make sure edges of adjacent BRep faces match without gaps or T-joints.")> _
      Public Property StitchEdges() As Boolean
        Get
          ' Inverts the jagged seams flag, so the default jagged True appears here as False,
          ' matching the DefaultValue.
          Return Not m_owner.m_bJaggedSeams
        End Get
        Set(ByVal value As Boolean)
          m_owner.m_bJaggedSeams = Not value
        End Set
      End Property
#End Region

    End Class
#End Region

    ''' <summary>
    ''' Every instance reports as valid without checking its fields.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean Implements IEH_Goo.IsValid
      Get
        Return True
      End Get
    End Property
    Public ReadOnly Property TypeName() As String Implements IEH_Goo.TypeName
      Get
        Return "Mesh Settings"
      End Get
    End Property
    Public ReadOnly Property TypeDescription() As String Implements IEH_Goo.TypeDescription
      Get
        Return "Meshing algorithm settings"
      End Get
    End Property
#Region "Cast Methods"
    'Casting
    Public Function CastFrom(ByVal source As Object) As Boolean Implements IEH_Goo.CastFrom
      ' No conversion is supported in either direction, so both casts report failure.
      Return False
    End Function
    Public Function CastTo(Of T)(ByRef target As T) As Boolean Implements IEH_Goo.CastTo
      Return False
    End Function
#End Region

#Region "Comparison Methods"
    Public Overrides Function ToString() As String
      ' Joins the enabled flags with plus signs and adds the grid count range. The defaults give
      ' "Meshing Simple+Jagged, (16~400)", and with all three flags off the result is "Meshing ,
      ' (16~400)".
      Dim sMethods As New List(Of String)
      If m_bSimplePlanes Then
        sMethods.Add("Simple")
      End If
      If m_bJaggedSeams Then
        sMethods.Add("Jagged")
      End If
      If m_bRefine Then
        sMethods.Add("Refine")
      End If
      Return String.Format("Meshing {0}, ({1}~{2})", String.Join("+", sMethods.ToArray()), m_iGridMinCount, m_iGridMaxCount)
    End Function
#End Region


    ''' <summary>
    ''' Turns on custom settings, turns off curvature computation and copies the fields one to one;
    ''' the refine angle goes over in radians as stored.
    ''' </summary>
    Public Function ToOnMeshParameters() As OnMeshParameters
      Dim sMOpts As New OnMeshParameters()
      sMOpts.m_bCustomSettings = True
      sMOpts.m_bComputeCurvature = False
      sMOpts.m_bJaggedSeams = m_bJaggedSeams
      sMOpts.m_bRefine = m_bRefine
      sMOpts.m_bSimplePlanes = m_bSimplePlanes
      sMOpts.m_grid_min_count = m_iGridMinCount
      sMOpts.m_grid_max_count = m_iGridMaxCount
      sMOpts.m_tolerance = m_fTolerance
      sMOpts.m_min_tolerance = m_fMinTolerance
      sMOpts.m_relative_tolerance = m_fRelativeTolerance
      sMOpts.m_refine_angle = m_fRefineAngle
      sMOpts.m_grid_aspect_ratio = m_fAspectRatio
      sMOpts.m_min_edge_length = m_fMinEdgeLength
      sMOpts.m_max_edge_length = m_fMaxEdgeLength
      Return sMOpts
    End Function

    ''' <summary>
    ''' The older archive format is not handled; both methods return False without reading or
    ''' writing.
    ''' </summary>
    Public Function Read_WRM(ByVal iReader As Grasshopper.Archive.IEH_ArchiveReader) As Boolean Implements IEH_Goo.Read_WRM
      Return False
    End Function
    Public Function Write_WRM(ByVal iWriter As Grasshopper.Archive.IEH_ArchiveWriter) As Boolean Implements IEH_Goo.Write_WRM
      Return False
    End Function


#Region "Grasshopper Serialization"
    ''' <summary>
    ''' Each value is stored under a fixed key, and Read must use the same names for saved documents
    ''' to restore.
    ''' </summary>
    Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements GH_IO.Serialization.IGH_Writable.Write
      writer.SetBoolean("Refine", m_bRefine)
      writer.SetBoolean("JaggedSeams", m_bJaggedSeams)
      writer.SetBoolean("SimplePlanes", m_bSimplePlanes)

      writer.SetInt32("GridMinCount", m_iGridMinCount)
      writer.SetInt32("GridMaxCount", m_iGridMaxCount)

      writer.SetDouble("Tolerance", m_fTolerance)
      writer.SetDouble("RefineAngle", m_fRefineAngle)

      writer.SetDouble("MinTolerance", m_fMinTolerance)
      writer.SetDouble("RelativeTolerance", m_fRelativeTolerance)

      writer.SetDouble("MinEdgeLength", m_fMinEdgeLength)
      writer.SetDouble("MaxEdgeLength", m_fMaxEdgeLength)
      Return True
    End Function

    ''' <summary>
    ''' Restores fields by the keys Write uses, with no range checks, so values outside the proxy
    ''' limits stay as saved.
    ''' </summary>
    Public Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean Implements GH_IO.Serialization.IGH_Readable.Read
      m_bRefine = reader.GetBoolean("Refine")
      m_bJaggedSeams = reader.GetBoolean("JaggedSeams")
      m_bSimplePlanes = reader.GetBoolean("SimplePlanes")

      m_iGridMinCount = reader.GetInt32("GridMinCount")
      m_iGridMaxCount = reader.GetInt32("GridMaxCount")

      m_fTolerance = reader.GetDouble("Tolerance")
      m_fRefineAngle = reader.GetDouble("RefineAngle")

      m_fMinTolerance = reader.GetDouble("MinTolerance")
      m_fRelativeTolerance = reader.GetDouble("RelativeTolerance")

      m_fMinEdgeLength = reader.GetDouble("MinEdgeLength")
      m_fMaxEdgeLength = reader.GetDouble("MaxEdgeLength")
      Return True
    End Function
#End Region
  End Class

End Namespace
