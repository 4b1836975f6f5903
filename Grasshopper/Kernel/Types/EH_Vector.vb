' Wraps an OpenNURBS 3D vector as a Grasshopper data item. It adds Set overloads that ignore
' Nothing, a NaN-based validity check, casting, and two serialization paths: the archive
' writer/reader and GH_IO. The nested proxy shows the components and the length in a property grid
' and parses typed text through the expression evaluator. Every proxy change writes straight into
' the owning vector.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports RMA.OpenNURBS
Imports Grasshopper.Kernel.Expressions
Imports Grasshopper.Kernel.Types

Namespace Kernel.Types

  ''' <summary>
  ''' Represents a 3d arrow.
  ''' </summary>
  Public Class EH_Vector
    Inherits RMA.OpenNURBS.On3dVector
    Implements IEH_Goo

#Region "constructors"

    Public Sub New()
      MyBase.New()
    End Sub
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
      MyBase.New(x, y, z)
    End Sub
    ''' <summary>
    ''' Goes through the IOn3dVector Set overload, so a Nothing argument leaves the
    ''' default-constructed components.
    ''' </summary>
    Public Sub New(ByVal nVector As IOn3dVector)
      Me.Set(nVector)
    End Sub
    ''' <summary>
    ''' A Nothing source is ignored rather than zeroing the vector; point and single-precision
    ''' sources are copied component by component.
    ''' </summary>
    Public Overloads Sub [Set](ByVal iOther As IOn3dPoint)
      If (iOther Is Nothing) Then Exit Sub
      MyBase.Set(iOther.x, iOther.y, iOther.z)
    End Sub
    Public Overloads Sub [Set](ByVal iOther As IOn3fPoint)
      If (iOther Is Nothing) Then Exit Sub
      MyBase.Set(iOther.x, iOther.y, iOther.z)
    End Sub
    Public Overloads Sub [Set](ByVal iOther As IOn3dVector)
      If (iOther Is Nothing) Then Exit Sub
      MyBase.Set(iOther.x, iOther.y, iOther.z)
    End Sub
    Public Overloads Sub [Set](ByVal iOther As IOn3fVector)
      If (iOther Is Nothing) Then Exit Sub
      MyBase.Set(iOther.x, iOther.y, iOther.z)
    End Sub

#End Region

#Region "interfaces"

    Public Function Duplicate() As IEH_Goo Implements IEH_Goo.Duplicate
      Return DuplicateVector()
    End Function
    Public Function DuplicateVector() As EH_Vector
      Return New EH_Vector(Me)
    End Function
    Public Function EmitProxy() As IEH_GooProxy Implements IEH_Goo.EmitProxy
      Return New EH_VectorProxy(Me)
    End Function

#End Region

#Region "properties"

    ''' <summary>
    ''' Only NaN components make the vector invalid; infinite components and the zero vector still
    ''' pass.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean Implements IEH_Goo.IsValid
      Get
        If Double.IsNaN(Me.x) Then Return False
        If Double.IsNaN(Me.y) Then Return False
        If Double.IsNaN(Me.z) Then Return False
        Return True
      End Get
    End Property
    Public ReadOnly Property TypeDescription() As String Implements IEH_Goo.TypeDescription
      Get
        Return "3D vector construct"
      End Get
    End Property
    Public ReadOnly Property TypeName() As String Implements IEH_Goo.TypeName
      Get
        Return "Vector"
      End Get
    End Property
    Public Overrides Function ToString() As String
      Return EH_DataConverter.FormatVector(Me)
    End Function

#End Region

#Region "casting"

    Public Function CastFrom(ByVal source As Object) As Boolean Implements IEH_Goo.CastFrom
      Return EH_DataConverter.ToVector(source, Me)
    End Function
    ''' <summary>
    ''' Succeeds only when T can accept the type held in EH_TypeLib.t_on_vector and the vector is
    ''' valid. The target receives a new On3dVector copy, never this instance, and it is routed
    ''' through Object so it can be assigned to the generic T.
    ''' </summary>
    Public Function CastTo(Of T)(<Out()> ByRef target As T) As Boolean Implements IEH_Goo.CastTo
      If GetType(T).IsAssignableFrom(EH_TypeLib.t_on_vector) Then
        If (Me.IsValid = False) Then Return False

        Dim v1 As New On3dVector(Me)
        Dim v2 As Object = v1

        target = v2
        Return True
      End If
      Return False
    End Function
    ''' <summary>
    ''' Writes a leading True flag before the vector, and Read_WRM must consume that flag before the
    ''' vector.
    ''' </summary>
    Public Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean Implements IEH_Goo.Write_WRM
      iWriter.WriteBoolean(True)
      iWriter.WriteOn3dVector(Me)
      Return True
    End Function
    Public Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean Implements IEH_Goo.Read_WRM
      ' The flag is read only when the archive version compares as IAmNewer against 0, 3, 54;
      ' older archives hold the vector alone.
      If (iReader.Archive.Version.CompareTo(0, 3, 54) = Plugin.EH_VersionComparison.IAmNewer) Then iReader.ReadBoolean()
      Me.Set(iReader.ReadOn3dVector)
      Return True
    End Function
    Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements IEH_Goo.Write
      ' The three components are stored under "vector" as a GH_Point3D, and Read unpacks the same
      ' key.
      writer.SetPoint3D("vector", New GH_IO.Types.GH_Point3D(Me.x, Me.y, Me.z))
      Return True
    End Function
    Public Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean Implements IEH_Goo.Read
      Dim point = reader.GetPoint3D("vector")
      Me.Set(point.x, point.y, point.z)
      Return True
    End Function

#End Region

#Region "proxy"

    Public Class EH_VectorProxy
      Inherits EH_GooProxy(Of EH_Vector)

      Public Sub New(ByVal nOwner As EH_Vector)
        MyBase.New(nOwner)
      End Sub

      Public Overrides ReadOnly Property IsParsable As Boolean
        Get
          Return True
        End Get
      End Property
      ''' <summary>
      ''' The text is rewritten to evaluator syntax and evaluated, and only a Point-typed result is
      ''' applied. Any other result, and any exception, returns False and leaves the vector
      ''' unchanged.
      ''' </summary>
      Public Overrides Function FromString(ByVal [in] As String) As Boolean
        Try
          [in] = EH_ExpressionSyntaxWriter.RewriteForEvaluator([in])
          Dim solver As New EH_ExpressionParser
          Dim var As IEH_ParserVariant = solver.Evaluate([in])

          If (var.VariantType = EH_VariantType.Point) Then
            Dim p As VAR_Point = var
            m_owner.Set(p.X, p.Y, p.Z)
            Return True
          End If

          Return False

        Catch e As EH_SolverException
          Return False
        Catch e As EH_SyntaxException
          Return False
        Catch e As Exception
          Return False
        End Try
      End Function
      Public Overrides Function ToString() As String
        Return String.Format("{{{0}, {1}, {2}}}", m_owner.x, m_owner.y, m_owner.z)
      End Function

      <Description("X-component")> _
      <RefreshProperties(RefreshProperties.All)> _
      <Category("Geometry")> _
      Public Property X() As Double
        Get
          ' Rounding to 12 decimals hides floating-point noise in the grid: 0.1 + 0.2 displays as
          ' 0.3.
          Return Math.Round(m_owner.x, 12)
        End Get
        Set(ByVal value As Double)
          m_owner.Set(value, m_owner.y, m_owner.z)
          Me.m_userstring = Nothing
        End Set
      End Property
      <Description("Y-component")> _
      <RefreshProperties(RefreshProperties.All)> _
      <Category("Geometry")> _
      Public Property Y() As Double
        Get
          Return Math.Round(m_owner.y, 12)
        End Get
        Set(ByVal value As Double)
          m_owner.Set(m_owner.x, value, m_owner.z)
          Me.m_userstring = Nothing
        End Set
      End Property
      <Description("Z-component")> _
      <RefreshProperties(RefreshProperties.All)> _
      <Category("Geometry")> _
      Public Property Z() As Double
        Get
          Return Math.Round(m_owner.z, 12)
        End Get
        Set(ByVal value As Double)
          m_owner.Set(m_owner.x, m_owner.y, value)
          Me.m_userstring = Nothing
        End Set
      End Property
      <Description("Length of vector")> _
      <RefreshProperties(RefreshProperties.All)> _
      <Category("Properties")> _
      Public Property Length() As Double
        Get
          ' The getter uses the same 12-decimal rounding as the components; the stored vector
          ' keeps full precision.
          Return Math.Round(m_owner.Length(), 12)
        End Get
        Set(ByVal value As Double)
          ' Unitize normalises in place and returns False for a zero vector, which then gets the
          ' new length along +Z. Otherwise the unit vector is scaled. Examples: (3, 0, 4) set to
          ' 10 becomes (6, 0, 8), and (0, 0, 0) set to 2 becomes (0, 0, 2).
          If (m_owner.Unitize = False) Then
            m_owner.Set(0, 0, value)
          Else
            m_owner.Set(CType(m_owner, On3dVector) * value)
          End If
          Me.m_userstring = Nothing
        End Set
      End Property

    End Class

#End Region

  End Class

End Namespace
