Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace Kernel.Types

  ''' <summary>
  ''' Provides shadows for some Grasshopper functionality that is specific to OpenNURBS.
  ''' </summary>
  Public Class EH_Plane : Inherits OnPlane : Implements IEH_GeometricGoo

#Region "constructors"
    Sub New()
      MyBase.New()
    End Sub
    ''' <summary>
    ''' Constructs an EH_Plane from an OnPlane.
    ''' </summary>
    ''' <param name="nPlane">The plane to replicate.</param>
    Sub New(ByVal nPlane As IOnPlane)
      ' Nothing leaves the plane from the implicit base constructor as it is.
      Me.[Set](nPlane)
    End Sub
    Public Sub New(ByVal nOrigin As IOn3dPoint, ByVal nNormal As IOn3dVector)
      MyBase.New(nOrigin, nNormal)
    End Sub
    Public Sub New(ByVal nOrigin As IOn3dPoint, ByVal nX As IOn3dVector, ByVal nY As IOn3dVector)
      MyBase.New(nOrigin, nX, nY)
    End Sub
    Public Sub New(ByVal nOrigin As IOn3dPoint, ByVal nX As IOn3dPoint, ByVal nY As IOn3dPoint)
      MyBase.New(nOrigin, nX, nY)
    End Sub
    ''' <summary>
    ''' Each member is copied into a new object, so this plane shares no point or vector with
    ''' iOther. The equation is then refreshed to match the new origin and normal. Nothing leaves
    ''' the plane unchanged.
    ''' </summary>
    Public Sub [Set](ByVal iOther As IOnPlane)
      If iOther Is Nothing Then Exit Sub
      origin = New On3dPoint(iOther.origin)
      xaxis = New On3dVector(iOther.xaxis)
      yaxis = New On3dVector(iOther.yaxis)
      zaxis = New On3dVector(iOther.zaxis)
      UpdateEquation()
    End Sub
#End Region

#Region "methods"
#Region "interface"
#Region "general"
    Public Function Duplicate() As IEH_Goo Implements IEH_Goo.Duplicate
      Return DuplicatePlaneGeometry()
    End Function
    Public Function DuplicateGeometry() As IEH_GeometricGoo Implements IEH_GeometricGoo.DuplicateGeometry
      Return DuplicatePlaneGeometry()
    End Function
    Public Function DuplicatePlaneGeometry() As EH_Plane
      ' Duplicates are built through Set, so they share no point or vector with this plane.
      Return New EH_Plane(Me)
    End Function
    Public Function EmitProxy() As IEH_GooProxy Implements IEH_Goo.EmitProxy
      Return New EH_PlaneProxy(Me)
    End Function
#End Region

#Region "geometric"
    Public Function CalculateBoundingBox() As OnBoundingBox Implements IEH_GeometricGoo.CalculateBoundingBox
      ' A plane has no finite extent, so the box is a fixed cube 4 units wide centred on the
      ' origin. Origin (10,0,0) gives (8,-2,-2) to (12,2,2). An invalid plane returns Nothing,
      ' which callers must check.
      If Not IsValid Then Return Nothing
      Return New OnBoundingBox(origin - New On3dVector(2, 2, 2), origin + New On3dVector(2, 2, 2))
    End Function
    Public ReadOnly Property Boundingbox() As OnBoundingBox Implements IEH_GeometricGoo.Boundingbox
      Get
        Return CalculateBoundingBox()
      End Get
    End Property
    Public Overloads ReadOnly Property IsValid As Boolean Implements IEH_GeometricGoo.IsValid
      Get
        ' A plane whose fields were edited directly can carry a stale equation, so it is
        ' recomputed once before the plane is rejected. Reading this property can therefore modify
        ' the plane.
        If Not MyBase.IsValid Then
          UpdateEquation()
          If Not MyBase.IsValid Then Return False
        End If
        ' The test is against squared lengths, so any axis shorter than 1e-5 is rejected.
        Dim vtol As Double = 0.0000000001
        If xaxis.LengthSquared < vtol Then Return False
        If yaxis.LengthSquared < vtol Then Return False
        If zaxis.LengthSquared < vtol Then Return False
        ' A nonzero result means the two axes lie along one line, in either sense, and the frame
        ' is rejected.
        If xaxis.IsParallelTo(yaxis) <> 0 Then Return False
        If xaxis.IsParallelTo(zaxis) <> 0 Then Return False
        If yaxis.IsParallelTo(zaxis) <> 0 Then Return False

        Return True
      End Get
    End Property
    Public Function Transform(ByVal xForm As IOnXform) As IEH_GeometricGoo Implements IEH_GeometricGoo.Transform
      ' Works in place and returns Nothing; the transformed plane is this instance.
      MyBase.Transform(xForm)
      ClearCaches()
      Return Nothing
    End Function
    Public Function Morph(ByVal xMorph As IOnSpaceMorph) As IEH_GeometricGoo Implements IEH_GeometricGoo.Morph
      ' Works in place and returns Nothing: the origin and the tips of the x- and y-axes are
      ' morphed, and the plane is rebuilt through the three points.
      Me.[Set](New OnPlane(xMorph.MorphPoint(origin), xMorph.MorphPoint(origin + xaxis), xMorph.MorphPoint(origin + yaxis)))
      Me.UpdateEquation()
      Return Nothing
    End Function
    Public Sub Translate(ByVal vMove As IOn3dVector) Implements IEH_GeometricGoo.Translate
      ' Only the origin moves; the axes keep their direction.
      Me.origin += vMove
      ClearCaches()
    End Sub
#End Region

#Region "rendering"
    Public Overrides Function ToString() As String
      Return EH_DataConverter.FormatPlane(Me)
    End Function
    Public ReadOnly Property TypeDescription() As String Implements IEH_GeometricGoo.TypeDescription
      Get
        Return "3D Plane (Axis system)"
      End Get
    End Property
    Public ReadOnly Property TypeName() As String Implements IEH_GeometricGoo.TypeName
      Get
        Return "Plane"
      End Get
    End Property
    Public Function AddToDocument(ByVal iDoc As MRhinoDoc, Optional ByVal obj_att As IRhinoObjectAttributes = Nothing) As IRhinoObject Implements IEH_GeometricGoo.AddToDocument
      ' An invalid plane adds nothing to the document and returns Nothing.
      If Not IsValid Then Return Nothing
      ' The plane is baked as a surface patch spanning 0 to 1 along its x-axis (direction 0) and
      ' y-axis (direction 1), so one corner sits at the origin.
      Dim sf As New OnPlaneSurface(Me)
      sf.SetExtents(0, New OnInterval(0, 1))
      sf.SetExtents(1, New OnInterval(0, 1))

      ' Without caller attributes, the default bake attributes are used.
      If obj_att Is Nothing Then obj_att = EH_ActiveObject.BakeGeometryDefaultAttributes
      Return iDoc.AddSurfaceObject(sf, obj_att)
    End Function
#End Region

#Region "management"
    ''' <summary>
    ''' Planes hold no cached data; Transform and Translate call this anyway.
    ''' </summary>
    Public Sub ClearCaches() Implements IEH_GeometricGoo.ClearCaches
      'no cache to clear so exit now
      Return
    End Sub
    Public ReadOnly Property IsGeometryLoaded() As Boolean Implements IEH_GeometricGoo.IsGeometryLoaded
      Get
        Return True
      End Get
    End Property
    Public ReadOnly Property IsReferencedGeometry() As Boolean Implements IEH_GeometricGoo.IsReferencedGeometry
      Get
        Return False
      End Get
    End Property
    ''' <summary>
    ''' Always True, because the plane is held by value and never refers to a document object.
    ''' </summary>
    Public Function LoadGeometry() As Boolean Implements IEH_GeometricGoo.LoadGeometry
      Return True
    End Function
    ''' <summary>
    ''' Always Guid.Empty, and assignments are ignored, in line with IsReferencedGeometry returning
    ''' False.
    ''' </summary>
    Public Property ReferenceID() As System.Guid Implements IEH_GeometricGoo.ReferenceID
      Get
        Return Guid.Empty
      End Get
      Set(ByVal value As System.Guid)
        'Do nothing at all
      End Set
    End Property

#End Region

#Region "io"
#Region "casting"
    Public Function CastFrom(ByVal source As Object) As Boolean Implements IEH_GenericGoo.CastFrom
      Return EH_DataConverter.ToPlane(source, Me)
    End Function
    Public Function CastTo(Of T)(ByRef target As T) As Boolean Implements IEH_GenericGoo.CastTo
      ' Succeeds only when T can hold the type in EH_TypeLib.t_on_plane. For every other T the
      ' target is left untouched and False is returned.
      If GetType(T).IsAssignableFrom(EH_TypeLib.t_on_plane) Then
        If Not LoadGeometry() Then Return False
        ' Going through Object lets DirectCast convert to the generic T. The caller receives a new
        ' OnPlane, not this instance.
        Dim P As Object = New OnPlane(Me)
        target = DirectCast(P, T)
        Return True
      End If
      Return False
    End Function
#End Region

    Public Function Write_WRM(ByVal iWriter As Grasshopper.Archive.IEH_ArchiveWriter) As Boolean Implements IEH_Goo.Write_WRM
      iWriter.WriteOnPlane(Me)
      Return True
    End Function
    Public Function Read_WRM(ByVal iReader As Grasshopper.Archive.IEH_ArchiveReader) As Boolean Implements IEH_Goo.Read_WRM
      ' Archives older than the version checked here use a flagged layout written field by field.
      ' Newer ones store the plane as one block that ReadOnPlane reads.
      If iReader.Archive.Version.CompareTo(0, 1, 57) = Grasshopper.Plugin.EH_VersionComparison.IAmOlder Then
        If iReader.ReadBoolean Then
          ' Visual Basic evaluates arguments left to right, so the origin, x-axis and y-axis are
          ' read in the order they were written.
          Dim Ox As New OnPlane(iReader.ReadOn3dPoint, iReader.ReadOn3dVector, iReader.ReadOn3dVector)
          ' The older layout stores a fourth vector after the axes. It must still be read, even
          ' though it is unused, or every later read in the archive is shifted.
          iReader.ReadOn3dVector() 'lsq - discard
          Me.[Set](Ox)
        Else
          ' A cleared flag means no plane was stored. The plane falls back to the world XY frame
          ' and an error is logged, but True is still returned so the rest of the archive keeps
          ' loading.
          origin = New On3dPoint(0, 0, 0)
          xaxis = New On3dVector(1, 0, 0)
          yaxis = New On3dVector(0, 1, 0)
          zaxis = New On3dVector(0, 0, 1)
          UpdateEquation()
          iReader.Archive.AddMessage("Plane failed to deserialize itself", Grasshopper.Archive.EH_ArchiveMessageLevel.Error)
        End If
      Else
        Me.[Set](iReader.ReadOnPlane)
      End If

      Return True
    End Function
    Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements GH_IO.Serialization.IGH_Writeable.Write
      ' Only the origin, x-axis and y-axis are stored; the z-axis and the equation are rebuilt on
      ' reading. Read and Write must use the same "plane" key.
      writer.SetPlane("plane", New GH_IO.Types.GH_Plane(origin.x, origin.y, origin.z, xaxis.x, xaxis.y, xaxis.z, yaxis.x, yaxis.y, yaxis.z))
      Return True
    End Function
    Public Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean Implements GH_IO.Serialization.IGH_Readable.Read
      Dim tmp As GH_IO.Types.GH_Plane = reader.GetPlane("plane")
      ' The z-axis comes from the constructor, built from the x and y axes read here.
      Dim P As New OnPlane(New On3dPoint(tmp.Origin.x, tmp.Origin.y, tmp.Origin.z), _
                           New On3dVector(tmp.XAxis.x, tmp.XAxis.y, tmp.XAxis.z), _
                           New On3dVector(tmp.YAxis.x, tmp.YAxis.y, tmp.YAxis.z))
      Me.[Set](P)
      UpdateEquation()
      Return True
    End Function
#End Region

#End Region
#End Region

    Public Class EH_PlaneProxy : Inherits EH_GooProxy(Of EH_Plane)
      Public Sub New(ByVal nOwner As EH_Plane)
        MyBase.New(nOwner)
      End Sub
#Region "properties"
      ''' <summary>
      ''' RefreshProperties.All makes the grid re-read every property after an edit, so values
      ''' changed by the callbacks show up.
      ''' </summary>
      <System.ComponentModel.Category("Geometry"), _
       System.ComponentModel.Description("Plane origin"), _
       System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
      Public ReadOnly Property Origin() As Grasshopper.Kernel.Utility.EH_On3dPoint_Wrapper
        Get
          ' Origin edits call back into O_Changed, which refreshes the equation. The axis
          ' callbacks hand the new vector to EH_OnPlaneModifier instead.
          Return New Grasshopper.Kernel.Utility.EH_On3dPoint_Wrapper(m_owner.origin, AddressOf O_Changed)
        End Get
      End Property

      <System.ComponentModel.DisplayName("X Axis"), _
      System.ComponentModel.Category("Geometry"), _
      System.ComponentModel.Description("Plane X-Axis"), _
      System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
      Public ReadOnly Property XAxis() As Grasshopper.Kernel.Utility.EH_On3dVector_Wrapper
        Get
          Return New Grasshopper.Kernel.Utility.EH_On3dVector_Wrapper(m_owner.xaxis, AddressOf X_Changed)
        End Get
      End Property

      <System.ComponentModel.DisplayName("Y Axis"), _
      System.ComponentModel.Category("Geometry"), _
      System.ComponentModel.Description("Plane Y-Axis"), _
      System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
      Public ReadOnly Property YAxis() As Grasshopper.Kernel.Utility.EH_On3dVector_Wrapper
        Get
          Return New Grasshopper.Kernel.Utility.EH_On3dVector_Wrapper(m_owner.yaxis, AddressOf Y_Changed)
        End Get
      End Property

      <System.ComponentModel.DisplayName("Z Axis"), _
      System.ComponentModel.Category("Geometry"), _
      System.ComponentModel.Description("Plane Z-Axis"), _
      System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
      Public ReadOnly Property ZAxis() As Grasshopper.Kernel.Utility.EH_On3dVector_Wrapper
        Get
          Return New Grasshopper.Kernel.Utility.EH_On3dVector_Wrapper(m_owner.zaxis, AddressOf Z_Changed)
        End Get
      End Property
#End Region

      Private Sub O_Changed(ByVal sender As Grasshopper.Kernel.Utility.EH_WrapperBase)
        ' The equation depends on the origin, so it is recomputed after an edit.
        Me.m_owner.UpdateEquation()
      End Sub
      Private Sub X_Changed(ByVal sender As Grasshopper.Kernel.Utility.EH_WrapperBase)
        Grasshopper.Kernel.Utility.EH_OnPlaneModifier.Set_X(m_owner, DirectCast(sender, Grasshopper.Kernel.Utility.EH_On3dVector_Wrapper).InternalVector)
      End Sub
      Private Sub Y_Changed(ByVal sender As Grasshopper.Kernel.Utility.EH_WrapperBase)
        Grasshopper.Kernel.Utility.EH_OnPlaneModifier.Set_Y(m_owner, DirectCast(sender, Grasshopper.Kernel.Utility.EH_On3dVector_Wrapper).InternalVector)
      End Sub
      Private Sub Z_Changed(ByVal sender As Grasshopper.Kernel.Utility.EH_WrapperBase)
        Grasshopper.Kernel.Utility.EH_OnPlaneModifier.Set_Z(m_owner, DirectCast(sender, Grasshopper.Kernel.Utility.EH_On3dVector_Wrapper).InternalVector)
      End Sub
    End Class

  End Class

  ''' <summary>
  ''' Provides shadows for some Grasshopper functionality that is specific to OpenNURBS.
  ''' </summary>
  Public Class EH_Line : Inherits OnLine : Implements IEH_GeometricGoo
#Region "constructors"
    ''' <summary>
    ''' Constructs an empty EH_Line.
    ''' </summary>
    Public Sub New()
      MyBase.New()
    End Sub
    ''' <summary>
    ''' Constructs an EH_Line from an OnLine.
    ''' </summary>
    ''' <param name="nLine">The OnLine to replicate.</param>
    Sub New(ByVal nLine As IOnLine)
      MyBase.New()
      Me.[Set](nLine)
    End Sub
    ''' <summary>
    ''' Constructs an EH_Line between two given points.
    ''' </summary>
    ''' <param name="A">The point to start the line.</param>
    ''' <param name="B">The point to end the line.</param>
    ''' <remarks></remarks>
    Sub New(ByVal A As IOn3dPoint, ByVal B As IOn3dPoint)
      MyBase.New()
      ' Each endpoint is replaced only when given, so passing Nothing for one keeps that end as it
      ' was.
      Me.[Set](A, B) 'Set the base.
    End Sub
#End Region

#Region "methods"
    Public Sub [Set](ByVal iOther As IOnLine)
      ' Both endpoints are copied into new points. Nothing leaves the line unchanged.
      If iOther Is Nothing Then Exit Sub
      from = New On3dPoint(iOther.from)
      [to] = New On3dPoint(iOther.to)
    End Sub
    Public Sub [Set](ByVal iA As IOn3dPoint, ByVal iB As IOn3dPoint)
      If iA IsNot Nothing Then from = New On3dPoint(iA)
      If iB IsNot Nothing Then [to] = New On3dPoint(iB)
    End Sub
    ''' <summary>
    ''' The direction is not normalised, so its length becomes the line length. A=(1,0,0), D=(0,2,0)
    ''' gives to=(1,2,0).
    ''' </summary>
    Public Sub [Set](ByVal iA As IOn3dPoint, ByVal iD As IOn3dVector)
      If iA Is Nothing Then Exit Sub
      If iD Is Nothing Then Exit Sub
      from = New On3dPoint(iA)
      [to] = New On3dPoint(iA)
      [to] += iD
    End Sub
    ''' <summary>
    ''' The direction is unitised and then scaled, so only its sense counts, and a negative length
    ''' points the other way. A=(0,0,0), D=(3,4,0), length 10 gives to=(6,8,0). A NaN length leaves
    ''' the line unchanged.
    ''' </summary>
    Public Sub [Set](ByVal iA As IOn3dPoint, ByVal iD As IOn3dVector, ByVal iLength As Double)
      If iA Is Nothing Then Exit Sub
      If iD Is Nothing Then Exit Sub
      If Double.IsNaN(iLength) Then Exit Sub
      Dim vL As New On3dVector(iD)
      vL.Unitize()
      vL *= iLength
      from = New On3dPoint(iA)
      [to] = New On3dPoint(iA)
      [to] += vL
    End Sub
#Region "Rendering"
#Region "General"
    ''' <summary>
    ''' Duplicates this Goo completely.
    ''' </summary>
    ''' <returns>An exact value copy of this goo.</returns>
    ''' <remarks>Interface implementation.</remarks>
    Public Function Duplicate() As IEH_Goo Implements IEH_Goo.Duplicate
      Return DuplicateLine()
    End Function
    Public Function DuplicateGeometry() As IEH_GeometricGoo Implements IEH_GeometricGoo.DuplicateGeometry
      Return DuplicateLine()
    End Function
    Public Function DuplicateLine() As EH_Line
      Return New EH_Line(Me)
    End Function
    Public Function EmitProxy() As IEH_GooProxy Implements IEH_Goo.EmitProxy
      Return New EH_LineProxy(Me)
    End Function
#End Region

#Region "Geometry"
    Public Sub ClearCaches() Implements IEH_GeometricGoo.ClearCaches
      'no cache to clear so exit now
      Exit Sub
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
    Public Property ReferenceID() As System.Guid Implements IEH_GeometricGoo.ReferenceID
      Get
        Return Guid.Empty
      End Get
      Set(ByVal value As System.Guid)
        'Do nothing at all
      End Set
    End Property
    Public Function AddToDocument(ByVal iDoc As MRhinoDoc, Optional ByVal obj_att As IRhinoObjectAttributes = Nothing) As IRhinoObject Implements IEH_GeometricGoo.AddToDocument
      ' Only an exactly zero length is refused; it adds nothing and returns Nothing.
      If Me.Length = 0 Then Return Nothing
      If obj_att Is Nothing Then obj_att = EH_ActiveObject.BakeGeometryDefaultAttributes
      Return iDoc.AddCurveObject(Me, obj_att)
    End Function
    Public Function CalculateBoundingBox() As OnBoundingBox Implements IEH_GeometricGoo.CalculateBoundingBox
      Return MyBase.BoundingBox
    End Function
    ReadOnly Property Boundingbox() As OnBoundingBox Implements IEH_GeometricGoo.Boundingbox
      Get 'Bounding box for the line
        Return MyBase.BoundingBox
      End Get
    End Property
    Public Function Transform(ByVal xForm As IOnXform) As IEH_GeometricGoo Implements IEH_GeometricGoo.Transform
      ' Works in place. Here Nothing means the result is this instance, unlike Morph, where
      ' Nothing means failure.
      MyBase.Transform(xForm)
      ClearCaches()
      Return Nothing
    End Function
    Public Function Morph(ByVal xMorph As IOnSpaceMorph) As IEH_GeometricGoo Implements IEH_GeometricGoo.Morph
      ' A morphed line is generally no longer straight, so the result is a new NURBS curve wrapped
      ' in EH_Curve. This line is left unchanged, and Nothing means the morph failed.
      Dim nLine As New OnNurbsCurve
      Dim oLine As New OnLineCurve(Me)
      oLine.GetNurbForm(nLine)
      If nLine.Morph(xMorph) Then
        Return New EH_Curve(nLine)
      Else
        Return Nothing
      End If
    End Function
    Public Sub Translate(ByVal vMove As IOn3dVector) Implements IEH_GeometricGoo.Translate
      MyBase.Translate(vMove)
      ClearCaches()
    End Sub
#End Region

#Region "Rendering"
    ''' <summary>
    ''' Formats this line as a string.
    ''' </summary>
    ''' <returns>A formatted description of the line.</returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
      Return EH_DataConverter.FormatLine(Me)
    End Function

    ReadOnly Property TypeDescription() As String Implements IEH_GeometricGoo.TypeDescription
      Get
        Return "A 3D line segment"
      End Get
    End Property
    ReadOnly Property TypeName() As String Implements IEH_GeometricGoo.TypeName
      Get
        Return "Line"
      End Get
    End Property

#End Region

#Region "Management"
    Public Overloads ReadOnly Property IsValid() As Boolean Implements IEH_GeometricGoo.IsValid
      Get
        Return MyBase.IsValid
      End Get
    End Property
#End Region

#Region "IO"
    Public Function CastFrom(ByVal source As Object) As Boolean Implements IEH_GenericGoo.CastFrom
      Return EH_DataConverter.ToLine(source, Me)
    End Function
    Public Function CastTo(Of T)(ByRef target As T) As Boolean Implements IEH_GenericGoo.CastTo
      If GetType(T).IsAssignableFrom(EH_TypeLib.t_on_line) Then
        If Not LoadGeometry() Then Return False
        Dim L As Object = New OnLine(Me)
        target = DirectCast(L, T)
        Return True
      End If
      Return False
    End Function
    Public Function Write_WRM(ByVal iWriter As Grasshopper.Archive.IEH_ArchiveWriter) As Boolean Implements IEH_Goo.Write_WRM
      iWriter.WriteOnLine(Me)
      Return True
    End Function
    Public Function Read_WRM(ByVal iReader As Grasshopper.Archive.IEH_ArchiveReader) As Boolean Implements IEH_Goo.Read_WRM
      ' Unlike planes, lines are read with one layout whatever the archive version.
      Me.[Set](iReader.ReadOnLine)
      Return True
    End Function
    Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements GH_IO.Serialization.IGH_Writeable.Write
      ' Read must use the same "Line" key.
      writer.SetLine("Line", New GH_IO.Types.GH_Line(from.x, from.y, from.z, [to].x, [to].y, [to].z))
      Return True
    End Function
    Public Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean Implements GH_IO.Serialization.IGH_Readable.Read
      Dim ln As GH_IO.Types.GH_Line = reader.GetLine("Line")
      ' GH_Line endpoints A and B map to from and to.
      Me.[Set](New On3dPoint(ln.A.x, ln.A.y, ln.A.z), New On3dPoint(ln.B.x, ln.B.y, ln.B.z))
      Return True
    End Function
#End Region

#End Region
#End Region

    Public Class EH_LineProxy : Inherits EH_GooProxy(Of EH_Line)
      Public Sub New(ByVal nOwner As EH_Line)
        MyBase.New(nOwner)
      End Sub
#Region "properties"

#Region "Properties - Start"

      ''' <summary>
      ''' Exposes the x-component of the Line start.
      ''' </summary>
      ''' <value>Defines a new value for Ax if set.</value>
      ''' <returns>A value corresponding to the current X-Component of the Line start.</returns>
      ''' <remarks></remarks>
      <System.ComponentModel.Category("Start"), _
       System.ComponentModel.Description("X-component at start of line"), _
       System.ComponentModel.DisplayName("X"), _
       System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
      Public Property Ax() As Double
        Get
          Return m_owner.from.x
        End Get
        Set(ByVal value As Double)
          Me.m_owner.from.x = value
        End Set
      End Property
      ''' <summary>
      ''' Exposes the y-component of the Line start.
      ''' </summary>
      ''' <value>Defines a new value for Ay if set.</value>
      ''' <returns>A value corresponding to the current Y-Component of the Line start.</returns>
      ''' <remarks></remarks>
      <System.ComponentModel.Category("Start"), _
       System.ComponentModel.Description("Y-component at start of line"), _
       System.ComponentModel.DisplayName("Y"), _
       System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
      Public Property Ay() As Double
        Get
          Return m_owner.from.y
        End Get
        Set(ByVal value As Double)
          Me.m_owner.from.y = value
        End Set
      End Property
      ''' <summary>
      ''' Exposes the z-component of the Line start.
      ''' </summary>
      ''' <value>Defines a new value for Az if set.</value>
      ''' <returns>A value corresponding to the current Z-Component of the Line start.</returns>
      ''' <remarks></remarks>
      <System.ComponentModel.Category("Start"), _
       System.ComponentModel.Description("Z-component at start of line"), _
       System.ComponentModel.DisplayName("Z"), _
       System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
      Public Property Az() As Double
        Get
          Return m_owner.from.z
        End Get
        Set(ByVal value As Double)
          Me.m_owner.from.z = value
        End Set
      End Property

#End Region

#Region "Properties - End"
      ''' <summary>
      ''' Exposes the x-component of the Line end.
      ''' </summary>
      ''' <value>Defines a new value for Bx if set.</value>
      ''' <returns>A value corresponding to the current X-Component of the Line end.</returns>
      ''' <remarks></remarks>
      <System.ComponentModel.Category("End"), _
       System.ComponentModel.Description("X-component at end of line"), _
       System.ComponentModel.DisplayName("X"), _
       System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
      Public Property Bx() As Double
        Get
          Return m_owner.to.x
        End Get
        Set(ByVal value As Double)
          Me.m_owner.to.x = value
        End Set
      End Property
      ''' <summary>
      ''' Exposes the y-component of the Line end.
      ''' </summary>
      ''' <value>Defines a new value for By if set.</value>
      ''' <returns>A value corresponding to the current Y-Component of the Line end.</returns>
      ''' <remarks></remarks>
      <System.ComponentModel.Category("End"), _
       System.ComponentModel.Description("Y-component at end of line"), _
       System.ComponentModel.DisplayName("Y"), _
       System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
      Public Property By() As Double
        Get
          Return m_owner.to.y
        End Get
        Set(ByVal value As Double)
          Me.m_owner.to.y = value
        End Set
      End Property
      ''' <summary>
      ''' Exposes the z-component of the Line end.
      ''' </summary>
      ''' <value>Defines a new value for Bz if set.</value>
      ''' <returns>A value corresponding to the current Z-Component of the Line end.</returns>
      ''' <remarks></remarks>
      <System.ComponentModel.Category("End"), _
       System.ComponentModel.Description("Z-component at end of line"), _
       System.ComponentModel.DisplayName("Z"), _
       System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
      Public Property Bz() As Double
        Get
          Return m_owner.to.z
        End Get
        Set(ByVal value As Double)
          Me.m_owner.to.z = value
        End Set
      End Property

#End Region

#Region "Properties - Metrics"
      ''' <summary>
      ''' Exposes the length of the Line.
      ''' </summary>
      ''' <value>Defines the Line length if set.</value>
      ''' <returns>A value for length.</returns>
      ''' <remarks></remarks>
      <System.ComponentModel.Category("Properties"), _
       System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All), _
       System.ComponentModel.Description("Length of line segment")> _
      Public Property Length() As Double
        Get
          Return m_owner.Length
        End Get
        Set(ByVal value As Double)
          ' The start stays put and the end moves along the current direction. From (1,1,0) to
          ' (4,5,0), setting 10 gives to=(7,9,0). A negative value reverses the line.
          Dim L As On3dVector = m_owner.Tangent
          If L.Unitize = False Then
            ' A zero-length line has no direction, so it becomes a segment from the world origin
            ' up +Z. A value of 5 gives (0,0,0) to (0,0,5).
            Me.m_owner.Set(New OnLine(New On3dPoint(0, 0, 0), New On3dPoint(0, 0, value)))
          Else
            L *= value
            Me.m_owner.to = Me.m_owner.from + L
          End If
        End Set
      End Property
      ''' <summary>
      ''' Exposes the Degree angle of inclination between y-axis and x/y projection of the Line tangent..
      ''' </summary>
      ''' <value>Defines the Angle around the vertical in degrees if set.</value>
      ''' <returns>A value in degrees of current XYAngle.</returns>
      ''' <remarks></remarks>
      <System.ComponentModel.Category("Properties"), _
       System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All), _
       System.ComponentModel.DisplayName("Angle XY"), _
       System.ComponentModel.Description("Angle of line in XY plane in degrees")> _
      Public Property XYAngle() As Double
        Get
          'calculates the relative angle
          Dim A As Double = Math.Atan2(m_owner.Tangent.x, m_owner.Tangent.y)
          ' Atan2(x, y) measures from +Y toward +X, so a tangent along +X reads 90 and one along
          ' (1,1,0) reads 45. The result is rounded to 4 decimals.
          Return Math.Round(180 * (A / Math.PI), 4)
        End Get
        Set(ByVal value As Double)
          Dim A As Double = Math.PI * (value / 180)
          ' As in the getter, the angle runs from +Y toward +X. The tangent's z component and its
          ' horizontal length are kept, so the elevation stays. Unitising and then scaling by the
          ' current length keeps both the start point and the length.
          Dim H As Double = Math.Sqrt(Me.m_owner.Tangent.x ^ 2 + Me.m_owner.Tangent.y ^ 2)
          Dim L As On3dVector = New On3dVector(H * Math.Sin(A), H * Math.Cos(A), Me.m_owner.Tangent.z)
          If L.Unitize = False Then
            ' When the new direction cannot be unitised, setting the current endpoints leaves the
            ' line as it is.
            Me.m_owner.Set(Me.m_owner.from, Me.m_owner.to)
          Else
            L *= Me.m_owner.Length
            Me.m_owner.to = m_owner.from + L
          End If
        End Set
      End Property
      ''' <summary>
      ''' Exposes the Degree angle of inclination between z-axis and x/y projection of the Line tangent.
      ''' </summary>
      ''' <value>Defines the Angle around the Z axis in degrees if set.</value>
      ''' <returns>A value in degrees of current ZAngle.</returns>
      ''' <remarks></remarks>
      <System.ComponentModel.Category("Properties"), _
       System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All), _
       System.ComponentModel.DisplayName("Angle Z"), _
       System.ComponentModel.Description("Angle of line in Z direction (elevation) in degrees")> _
      Public Property ZAngle() As Double
        Get
          'calculates the relative angle
          Dim A As Double = Math.Asin(Me.m_owner.Tangent.z)
          ' Asin of the tangent's z gives an elevation between -90 and 90, rounded to 4 decimals.
          ' This relies on the tangent having unit length.
          Return Math.Round(180 * (A / Math.PI), 4)
        End Get
        Set(ByVal value As Double)
          ' The value is clamped to -90..90, so 120 becomes 90.
          value = Math.Min(value, 90)
          value = Math.Max(value, -90)
          Dim A As Double = Math.PI * (value / 180)
          ' The direction of the current tangent's x and y is kept and scaled by the cosine. A
          ' vertical line has none, so setting 0 gives a zero vector, unitising fails and the line
          ' is left unchanged.
          Dim H As New On3dVector(Me.m_owner.Tangent.x, Me.m_owner.Tangent.y, 0)
          H.Unitize()
          Dim V As On3dVector = _
          New On3dVector(H.x * Math.Cos(A), H.y * Math.Cos(A), Math.Sin(A))
          If V.Unitize = False Then
            Me.m_owner.Set(Me.m_owner.from, Me.m_owner.to)
          Else
            V *= Me.m_owner.Length
            ' The start point and the length are kept.
            Me.m_owner.to = Me.m_owner.from + V
          End If
        End Set
      End Property

#End Region
#End Region
    End Class
  End Class

End Namespace
