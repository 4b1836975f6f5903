' Wraps an OpenNURBS material as a Grasshopper data item. It either holds its own colour channels
' and scalar settings, or is linked through a Guid to a material owned by the RDK plug-in. While
' the Guid is non-empty, RefreshReferenceData passes that Guid and this material's native pointer
' to the RDK export, so the linking constructor and EmitProxy both pull RDK values first. The
' nested proxy exposes the channels to a property grid, and every one of its setters clears the
' Guid. Write and Read persist the channels, scalars, optional name and Guid through GH_IO.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports RMA.OpenNURBS
Imports Grasshopper.Kernel.Types

Namespace Kernel.Types

  ''' <summary>
  ''' Represents an OpenGL shader
  ''' </summary>
  Public Class EH_OGLShader
    Inherits OnMaterial
    Implements IEH_Goo

    ''' <summary>
    ''' An empty Guid marks a standalone shader; IsReferencedShader, ToString and the proxy's
    ''' IsRDKMaterial all test against Guid.Empty.
    ''' </summary>
    Protected m_rdk_id As Guid = System.Guid.Empty 'Non-empty if a link to RDK is valid

#Region "3dm references"
    ''' <summary>
    ''' RefreshReferenceData uses this to test whether the RDK module is already loaded in the
    ''' process; a zero handle means it is not.
    ''' </summary>
    <DllImport("kernel32.dll", setlasterror:=True, CharSet:=CharSet.Auto)> _
Public shared Function GetModuleHandle( _
        <MarshalAs(UnmanagedType.VBByRefStr)> _
        ByRef lpModuleName As String) As IntPtr
    End Function

    <DllImport("RDK.rhp", setlasterror:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function RDK_GetMaterial() As Guid
    End Function

    ''' <summary>
    ''' Takes an RDK material id and a native material pointer; a False result is reported by
    ''' RefreshReferenceData as ID_not_found.
    ''' </summary>
    <DllImport("RDK.rhp", setlasterror:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function RDK_GetMaterialSimulation(ByVal id As Guid, ByVal on_material_ptr As IntPtr) As Boolean
    End Function
#End Region

    Public Sub New()
      MyBase.New()
    End Sub
    ''' <summary>
    ''' Linking constructor: it stores the id and tries an immediate refresh. The RDK_GL_Result is
    ''' ignored, so if the RDK or the id is missing, the default material values stay in place and
    ''' the id is still kept.
    ''' </summary>
    Public Sub New(ByVal iRDK_ID As Guid)
      Me.New()

      m_rdk_id = iRDK_ID

      RefreshReferenceData()
    End Sub
    ''' <summary>
    ''' Builds a simple material from one colour: emission is half of each diffuse channel, and
    ''' shine is a tenth of MaxShine. Example: diffuse (200, 100, 53) gives emission (100, 50, 26),
    ''' because Convert.ToInt32 rounds 26.5 to the even 26.
    ''' </summary>
    Public Sub New(ByVal iDiffuse As Color)
      Me.New()
      m_diffuse = New OnColor(iDiffuse.R, iDiffuse.G, iDiffuse.B)
      m_emission = New OnColor(System.Convert.ToInt32(0.5 * iDiffuse.R), System.Convert.ToInt32(0.5 * iDiffuse.G), System.Convert.ToInt32(0.5 * iDiffuse.B))
      m_shine = 0.1 * OnMaterial.MaxShine()
    End Sub
    ''' <summary>
    ''' Copies only the base material, so the result is standalone with an empty RDK id.
    ''' </summary>
    Public Sub New(ByVal iOther As IOnMaterial)
      MyBase.New(iOther)
    End Sub
    ''' <summary>
    ''' Keeps the RDK link along with the material data, so Duplicate of a referenced shader stays
    ''' referenced, with no refresh.
    ''' </summary>
    Public Sub New(ByVal iOther As EH_OGLShader)
      MyBase.New(iOther)
      m_rdk_id = iOther.m_rdk_id
    End Sub
    Public Function Duplicate() As IEH_Goo Implements IEH_Goo.Duplicate
      Return New EH_OGLShader(Me)
    End Function
    ''' <summary>
    ''' Refreshing first lets the property grid show current RDK values for a linked shader; for an
    ''' unlinked one the refresh returns none and changes nothing.
    ''' </summary>
    Public Function EmitProxy() As IEH_GooProxy Implements IEH_Goo.EmitProxy
      RefreshReferenceData()
      Return New EH_OGLShader_Proxy(Me)
    End Function
#Region "properties"

    Public ReadOnly Property IsValid() As Boolean Implements IEH_Goo.IsValid
      Get
        Return MyBase.IsValid()
      End Get
    End Property
    Public ReadOnly Property TypeName() As String Implements IEH_Goo.TypeName
      Get
        Return "Shader"
      End Get
    End Property
    Public ReadOnly Property TypeDescription() As String Implements IEH_Goo.TypeDescription
      Get
        Return "OpenGL Shader definition"
      End Get
    End Property
    Public Property RDK_ID() As System.Guid
      Get
        Return m_rdk_id
      End Get
      Set(ByVal value As System.Guid)
        m_rdk_id = value
      End Set
    End Property
    ''' <summary>
    ''' True for any non-empty Guid, whether or not the RDK still knows that id.
    ''' </summary>
    Public ReadOnly Property IsReferencedShader() As Boolean
      Get
        If (m_rdk_id <> System.Guid.Empty) Then Return True
        Return False
      End Get
    End Property

#End Region

    ''' <summary>
    ''' Outcome of RefreshReferenceData: none when there is no link, RDK_not_found when the module
    ''' isn't loaded, ID_not_found when the RDK call returns False.
    ''' </summary>
    Public Enum RDK_GL_Result As Integer
      none = 0
      success = 1
      ID_not_found = 10
      RDK_not_found = 11
    End Enum


    ''' <summary>
    ''' The steps run in this order: check the link, confirm the module is loaded, then call the RDK
    ''' export. As a result, the DllImport entry is only reached when the RDK module is already in
    ''' the process.
    ''' </summary>
    Public Function RefreshReferenceData() As RDK_GL_Result
      If (Me.IsReferencedShader = False) Then Return RDK_GL_Result.none

      Dim handle As IntPtr = IntPtr.Zero
      ' Win32 call: under Mono it throws (no kernel32), so a failure counts as RDK not found.
      Try : handle = GetModuleHandle("RDK.rhp") : Catch : End Try
      If handle = IntPtr.Zero Then Return RDK_GL_Result.RDK_not_found


      ' The Guid and this instance's native pointer go to the RDK together, so any material data
      ' it supplies lands in this object rather than in a copy.
      Dim successful As Boolean = RDK_GetMaterialSimulation(Me.m_rdk_id, Me.InternalPointer)
      If (successful = False) Then Return RDK_GL_Result.ID_not_found

      Return RDK_GL_Result.success
    End Function

    ''' <summary>
    ''' Examples: a linked shader named "Glass" gives "RDK Material (Glass)"; an unlinked, unnamed
    ''' one gives "Material".
    ''' </summary>
    Public Overrides Function ToString() As String
      Dim rdkString As String = String.Empty
      If (m_rdk_id <> System.Guid.Empty) Then
        rdkString = "RDK "
      End If
      If String.IsNullOrEmpty(Me.m_material_name) Then
        Return String.Format("{0}Material", rdkString)
      Else
        Return String.Format("{0}Material ({1})", rdkString, m_material_name)
      End If
    End Function

#Region "casting"

    Public Function CastFrom(ByVal source As Object) As Boolean Implements IEH_Goo.CastFrom

    End Function
    Public Function CastTo(Of T)(ByRef target As T) As Boolean Implements IEH_Goo.CastTo

    End Function
    Public Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean Implements IEH_Goo.Write_WRM

      Return False
    End Function
    Public Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean Implements IEH_Goo.Read_WRM

      Return False
    End Function
    ''' <summary>
    ''' These keys must match the ones Read looks up. The name is written only when non-empty, and
    ''' Read detects its absence with ItemExists.
    ''' </summary>
    Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements IEH_Goo.Write
      writer.SetDrawingColor("diffuse", m_diffuse)
      writer.SetDrawingColor("ambient", m_ambient)
      writer.SetDrawingColor("emission", m_emission)
      writer.SetDrawingColor("specular", m_specular)
      writer.SetDrawingColor("reflect", m_reflection)
      writer.SetDrawingColor("refract", m_transparent)
      writer.SetDouble("shine", m_shine)
      writer.SetDouble("ior", m_index_of_refraction)
      writer.SetDouble("transparency", m_transparency)
      writer.SetDouble("reflectivity", m_reflectivity)
      If (String.IsNullOrEmpty(Me.m_material_name) = False) Then writer.SetString("name", m_material_name)
      ' Always written, even when empty, so Read can restore a standalone shader as standalone.
      writer.SetGuid("rdk_id", Me.RDK_ID)
      Return True
    End Function
    ''' <summary>
    ''' Colours are copied into the existing OnColor fields with SetRGB, taking only R, G and B.
    ''' Keys are looked up by name, so their order doesn't matter.
    ''' </summary>
    Public Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean Implements IEH_Goo.Read
      Dim dif = reader.GetDrawingColor("diffuse")
      Dim amb = reader.GetDrawingColor("ambient")
      Dim ref = reader.GetDrawingColor("reflect")
      Dim tra = reader.GetDrawingColor("refract")
      Dim spc = reader.GetDrawingColor("specular")
      Dim emi = reader.GetDrawingColor("emission")
      m_diffuse.SetRGB(dif.R, dif.G, dif.B)
      m_ambient.SetRGB(amb.R, amb.G, amb.B)
      m_reflection.SetRGB(ref.R, ref.G, ref.B)
      m_transparent.SetRGB(tra.R, tra.G, tra.B)
      m_specular.SetRGB(spc.R, spc.G, spc.B)
      m_emission.SetRGB(emi.R, emi.G, emi.B)
      m_shine = reader.GetDouble("shine")
      m_index_of_refraction = reader.GetDouble("ior")
      m_transparency = reader.GetDouble("transparency")
      m_reflectivity = reader.GetDouble("reflectivity")
      ' A missing name resets to Nothing, so an object that is read into again does not keep an
      ' earlier name.
      If (reader.ItemExists("name")) Then
        m_material_name = reader.GetString("name")
      Else
        m_material_name = Nothing
      End If
      ' Restores the link without refreshing. The stored channel values stay in use until
      ' RefreshReferenceData runs, for example in EmitProxy.
      Me.RDK_ID = reader.GetGuid("rdk_id")
      Return True
    End Function

#End Region

    ''' <summary>
    ''' Property-grid view whose properties read and write the owning shader through m_owner, so
    ''' edits change that instance directly.
    ''' </summary>
    Public Class EH_OGLShader_Proxy
      Inherits EH_GooProxy(Of EH_OGLShader)

      Public Sub New(ByVal nValue As EH_OGLShader)
        MyBase.New(nValue)
      End Sub

      <Category("Channels")> _
      <Description("Colour of the diffuse channel")> _
      <RefreshProperties(RefreshProperties.All)> _
      Property Diffuse As Color
        Get
          ' FromArgb with three components gives an opaque colour, whatever alpha the grid once
          ' supplied.
          Return Drawing.Color.FromArgb(m_owner.m_diffuse.Red, m_owner.m_diffuse.Green, m_owner.m_diffuse.Blue)
        End Get
        Set(ByVal value As Color)
          m_owner.m_diffuse.SetRGB(value.R, value.G, value.B)
          ' Clearing the link makes the edit last; otherwise the next RefreshReferenceData, for
          ' example on EmitProxy, would overwrite it with RDK values.
          m_owner.RDK_ID = System.Guid.Empty
        End Set
      End Property

      <Category("Channels")> _
      <Description("Colour of the specular highlight")> _
      <RefreshProperties(RefreshProperties.All)> _
      Property Specular As Color
        Get
          Return Drawing.Color.FromArgb(m_owner.m_specular.Red, m_owner.m_specular.Green, m_owner.m_specular.Blue)
        End Get
        Set(ByVal value As Color)
          m_owner.m_specular.SetRGB(value.R, value.G, value.B)
          m_owner.RDK_ID = System.Guid.Empty
        End Set
      End Property

      <Category("Channels")> _
      <Description("Colour of the ambient channel")> _
      <RefreshProperties(RefreshProperties.All)> _
      Property Ambient As Color
        Get
          Return Drawing.Color.FromArgb(m_owner.m_ambient.Red, m_owner.m_ambient.Green, m_owner.m_ambient.Blue)
        End Get
        Set(ByVal value As Color)
          m_owner.m_ambient.SetRGB(value.R, value.G, value.B)
          m_owner.RDK_ID = System.Guid.Empty
        End Set
      End Property

      <Category("Channels")> _
      <Description("Colour of the emission channel")> _
      <RefreshProperties(RefreshProperties.All)> _
      Property Emission As Color
        Get
          Return Drawing.Color.FromArgb(m_owner.m_emission.Red, m_owner.m_emission.Green, m_owner.m_emission.Blue)
        End Get
        Set(ByVal value As Color)
          m_owner.m_emission.SetRGB(value.R, value.G, value.B)
          m_owner.RDK_ID = System.Guid.Empty
        End Set
      End Property

      <Category("Channels")> _
      <Description("Colour of the transparency filter")> _
      <RefreshProperties(RefreshProperties.All)> _
      Property Transparent As Color
        Get
          Return Drawing.Color.FromArgb(m_owner.m_transparent.Red, m_owner.m_transparent.Green, m_owner.m_transparent.Blue)
        End Get
        Set(ByVal value As Color)
          m_owner.m_transparent.SetRGB(value.R, value.G, value.B)
          m_owner.RDK_ID = System.Guid.Empty
        End Set
      End Property

      <Category("Channels")> _
      <Description("Colour of the reflection filter")> _
      <RefreshProperties(RefreshProperties.All)> _
      Property Reflection As Color
        Get
          Return Drawing.Color.FromArgb(m_owner.m_reflection.Red, m_owner.m_reflection.Green, m_owner.m_reflection.Blue)
        End Get
        Set(ByVal value As Color)
          m_owner.m_reflection.SetRGB(value.R, value.G, value.B)
          m_owner.RDK_ID = System.Guid.Empty
        End Set
      End Property

      <Category("Properties")> _
      <Description("Reflection strength ({0.0 = none}, {1.0 = full}")> _
      <RefreshProperties(RefreshProperties.All)> _
      Property Reflectivity As Double
        Get
          Return m_owner.m_reflectivity
        End Get
        Set(ByVal value As Double)
          ' Clamps to [0, 1] with Min then Max: 1.4 becomes 1.0 and -0.2 becomes 0.0.
          value = System.Math.Min(value, 1.0)
          value = System.Math.Max(value, 0.0)
          m_owner.m_reflectivity = value
          m_owner.RDK_ID = System.Guid.Empty
        End Set
      End Property

      <Category("Properties")> _
      <Description("Amount of transparency ({0.0 = opaque} to {1.0 = transparent})")> _
      <RefreshProperties(RefreshProperties.All)> _
      Property Transparency As Double
        Get
          Return m_owner.m_transparency
        End Get
        Set(ByVal value As Double)
          ' The same [0, 1] clamp as Reflectivity before storing.
          value = System.Math.Min(value, 1.0)
          value = System.Math.Max(value, 0.0)
          m_owner.m_transparency = value
          m_owner.RDK_ID = System.Guid.Empty
        End Set
      End Property

      <Category("Properties")> _
      <Description("Shinyness of the material")> _
      <RefreshProperties(RefreshProperties.All)> _
      Property Shine As Double
        Get
          ' Shown as a fraction of OnMaterial.MaxShine, so the colour constructor's shine appears
          ' here as 0.1.
          Return m_owner.m_shine / OnMaterial.MaxShine()
        End Get
        Set(ByVal value As Double)
          value = System.Math.Min(value, 1.0)
          value = System.Math.Max(value, 0.0)
          ' Converts back to the native scale. Example: 0.5 stores half of MaxShine, after
          ' clamping to [0, 1].
          m_owner.m_shine = value * OnMaterial.MaxShine()
          m_owner.RDK_ID = System.Guid.Empty
        End Set
      End Property

      <Category("Properties")> _
      <Description("Index of refraction")> _
      <RefreshProperties(RefreshProperties.All)> _
      Property IOR As Double
        Get
          Return m_owner.m_index_of_refraction
        End Get
        Set(ByVal value As Double)
          ' Only a lower bound is applied; any non-negative index is stored as given.
          value = System.Math.Max(value, 0.0)
          m_owner.m_index_of_refraction = value
          m_owner.RDK_ID = System.Guid.Empty
        End Set
      End Property

      <Category("Properties")> _
      <Description("Index of refraction")> _
      <RefreshProperties(RefreshProperties.All)> _
      Property Name As String
        Get
          Return m_owner.m_material_name
        End Get
        Set(ByVal value As String)
          m_owner.m_material_name = value
          m_owner.RDK_ID = System.Guid.Empty
        End Set
      End Property

      <Category("Properties")> _
      <DisplayName("RDK Reference")> _
      <Description("True if the shader is an RDK Reference")> _
      Public ReadOnly Property IsRDKMaterial() As Boolean
        Get
          ' Uses the same test as IsReferencedShader, so it turns False after any edit made
          ' through this proxy.
          Return (m_owner.RDK_ID <> System.Guid.Empty)
        End Get
      End Property


    End Class

  End Class

End Namespace
