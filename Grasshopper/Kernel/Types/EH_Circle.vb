' EH_Circle extends the OpenNURBS circle with the same goo interfaces as the arc type, so circles
' can be duplicated, cast, transformed, baked and serialized. All assignment goes through the
' [Set] overloads, which return without changing anything on Nothing or NaN input. The point and
' plane overloads first build an OnCircle and then copy it through the IOnCircle overload. The
' nested proxy lets a property grid edit the centre, normal, radius, circumference and area, and
' each of these ends up changing the owner's plane or radius.
Imports System.ComponentModel
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports Grasshopper.Kernel.Utility

Namespace Kernel.Types
  Public Class EH_Circle
    Inherits OnCircle
    Implements IEH_GeometricGoo

#Region "Custom proxy class"
    ''' <summary>
    ''' Property-grid view of a circle; all reads and writes go to the EH_Circle handed to the base
    ''' constructor.
    ''' </summary>
    Public Class EH_CircleProxy
      Inherits EH_GooProxy(Of EH_Circle)
      Public Sub New(ByVal nOwner As EH_Circle)
        MyBase.New(nOwner)
      End Sub
#Region "Properties"
      <Category("Geometry"), Description("Circle base plane origin")> _
      <RefreshProperties(ComponentModel.RefreshProperties.All)> _
      Public ReadOnly Property Center() As EH_On3dPoint_Wrapper
        Get
          Dim _plane As OnPlane = m_owner.plane
          Dim _origin As On3dPoint = _plane.origin
          ' The wrapper gets CenterChanged as its callback, which recomputes the plane equation
          ' after the origin is edited.
          Dim _Wrapper As New EH_On3dPoint_Wrapper(_origin, AddressOf CenterChanged)
          _plane.origin = _origin
          Return _Wrapper
        End Get
      End Property
      Protected Sub CenterChanged(ByVal sender As EH_WrapperBase)
        m_owner.plane.UpdateEquation()
      End Sub

      <Category("Geometry"), Description("Circle base plane normal")> _
      <RefreshProperties(ComponentModel.RefreshProperties.All)> _
      Public ReadOnly Property Normal() As EH_On3dVector_Wrapper
        Get
          Dim _plane As OnPlane = m_owner.plane
          Dim _Vector As On3dVector = _plane.zaxis
          Dim _Wrapper As New EH_On3dVector_Wrapper(_Vector, AddressOf NormalChanged)
          _plane.zaxis = _Vector
          Return _Wrapper
        End Get
      End Property
      Protected Sub NormalChanged(ByVal sender As EH_WrapperBase)
        Dim _Wrapper As EH_On3dVector_Wrapper = CType(sender, EH_On3dVector_Wrapper)
        ' The edited vector goes to EH_OnPlaneModifier.Set_Z, which applies it as the z-axis of
        ' the owner's plane.
        EH_OnPlaneModifier.Set_Z(m_owner.plane, _Wrapper.InternalVector)
      End Sub

      ''' <summary>
      ''' Radius, circumference and area sit under "Properties", apart from the plane-related
      ''' entries under "Geometry".
      ''' </summary>
      <Category("Properties"), Description("Radius of circle")> _
      <RefreshProperties(ComponentModel.RefreshProperties.All)> _
      Public Property Radius() As Double
        Get
          Return m_owner.radius
        End Get
        Set(ByVal value As Double)
          m_owner.radius = value
        End Set
      End Property

      <Category("Properties"), Description("Circumference of circle")> _
      <RefreshProperties(ComponentModel.RefreshProperties.All)> _
      Public Property Circumference() As Double
        Get
          Return m_owner.Circumference
        End Get
        Set(ByVal value As Double)
          ' Negative values become 0 before conversion. Radius is circumference over 2π, so 10
          ' gives a radius of about 1.5915.
          value = Math.Max(value, 0)
          m_owner.radius = value / (2 * System.Math.PI)
        End Set
      End Property

      <Category("Properties"), Description("Area of circle region")> _
      <RefreshProperties(ComponentModel.RefreshProperties.All)> _
      Public Property Area() As Double
        Get
          Return Math.PI * Math.Pow(m_owner.radius, 2)
        End Get
        Set(ByVal value As Double)
          ' Radius is the square root of area over π, with negative areas treated as 0; for
          ' example, an area of 12.566 gives a radius of about 2.
          value = Math.Max(value / Math.PI, 0)
          value = Math.Sqrt(value)
          m_owner.radius = value
        End Set
      End Property
#End Region

    End Class
#End Region

    Public Sub New()
      MyBase.New()
    End Sub
    Public Sub New(ByVal nCircle As IOnCircle)
      [Set](nCircle)
    End Sub
    ''' <summary>
    ''' If [Set] rejects its input, the circle keeps the state left by the parameterless OnCircle
    ''' constructor.
    ''' </summary>
    Public Sub New(ByVal nA As IOn3dPoint, ByVal nB As IOn3dPoint, ByVal nC As IOn3dPoint)
      [Set](nA, nB, nC)
    End Sub
    Public Sub New(ByVal nPlane As IOnPlane, ByVal nR As Double)
      [Set](nPlane, nR)
    End Sub
    Public Overloads Sub [Set](ByVal iOther As IOnCircle)
      If iOther Is Nothing Then Return
      ' A new OnPlane is built from the source, so this circle does not hold the source's plane
      ' object.
      plane = New OnPlane(iOther.plane)
      radius = iOther.radius
    End Sub
    Public Overloads Sub [Set](ByVal iA As IOn3dPoint, ByVal iB As IOn3dPoint, ByVal iC As IOn3dPoint)
      If iA Is Nothing Then Return
      If iB Is Nothing Then Return
      If iC Is Nothing Then Return
      ' OnCircle works out the circle through the three points, and the IOnCircle overload then
      ' copies it.
      [Set](New OnCircle(iA, iB, iC))
    End Sub
    Public Overloads Sub [Set](ByVal iPlane As IOnPlane, ByVal iRadius As Double)
      If iPlane Is Nothing Then Return
      If Double.IsNaN(iRadius) Then Return
      ' Goes through an OnCircle constructor and then copies it, so plane and radius are assigned
      ' in one place.
      [Set](New OnCircle(iPlane, iRadius))
    End Sub

    ''' <summary>
    ''' All three duplicate methods return a new EH_Circle built through the IOnCircle constructor.
    ''' </summary>
    Public Function Duplicate() As IEH_Goo Implements IEH_Goo.Duplicate
      Return DuplicateCircle()
    End Function
    Public Function DuplicateGeometry() As IEH_GeometricGoo Implements IEH_GeometricGoo.DuplicateGeometry
      Return DuplicateCircle()
    End Function
    Public Function DuplicateCircle() As EH_Circle
      Return New EH_Circle(Me)
    End Function
    Public Function EmitProxy() As IEH_GooProxy Implements IEH_Goo.EmitProxy
      Return New EH_CircleProxy(Me)
    End Function

    Public ReadOnly Property IsValid() As Boolean Implements IEH_Goo.IsValid
      Get
        Return MyBase.IsValid
      End Get
    End Property
    Public Overrides Function ToString() As String
      Return EH_DataConverter.FormatCircle(Me)
    End Function
    Public ReadOnly Property TypeDescription() As String Implements IEH_Goo.TypeDescription
      Get
        Return "3D circle"
      End Get
    End Property
    Public ReadOnly Property TypeName() As String Implements IEH_Goo.TypeName
      Get
        Return "Circle"
      End Get
    End Property
    ''' <summary>
    ''' Nothing is cached, so this does nothing; Transform and Translate call it for the interface
    ''' contract.
    ''' </summary>
    Public Sub ClearCaches() Implements IEH_GeometricGoo.ClearCaches
    End Sub
    Public ReadOnly Property IsGeometryLoaded() As Boolean Implements IEH_GeometricGoo.IsGeometryLoaded
      Get
        Return True
      End Get
    End Property
    Public Function LoadGeometry() As Boolean Implements IEH_GeometricGoo.LoadGeometry
      Return True
    End Function
    Public ReadOnly Property IsReferencedGeometry() As Boolean Implements IEH_GeometricGoo.IsReferencedGeometry
      Get
        Return False
      End Get
    End Property
    Public Property ReferenceID() As Guid Implements IEH_GeometricGoo.ReferenceID
      Get
        ' Circles are never referenced geometry, so the ID is always empty and the setter discards
        ' its value.
        Return Guid.Empty
      End Get
      Set(ByVal value As Guid)
      End Set
    End Property
    Public Function AddToDocument(ByVal iDoc As MRhinoDoc, Optional ByVal obj_att As IRhinoObjectAttributes = Nothing) As IRhinoObject Implements IEH_GeometricGoo.AddToDocument
      ' A zero-radius circle is not baked; without attributes, the default bake attributes are
      ' used.
      If radius = 0 Then Return Nothing
      If obj_att Is Nothing Then obj_att = EH_ActiveObject.BakeGeometryDefaultAttributes
      Return iDoc.AddCurveObject(Me, obj_att)
    End Function
    Public Function CalculateBoundingBox() As OnBoundingBox Implements IEH_GeometricGoo.CalculateBoundingBox
      Dim _BBox As New OnBoundingBox
      GetTightBoundingBox(_BBox)
      Return _BBox
    End Function
    Public ReadOnly Property Boundingbox() As OnBoundingBox Implements IEH_GeometricGoo.Boundingbox
      Get
        Return CalculateBoundingBox()
      End Get
    End Property
    Public Function Transform(ByVal xForm As IOnXform) As IEH_GeometricGoo Implements IEH_GeometricGoo.Transform
      ' A non-similarity transform would not keep the curve a circle. The result is returned as a
      ' new NURBS-based EH_Curve, and this circle is left unchanged.
      If xForm.IsSimilarity = False Then
        Dim _Nurb As New OnNurbsCurve
        GetNurbForm(_Nurb)
        _Nurb.Transform(xForm)
        Return New EH_Curve(_Nurb)
      End If
      ' A similarity changes the circle in place, and Nothing is returned to signal that.
      MyBase.Transform(xForm)
      ClearCaches()
      Return Nothing
    End Function
    Public Function Morph(ByVal xMorph As IOnSpaceMorph) As IEH_GeometricGoo Implements IEH_GeometricGoo.Morph
      ' Always works on a NURBS copy; Nothing is returned if the morph fails, and this circle is
      ' never changed.
      Dim _Nurb As New OnNurbsCurve()
      GetNurbForm(_Nurb)
      If _Nurb.Morph(xMorph) Then
        Return New EH_Curve(_Nurb)
      Else
        Return Nothing
      End If
    End Function
    Public Overloads Sub Translate(ByVal vMove As IOn3dVector) Implements IEH_GeometricGoo.Translate
      MyBase.Translate(vMove)
      ClearCaches()
    End Sub
    Public Function CastFrom(ByVal source As Object) As Boolean Implements IEH_Goo.CastFrom
      Return EH_DataConverter.ToCircle(source, Me)
    End Function
    Public Function CastTo(Of T)(ByRef target As T) As Boolean Implements IEH_Goo.CastTo
      ' Succeeds only when T can hold an OnCircle; target then gets a new OnCircle copy, cast
      ' through Object because T is generic.
      If GetType(T).IsAssignableFrom(EH_TypeLib.t_on_circle) Then
        If LoadGeometry() = False Then Return False
        Dim _Dummy As New OnCircle(Me)
        target = CType(CType(_Dummy, Object), T)
        Return True
      End If
      Return False
    End Function

#Region "Reading and writing"
    Public Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean Implements IEH_WRM.Write_WRM
      iWriter.WriteOnCircle(Me)
      Return True
    End Function
    Public Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean Implements IEH_WRM.Read_WRM
      [Set](iReader.ReadOnCircle)
      Return True
    End Function
    Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements GH_IO.Serialization.IGH_Writer.Write
      ' Only the plane, as origin, x-axis and y-axis, and the radius are written; a circle has no
      ' angle interval.
      writer.SetPlane("Plane", New GH_IO.Types.GH_Plane( _
       plane.origin.x, _
       plane.origin.y, _
       plane.origin.z, _
       plane.xaxis.x, _
       plane.xaxis.y, _
       plane.xaxis.z, _
       plane.yaxis.x, _
       plane.yaxis.y, _
       plane.yaxis.z _
      ))
      writer.SetDouble("Radius", radius)
      Return True
    End Function
    Public Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean Implements GH_IO.Serialization.IGH_Reader.Read
      Dim _plane As GH_IO.Types.GH_Plane = reader.GetPlane("Plane")
      ' Rebuilds the plane from the stored origin and axes, then goes through [Set] so the Nothing
      ' and NaN checks apply.
      [Set]( _
       New OnPlane( _
       New On3dPoint(_plane.Origin.x, _plane.Origin.y, _plane.Origin.z), _
       New On3dVector(_plane.XAxis.x, _plane.XAxis.y, _plane.XAxis.z), _
       New On3dVector(_plane.YAxis.x, _plane.YAxis.y, _plane.YAxis.z) _
      ), reader.GetDouble("Radius") _
      )
      Return True
    End Function
#End Region

  End Class
End Namespace
