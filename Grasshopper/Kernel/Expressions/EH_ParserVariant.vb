' Defines the value kinds the expression parser works with besides plain numbers: an empty value,
' a point and a plane. Each implements IEH_ParserVariant, reporting a VariantType tag, a false
' IsNumeric flag and conversions to double, string, a geometry object and goo. VariantToDouble
' throws for all three, so a caller must check IsNumeric or VariantType before asking for a
' number. The point also implements IEH_Goo itself, with casting and two serialization paths,
' while the plane takes its goo behaviour from EH_Plane.
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

Namespace Kernel.Expressions

#Region "Empty"
  ''' <summary>
  ''' Empty result. It converts to an empty string, and to Nothing as an object or goo, but refuses
  ''' conversion to Double.
  ''' </summary>
  Public Class VAR_Null
    Implements IEH_ParserVariant

    Public Function DuplicateVariant() As IEH_ParserVariant Implements IEH_ParserVariant.DuplicateVariant
      Return New VAR_Null()
    End Function
    Public ReadOnly Property VariantType() As EH_VariantType Implements IEH_ParserVariant.VariantType
      Get
        Return EH_VariantType.Null
      End Get
    End Property
    Public ReadOnly Property IsNumeric() As Boolean Implements IEH_ParserVariant.IsNumeric
      Get
        Return False
      End Get
    End Property

    Public Function VariantToDouble() As Double Implements IEH_ParserVariant.VariantToDouble
      Throw New Exception("Null cannot be cast to Double")
    End Function
    Public Function VariantToString() As String Implements IEH_ParserVariant.VariantToString
      Return ""
    End Function
    Public Function VariantToObject() As Object Implements IEH_ParserVariant.VariantToObject
      Return Nothing
    End Function
    Public Function VariantToGoo() As IEH_Goo Implements IEH_ParserVariant.VariantToGoo
      Return Nothing
    End Function
  End Class
#End Region

#Region "Point"
  Public Class VAR_Point
    Implements IEH_Goo, IEH_ParserVariant

#Region "Members"
    Protected m_X As Double
    Protected m_Y As Double
    Protected m_Z As Double
#End Region

#Region "Constructors"
    Public Sub New(ByVal nX As Double, ByVal nY As Double, ByVal nZ As Double)
      m_X = nX
      m_Y = nY
      m_Z = nZ
    End Sub
    ''' <summary>
    ''' A Nothing source leaves all three coordinates at their default of zero, which gives the
    ''' origin.
    ''' </summary>
    Public Sub New(ByVal nP As IOn3dPoint)
      If Not nP Is Nothing Then
        m_X = nP.x
        m_Y = nP.y
        m_Z = nP.z
      End If
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Returns a separate instance, so changing the copy's X, Y or Z leaves this one unchanged.
    ''' </summary>
    Public Function DuplicateVariantPoint() As VAR_Point
      Return New VAR_Point(m_X, m_Y, m_Z)
    End Function
    Public Function DuplicateVariant() As IEH_ParserVariant Implements IEH_ParserVariant.DuplicateVariant
      Return DuplicateVariantPoint()
    End Function
    Public Function Duplicate() As IEH_Goo Implements IEH_Goo.Duplicate
      Return DuplicateVariantPoint()
    End Function
    Public Function EmitProxy() As IEH_GooProxy Implements IEH_Goo.EmitProxy
      Return Nothing
    End Function
#End Region

#Region "Properties"
    Public ReadOnly Property VariantType() As EH_VariantType Implements IEH_ParserVariant.VariantType
      Get
        Return EH_VariantType.Point
      End Get
    End Property
    Public ReadOnly Property IsNumeric() As Boolean Implements IEH_ParserVariant.IsNumeric
      Get
        Return False
      End Get
    End Property
    Public Property X() As Double
      Get
        Return m_X
      End Get
      Set(ByVal value As Double)
        m_X = value
      End Set
    End Property
    Public Property Y() As Double
      Get
        Return m_Y
      End Get
      Set(ByVal value As Double)
        m_Y = value
      End Set
    End Property
    Public Property Z() As Double
      Get
        Return m_Z
      End Get
      Set(ByVal value As Double)
        m_Z = value
      End Set
    End Property
#End Region

#Region "Standard methods"
    Public ReadOnly Property IsValid() As Boolean Implements IEH_Goo.IsValid
      Get
        Return True
      End Get
    End Property
    Public ReadOnly Property TypeDescription() As String Implements IEH_Goo.TypeDescription
      Get
        Return "Point data used in expressions"
      End Get
    End Property
    Public ReadOnly Property TypeName() As String Implements IEH_Goo.TypeName
      Get
        Return "Point"
      End Get
    End Property
    Public Overloads Overrides Function ToString() As String
      ' Uses default number formatting for display, while VariantToString uses round-trip
      ' formatting instead.
      Return String.Format("{{{0}, {1}, {2}}}", X, Y, Z)
    End Function
#End Region

#Region "I/O methods"
    ''' <summary>
    ''' Reads X, Y and Z in the same order that Write_WRM writes them. The two must stay in step or
    ''' the coordinates get swapped.
    ''' </summary>
    Public Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean Implements IEH_Goo.Read_WRM
      m_X = iReader.ReadDouble()
      m_Y = iReader.ReadDouble()
      m_Z = iReader.ReadDouble()
      Return True
    End Function
    Public Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean Implements IEH_Goo.Write_WRM
      iWriter.WriteDouble(m_X)
      iWriter.WriteDouble(m_Y)
      iWriter.WriteDouble(m_Z)
      Return True
    End Function
    ''' <summary>
    ''' Stores the values under the keys "X", "Y" and "Z", and Read must use the same keys.
    ''' </summary>
    Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements GH_IO.Serialization.GH_ISerializable.Write
      writer.SetDouble("X", m_X)
      writer.SetDouble("Y", m_Y)
      writer.SetDouble("Z", m_Z)
      Return True
    End Function
    Public Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean Implements GH_IO.Serialization.GH_ISerializable.Read
      m_X = reader.GetDouble("X")
      m_Y = reader.GetDouble("Y")
      m_Z = reader.GetDouble("Z")
      Return True
    End Function
#End Region

#Region "Casting methods"
    ''' <summary>
    ''' When the conversion fails, returns False and leaves the current coordinates untouched.
    ''' </summary>
    Public Function CastFrom(ByVal source As Object) As Boolean Implements Types.IEH_Goo.CastFrom
      Dim pts As On3dPoint = EH_DataConverter.ToOn3dPoint(source)
      If pts Is Nothing Then Return False

      m_X = pts.x : m_Y = pts.y : m_Z = pts.z
      Return True
    End Function
    ''' <summary>
    ''' Fills an existing target in place or creates a new one. EH_Point is tried first, so a T that
    ''' accepts both types, such as Object, receives an EH_Point. Any other T returns False and
    ''' leaves target as it was.
    ''' </summary>
    Public Function CastTo(Of T)(ByRef target As T) As Boolean Implements Types.IEH_Goo.CastTo
      If GetType(T).IsAssignableFrom(GetType(EH_Point)) Then
        ' There is no instance to update, so one is built and boxed through Object to convert it
        ' to T.
        If target Is Nothing Then
          Dim tmp As New EH_Point : tmp.SetPoint(X, Y, Z)
          target = DirectCast(CObj(tmp), T)
          Return True
        Else
          DirectCast(CObj(target), EH_Point).SetPoint(X, Y, Z)
          Return True
        End If
      End If
      If GetType(T).IsAssignableFrom(GetType(On3dPoint)) Then
        If target Is Nothing Then
          Dim tmp As New On3dPoint(X, Y, Z)
          target = DirectCast(CObj(tmp), T)
          Return True
        Else
          DirectCast(CObj(target), On3dPoint).Set(X, Y, Z)
          Return True
        End If
      End If

      Return False
    End Function
    Public Function VariantToDouble() As Double Implements IEH_ParserVariant.VariantToDouble
      Throw New Exception("Point cannot be cast to Double")
    End Function
    Public Function VariantToString() As String Implements IEH_ParserVariant.VariantToString
      ' The R format keeps every digit a Double needs to round-trip, so the point (1, 2.5, 0)
      ' becomes "{1, 2.5, 0}".
      Return "{" & String.Format("{0:R}, {1:R}, {2:R}", m_X, m_Y, m_Z) & "}"
    End Function
    Public Function VariantToObject() As Object Implements IEH_ParserVariant.VariantToObject
      ' Each call returns a new On3dPoint, not a live view of this variant.
      Return New On3dPoint(m_X, m_Y, m_Z)
    End Function
    Public Function VariantToGoo() As IEH_Goo Implements IEH_ParserVariant.VariantToGoo
      ' Converts to a separate EH_Point goo rather than returning this variant.
      Dim pt As New EH_Point
      pt.SetPoint(m_X, m_Y, m_Z)
      Return pt
    End Function
#End Region

  End Class
#End Region

#Region "Plane"
  ''' <summary>
  ''' Plane variant that reuses EH_Plane for storage and goo behaviour and adds only the
  ''' IEH_ParserVariant members.
  ''' </summary>
  Public Class VAR_Plane
    Inherits EH_Plane
    Implements IEH_ParserVariant

#Region "Constructors"
    Public Sub New(ByVal nP As IOnPlane)
      MyBase.new(nP)
    End Sub
#End Region

#Region "Methods"
    Public Function DuplicateVariant() As IEH_ParserVariant Implements IEH_ParserVariant.DuplicateVariant
      ' Me serves as the IOnPlane source, so the copy is built from this plane's current frame.
      Return New VAR_Plane(Me)
    End Function
#End Region

#Region "Properties"
    Public ReadOnly Property VariantType() As EH_VariantType Implements IEH_ParserVariant.VariantType
      Get
        Return EH_VariantType.Plane
      End Get
    End Property
    ''' <summary>
    ''' Shadows the inherited IsNumeric so that the parser interface gets its own False value.
    ''' </summary>
    Public Shadows ReadOnly Property IsNumeric() As Boolean Implements IEH_ParserVariant.IsNumeric
      Get
        Return False
      End Get
    End Property
#End Region

#Region "Casting methods"
    Public Function VariantToDouble() As Double Implements IEH_ParserVariant.VariantToDouble
      Throw New Exception("Plane cannot be cast to Double")
    End Function
    ''' <summary>
    ''' Writes the origin, x axis, y axis and z axis as brace groups joined by semicolons, each in
    ''' round-trip format. A world XY plane at the origin gives "{0, 0, 0};{1, 0, 0};{0, 1, 0};{0,
    ''' 0, 1}".
    ''' </summary>
    Public Function VariantToString() As String Implements IEH_ParserVariant.VariantToString
      Dim OriginText As String = "{" & String.Format("{0:R}, {1:R}, {2:R}", origin.x, origin.y, origin.z) & "}"
      Dim X As String = "{" & String.Format("{0:R}, {1:R}, {2:R}", xaxis.x, xaxis.y, xaxis.z) & "}"
      Dim Y As String = "{" & String.Format("{0:R}, {1:R}, {2:R}", yaxis.x, yaxis.y, yaxis.z) & "}"
      Dim Z As String = "{" & String.Format("{0:R}, {1:R}, {2:R}", zaxis.x, zaxis.y, zaxis.z) & "}"
      Return String.Format("{0};{1};{2};{3}", OriginText, X, Y, Z)
    End Function
    Public Function VariantToObject() As Object Implements IEH_ParserVariant.VariantToObject
      ' Returns a new OnPlane copy, detached from this variant.
      Return New OnPlane(Me)
    End Function
    Public Function VariantToGoo() As IEH_Goo Implements IEH_ParserVariant.VariantToGoo
      ' Returns a plain EH_Plane, not a VAR_Plane.
      Return New Types.EH_Plane(Me)
    End Function
#End Region

  End Class
#End Region

End Namespace
