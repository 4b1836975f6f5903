' EH_Arc extends the OpenNURBS arc with the goo interfaces, so an arc can be duplicated, cast,
' transformed, baked into a Rhino document and serialized. All assignment of plane, radius and
' angle interval goes through the [Set] overloads, which the constructors, Read and Read_WRM call.
' Each overload returns without changing anything when an argument is Nothing or the radius is
' NaN. The nested proxy shows the owner's plane, radius and angles in a property grid, and its
' wrappers call back into the owner's plane after an edit. Transform and Morph change the arc in
' place when it stays circular; otherwise they return a new NURBS-based curve goo.
Imports System.ComponentModel
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports Grasshopper.Kernel.Utility

Namespace Kernel.Types
  Public Class EH_Arc
    Inherits OnArc
    Implements IEH_GeometricGoo

#Region "Custom proxy class"
    ''' <summary>
    ''' Property-grid view of an arc; every property reads and writes the EH_Arc handed to the base
    ''' constructor, so edits change that arc directly.
    ''' </summary>
    Public Class EH_ArcProxy
      Inherits EH_GooProxy(Of EH_Arc)

      Public Sub New(ByVal nOwner As EH_Arc)
        MyBase.New(nOwner)
      End Sub
#Region "Properties"
      <Category("Geometry"), Description("Arc base plane origin")> _
      <RefreshProperties(ComponentModel.RefreshProperties.All)> _
      Public ReadOnly Property Center() As EH_On3dPoint_Wrapper
        Get
          Dim _plane As OnPlane = m_owner.plane
          Dim _origin As On3dPoint = _plane.origin
          ' The wrapper gets CenterChanged as its callback, which runs after the origin is edited
          ' in the grid.
          Dim _Wrapper As New EH_On3dPoint_Wrapper(_origin, AddressOf CenterChanged)
          _plane.origin = _origin
          Return _Wrapper
        End Get
      End Property
      Protected Sub CenterChanged(ByVal sender As EH_WrapperBase)
        ' The plane's equation is computed from its origin and z-axis, so it is recomputed here to
        ' match the moved origin.
        m_owner.plane.UpdateEquation()
      End Sub

      <Category("Geometry"), Description("Arc base plane normal")> _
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

      <Category("Geometry"), Description("Radius of arc")> _
      <RefreshProperties(ComponentModel.RefreshProperties.All)> _
      Public Property Radius() As Double
        Get
          Return m_owner.radius
        End Get
        Set(ByVal value As Double)
          m_owner.radius = value
        End Set
      End Property


      <Category("Geometry"), Description("length of arc")> _
      <RefreshProperties(ComponentModel.RefreshProperties.All)> _
      Public ReadOnly Property Circumference() As Double
        Get
          ' Length is the length of the arc itself, not of the full circle, so a quarter arc of
          ' radius 1 reports about 1.5708.
          Return m_owner.Length
        End Get
      End Property

      <Category("Geometry"), DisplayName("Start degrees"), Description("Start angle of arc in degrees")> _
      <RefreshProperties(ComponentModel.RefreshProperties.All)> _
      Public Property StartDegrees() As Double
        Get
          Return m_owner.DomainDegrees.m_t(0)
        End Get
        Set(ByVal value As Double)
          ' Degrees are converted to radians first, so 90 becomes about 1.5708, and the current
          ' end angle is kept.
          value = Math.PI * (value / 180)
          Dim _Interval As New OnInterval(value, m_owner.DomainRadians.m_t(1))
          ' MakeIncreasing swaps reversed ends, so with the end at 90 degrees a start of 180 gives
          ' the interval from 90 to 180 degrees.
          _Interval.MakeIncreasing()
          m_owner.SetAngleIntervalRadians(_Interval)
        End Set
      End Property
      <Category("Geometry"), DisplayName("End degrees"), Description("end angle of arc in degrees")> _
      <RefreshProperties(ComponentModel.RefreshProperties.All)> _
      Public Property EndDegrees() As Double
        Get
          Return m_owner.DomainDegrees.m_t(1)
        End Get
        Set(ByVal value As Double)
          value = Math.PI * (value / 180)
          Dim _Interval As New OnInterval(m_owner.DomainRadians.m_t(0), value)
          _Interval.MakeIncreasing()
          m_owner.SetAngleIntervalRadians(_Interval)
        End Set
      End Property

      <Category("Geometry"), DisplayName("Start radians"), Description("Start angle of arc in radians")> _
      <RefreshProperties(ComponentModel.RefreshProperties.All)> _
      Public Property StartRadians() As Double
        Get
          Return m_owner.DomainRadians.m_t(0)
        End Get
        Set(ByVal value As Double)
          ' Same as StartDegrees but takes radians directly; a start greater than the end is
          ' swapped by MakeIncreasing.
          Dim _Interval As New OnInterval(value, m_owner.DomainRadians.m_t(1))
          _Interval.MakeIncreasing()
          m_owner.SetAngleIntervalRadians(_Interval)
        End Set
      End Property
      <Category("Geometry"), DisplayName("End radians"), Description("End angle of arc in radians")> _
      <RefreshProperties(ComponentModel.RefreshProperties.All)> _
      Public Property EndRadians() As Double
        Get
          Return m_owner.DomainRadians.m_t(1)
        End Get
        Set(ByVal value As Double)
          ' Keeps the current start and replaces only the end; a value below the start is swapped
          ' by MakeIncreasing.
          Dim _Interval As New OnInterval(m_owner.DomainRadians.m_t(0), value)
          _Interval.MakeIncreasing()
          m_owner.SetAngleIntervalRadians(_Interval)
        End Set
      End Property

#End Region


    End Class
#End Region

    Public Sub New()
      MyBase.New()
    End Sub
    ''' <summary>
    ''' If [Set] rejects its input, the arc keeps the state left by the parameterless OnArc
    ''' constructor.
    ''' </summary>
    Public Sub New(ByVal nPlane As IOnPlane, ByVal nRadius As Double, ByVal nRadians As OnInterval)
      [Set](nPlane, nRadius, nRadians)
    End Sub
    Public Sub New(ByVal nCircle As IOnCircle)
      [Set](nCircle)
    End Sub
    Public Sub New(ByVal nArc As IOnArc)
      [Set](nArc)
    End Sub
    Public Overloads Sub [Set](ByVal nPlane As IOnPlane, ByVal nRadius As Double, ByVal nRadians As OnInterval)
      If nPlane Is Nothing Then Return
      If Double.IsNaN(nRadius) Then Return
      If nRadians Is Nothing Then Return
      ' A new OnPlane is built from the argument, so the arc does not hold the caller's plane
      ' object.
      plane = New OnPlane(nPlane)
      radius = nRadius
      SetAngleIntervalRadians(nRadians)
    End Sub
    Public Overloads Sub [Set](ByVal nBase As IOnCircle)
      If nBase Is Nothing Then Return
      plane = New OnPlane(nBase.plane)
      radius = nBase.radius
      ' A circle becomes an arc over the full turn, from 0 to 2π radians.
      SetAngleIntervalRadians(New OnInterval(0, 2 * Math.PI))
    End Sub
    Public Overloads Sub [Set](ByVal nBase As IOnArc)
      If nBase Is Nothing Then Return
      plane = New OnPlane(nBase.plane)
      radius = nBase.radius
      SetAngleIntervalRadians(nBase.DomainRadians)
    End Sub
    Public Overloads Sub [Set](ByVal pStart As IOn3dPoint, ByVal pMid As IOn3dPoint, ByVal pEnd As IOn3dPoint)
      If pStart Is Nothing Then Return
      If pEnd Is Nothing Then Return
      If pMid Is Nothing Then Return
      ' OnArc works out the arc through the three points, and the IOnArc overload then copies it.
      [Set](New OnArc(pStart, pMid, pEnd))
    End Sub
    ''' <summary>
    ''' Builds an arc from a start point, the tangent direction at that start, and an end point by
    ''' working out the arc's midpoint. Coincident ends or a tangent parallel to the chord give no
    ''' arc, so the call returns with nothing changed.
    ''' </summary>
    Public Overloads Sub [Set](ByVal pStart As IOn3dPoint, ByVal vDir As IOn3dVector, ByVal pEnd As IOn3dPoint)
      If pStart Is Nothing Then Return
      If pEnd Is Nothing Then Return
      If vDir Is Nothing Then Return

      Dim _Start As New On3dPoint(pStart)
      Dim _End As New On3dPoint(pEnd)
      Dim _Cross As On3dVector
      Dim _Direction As New On3dVector(vDir)
      Dim _ChordDirection As On3dVector = _End - _Start
      If _ChordDirection.LengthSquared = 0 Then Return
      If _ChordDirection.IsParallelTo(_Direction) Then Return
      _ChordDirection.Unitize()
      _Direction.Unitize()
      ' The sum of the unit chord and unit tangent points along the bisector of the angle between
      ' them, and the arc's midpoint lies on that line.
      _Cross = _ChordDirection + _Direction
      _Cross.Unitize()
      Dim _Alignment As Double
      ' Half the chord divided by the cosine of the half-angle gives the distance to the midpoint.
      ' Example: start (0,0,0), tangent (0,1,0), end (2,0,0) gives bisector (0.707,0.707,0), dot
      ' 0.707, alignment 1.414, midpoint (1,1,0).
      _Alignment = 0.5 * _Start.DistanceTo(_End) / (_Cross * _Direction)
      _Cross = _Cross * _Alignment
      [Set](pStart, _Start + _Cross, pEnd)
    End Sub

    ''' <summary>
    ''' Duplicate, DuplicateGeometry and DuplicateArc all return a new EH_Arc built from this one
    ''' through the IOnArc constructor.
    ''' </summary>
    Public Function Duplicate() As IEH_Goo Implements IEH_Goo.Duplicate
      Return DuplicateArc()
    End Function
    Public Function DuplicateGeometry() As IEH_GeometricGoo Implements IEH_GeometricGoo.DuplicateGeometry
      Return DuplicateArc()
    End Function
    Public Function DuplicateArc() As EH_Arc
      Return New EH_Arc(Me)
    End Function
    Public Function EmitProxy() As IEH_GooProxy Implements IEH_Goo.EmitProxy
      Return New EH_ArcProxy(Me)
    End Function

    Public ReadOnly Property IsValid() As Boolean Implements IEH_Goo.IsValid
      Get
        Return MyBase.IsValid
      End Get
    End Property
    Public Overrides Function ToString() As String
      Return EH_DataConverter.FormatArc(Me)
    End Function
    Public ReadOnly Property TypeDescription() As String Implements IEH_Goo.TypeDescription
      Get
        Return "3D circular arc"
      End Get
    End Property
    Public ReadOnly Property TypeName() As String Implements IEH_Goo.TypeName
      Get
        Return "Arc"
      End Get
    End Property
    ''' <summary>
    ''' Nothing is cached, so this does nothing; Transform and Translate still call it to keep the
    ''' interface contract.
    ''' </summary>
    Public Sub ClearCaches() Implements IEH_GeometricGoo.ClearCaches
    End Sub
    ''' <summary>
    ''' Geometry always lives inside the object and never refers to a document object, so it always
    ''' counts as loaded and unreferenced.
    ''' </summary>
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
        ' Always returns Guid.Empty, and the setter discards any value it is given.
        Return Guid.Empty
      End Get
      Set(ByVal value As Guid)
      End Set
    End Property
    Public Function AddToDocument(ByVal iDoc As MRhinoDoc, Optional ByVal obj_att As IRhinoObjectAttributes = Nothing) As IRhinoObject Implements IEH_GeometricGoo.AddToDocument
      ' A zero radius or zero sweep angle is not baked; the method returns Nothing instead.
      If radius = 0 Then Return Nothing
      If AngleRadians() = 0 Then Return Nothing
      ' When no attributes are given, the default bake attributes from EH_ActiveObject are used.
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
        ' Recomputed with a tight bounding box on every read, because nothing is cached.
        Return CalculateBoundingBox()
      End Get
    End Property
    Public Function Transform(ByVal xForm As IOnXform) As IEH_GeometricGoo Implements IEH_GeometricGoo.Transform
      ' A non-similarity transform, such as non-uniform scaling, does not keep the curve circular.
      ' The arc is therefore converted to NURBS, transformed, and returned as a new EH_Curve, and
      ' this arc is left unchanged.
      If xForm.IsSimilarity = False Then
        Dim _Nurb As New OnNurbsCurve()
        GetNurbForm(_Nurb)
        _Nurb.Transform(xForm)
        Return New EH_Curve(_Nurb)
      End If
      ' A similarity keeps the curve an arc, so the arc changes in place and Nothing is returned;
      ' callers must read Nothing as "Me was modified".
      MyBase.Transform(xForm)
      ClearCaches()
      Return Nothing
    End Function
    Public Function Morph(ByVal xMorph As IOnSpaceMorph) As IEH_GeometricGoo Implements IEH_GeometricGoo.Morph
      ' Morphing always goes through a NURBS copy, so this arc never changes; Nothing is returned
      ' if the morph fails.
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
      ' EH_DataConverter.ToArc writes the converted value into Me and reports whether it
      ' succeeded.
      Return EH_DataConverter.ToArc(source, Me)
    End Function
    Public Function CastTo(Of T)(ByRef target As T) As Boolean Implements IEH_Goo.CastTo
      ' Succeeds only when T can hold an OnArc, meaning OnArc itself or a type it derives from or
      ' implements; target then gets a new OnArc copy.
      If GetType(T).IsAssignableFrom(EH_TypeLib.t_on_arc) Then
        If LoadGeometry() = False Then Return False
        Dim _Dummy As New OnArc(Me)
        ' Casting through Object is needed because a generic T cannot be converted directly from
        ' OnArc.
        target = CType(CType(_Dummy, Object), T)
        Return True
      End If
      Return False
    End Function

#Region "Reading and writing"
    Public Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean Implements IEH_WRM.Write_WRM
      iWriter.WriteOnArc(Me)
      Return True
    End Function
    Public Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean Implements IEH_WRM.Read_WRM
      [Set](iReader.ReadOnArc)
      Return True
    End Function
    Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements GH_IO.Serialization.IGH_Writer.Write
      ' The plane is stored as its origin, x-axis and y-axis; the z-axis is not written, because
      ' Read rebuilds the plane from those three.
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
      ' Both angle bounds are stored under the one key "Angle", at indices 0 and 1, in radians.
      writer.SetDouble("Angle", 0, DomainRadians.Min)
      writer.SetDouble("Angle", 1, DomainRadians.Max)

      Return True
    End Function
    Public Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean Implements GH_IO.Serialization.IGH_Reader.Read
      Dim _plane As GH_IO.Types.GH_Plane = reader.GetPlane("Plane")
      ' Goes through [Set], so the Nothing and NaN checks there apply to the data that was read;
      ' the method still returns True.
      [Set]( _
       New OnPlane( _
       New On3dPoint(_plane.Origin.x, _plane.Origin.y, _plane.Origin.z), _
       New On3dVector(_plane.XAxis.x, _plane.XAxis.y, _plane.XAxis.z), _
       New On3dVector(_plane.YAxis.x, _plane.YAxis.y, _plane.YAxis.z) _
      ), reader.GetDouble("Radius"), _
      New OnInterval(reader.GetDouble("Angle", 0), reader.GetDouble("Angle", 1)) _
      )
      Return True
    End Function
#End Region

  End Class
End Namespace
