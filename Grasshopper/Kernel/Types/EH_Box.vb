' Represents an oriented rectangular box as a base plane plus three intervals along the plane's x,
' y and z axes. The box either holds its own geometry or refers to a Rhino document object by id
' and loads that object's bounding box on demand. Constructors and Set overloads fill the plane
' and intervals. Contains and ClosestPoint map points into the plane's local frame, where the box
' is an axis-aligned proxy box, using cached transforms that ClearCaches or ClearProxyCaches must
' reset after the plane or intervals change. Brep and mesh conversions are built from the eight
' named corners A to H, and two serialization paths store the plane and intervals. The nested
' proxy class exposes these values to a property grid and clears the caches after each edit.
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Utility
Imports GH_IO.Types
Imports RMA.OpenNURBS
Imports RMA.Rhino


Namespace Kernel.Types

  Public Class EH_Box
    Inherits EH_GeometricGoo


#Region " Constructors "

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Builds a box of the given full sizes centred on the origin of the world XY plane, for
    ''' example 4, 2, 6 gives the intervals [-2,2], [-1,1] and [-3,3].
    ''' </summary>
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
      [Set](x, y, z)
    End Sub

    Public Sub New(ByVal P As IOnPlane, ByVal x As Double, ByVal y As Double, ByVal z As Double)
      [Set](P, x, y, z)
    End Sub

    ''' <summary>
    ''' Builds a world-aligned box filling the bounding box, centred on its middle.
    ''' </summary>
    Public Sub New(ByVal iOther As IOnBoundingBox)
      [Set](iOther)
    End Sub

    ''' <summary>
    ''' Copy constructor; DuplicateBoxGeometry relies on it.
    ''' </summary>
    Public Sub New(ByVal iOther As EH_Box)
      [Set](iOther)
    End Sub

    ''' <summary>
    ''' Each size is split evenly around zero, so the plane origin is the box centre. A NaN size
    ''' becomes 0. A negative size gives a decreasing interval, for example -4 gives [2,-2], which
    ''' MakeIncreasing later flips. The reference id is cleared, so the box stops pointing at a
    ''' document object.
    ''' </summary>
    Public Overloads Sub [Set](ByVal x As Double, ByVal y As Double, ByVal z As Double)
      m_UUID = Guid.Empty
      ' ClearCaches can null the plane when the box counts as referenced, so the plane is
      ' recreated afterwards if it is missing.
      ClearCaches()
      If m_Plane Is Nothing Then m_Plane = New OnPlane(OnPlane.World_xy)
      If Double.IsNaN(x) Then x = 0
      If Double.IsNaN(y) Then y = 0
      If Double.IsNaN(z) Then z = 0
      m_X = New OnInterval(-0.5 * x, 0.5 * x)
      m_Y = New OnInterval(-0.5 * y, 0.5 * y)
      m_Z = New OnInterval(-0.5 * z, 0.5 * z)
    End Sub

    ''' <summary>
    ''' Like the size-only overload, but the box is centred on a copy of P. A Nothing plane leaves
    ''' the box entirely unchanged.
    ''' </summary>
    Public Overloads Sub [Set](ByVal P As IOnPlane, ByVal x As Double, ByVal y As Double, ByVal z As Double)
      If P Is Nothing Then Return
      m_UUID = Guid.Empty
      ClearCaches()
      m_Plane = New OnPlane(P)
      If Double.IsNaN(x) Then x = 0
      If Double.IsNaN(y) Then y = 0
      If Double.IsNaN(z) Then z = 0
      m_X = New OnInterval(-0.5 * x, 0.5 * x)
      m_Y = New OnInterval(-0.5 * y, 0.5 * y)
      m_Z = New OnInterval(-0.5 * z, 0.5 * z)
    End Sub

    ''' <summary>
    ''' A Nothing bounding box leaves the box unchanged. Otherwise the reference id is dropped and
    ''' the box is rebuilt as world-aligned through SetBoxFromCenter.
    ''' </summary>
    Public Overloads Sub [Set](ByVal iOther As IOnBoundingBox)
      If iOther Is Nothing Then Return
      m_UUID = Guid.Empty
      ClearCaches()
      SetBoxFromCenter(iOther)
    End Sub

    ''' <summary>
    ''' Deep-copies the plane, the intervals and any cached proxy data from iOther. A missing plane
    ''' becomes world XY and a missing interval becomes [0,0]. The reference id is not copied, so a
    ''' duplicate is always a standalone box, even when iOther referred to a document object.
    ''' </summary>
    Public Overloads Sub [Set](ByVal iOther As EH_Box)
      If iOther Is Nothing Then Return
      m_UUID = Guid.Empty
      ClearCaches()

      If iOther.m_Plane Is Nothing Then
        m_Plane = New OnPlane(OnPlane.World_xy)
      Else
        m_Plane = New OnPlane(iOther.m_Plane)
      End If

      If iOther.m_X Is Nothing Then
        m_X = New OnInterval(0, 0)
      Else
        m_X = New OnInterval(iOther.m_X)
      End If

      If iOther.m_Y Is Nothing Then
        m_Y = New OnInterval(0, 0)
      Else
        m_Y = New OnInterval(iOther.m_Y)
      End If

      If iOther.m_Z Is Nothing Then
        m_Z = New OnInterval(0, 0)
      Else
        m_Z = New OnInterval(iOther.m_Z)
      End If

      ' Cached proxy data is copied only after ClearCaches has run, so the copies survive into the
      ' new box and are not rebuilt.
      If iOther.m_ProxyBox IsNot Nothing Then m_ProxyBox = New OnBoundingBox(iOther.m_ProxyBox)
      If iOther.x_Proxy_To_World IsNot Nothing Then x_Proxy_To_World = New OnXform(iOther.x_Proxy_To_World)
      If iOther.x_World_To_Proxy IsNot Nothing Then x_World_To_Proxy = New OnXform(iOther.x_World_To_Proxy)
    End Sub

    ''' <summary>
    ''' Only switches the reference id. When this makes the box referenced, ClearCaches drops the
    ''' stored plane and intervals, and the next LoadGeometry fetches them from the document.
    ''' </summary>
    Public Overloads Sub [Set](ByVal iUUID As Guid)
      m_UUID = iUUID
      ClearCaches()
    End Sub

#End Region


#Region " IEH_GeometricGoo "

    ''' <summary>
    ''' Duplicates go through the copy constructor, so the result is never referenced.
    ''' </summary>
    Public Overrides Function DuplicateGeometry() As IEH_GeometricGoo
      Return DuplicateBoxGeometry()
    End Function

    Public Function DuplicateBoxGeometry() As EH_Box
      Return New EH_Box(Me)
    End Function

    ''' <summary>
    ''' Wraps this box, not a copy, so edits made in the property grid change this instance.
    ''' </summary>
    Public Overrides Function EmitProxy() As IEH_GooProxy
      Return New EH_BoxProxy(Me)
    End Function

#End Region

#Region " IEH_Goo "

    Public Overrides ReadOnly Property TypeDescription() As String
      Get
        Return "3D oriented rectangular box"
      End Get
    End Property

    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Box"
      End Get
    End Property

    ''' <summary>
    ''' Valid only when the plane and all three intervals exist and are valid. Referenced boxes
    ''' whose geometry was cleared report False here, which drives IsGeometryLoaded and
    ''' LoadGeometry.
    ''' </summary>
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        If m_Plane Is Nothing Then Return False
        If m_X Is Nothing Then Return False
        If m_Y Is Nothing Then Return False
        If m_Z Is Nothing Then Return False
        If Not m_Plane.IsValid Then Return False
        If Not m_X.IsValid Then Return False
        If Not m_Y.IsValid Then Return False
        If Not m_Z.IsValid Then Return False
        Return True
      End Get
    End Property

#End Region

#Region " Properties & Data "

    ''' <summary>
    ''' The defaults make a parameterless box a 2 x 2 x 2 cube centred on the world origin.
    ''' </summary>
    Private m_Plane As New OnPlane(OnPlane.World_xy)
    Private m_X As New OnInterval(-1, 1)
    Private m_Y As New OnInterval(-1, 1)
    Private m_Z As New OnInterval(-1, 1)

    ''' <summary>
    ''' These setters store the given reference directly and do not clear the cached proxy box or
    ''' transforms. The proxy class calls ClearProxyCaches after its own edits.
    ''' </summary>
    Public Property Plane() As OnPlane
      Get
        Return m_Plane
      End Get
      Set(ByVal value As OnPlane)
        m_Plane = value
      End Set
    End Property

    Public Property X() As OnInterval
      Get
        Return m_X
      End Get
      Set(ByVal value As OnInterval)
        m_X = value
      End Set
    End Property

    Public Property Y() As OnInterval
      Get
        Return m_Y
      End Get
      Set(ByVal value As OnInterval)
        m_Y = value
      End Set
    End Property

    Public Property Z() As OnInterval
      Get
        Return m_Z
      End Get
      Set(ByVal value As OnInterval)
        m_Z = value
      End Set
    End Property

#End Region

    '------------------------------------------------------------------------------
    ' Returns the width (Length of the X-Interval)
    '------------------------------------------------------------------------------
    Public Property Width() As Double
      Get
        ' Length is end minus start, so it is negative for a decreasing interval. Callers such as
        ' Area and Volume take absolute values.
        If m_X Is Nothing Then Return 0
        Return m_X.Length
      End Get
      Set(ByVal value As Double)
        ' A Nothing interval is rebuilt from scratch. Otherwise it is reset in place, which keeps
        ' any outside reference to it pointing at the new values.
        If m_X Is Nothing Then
          m_X = New OnInterval(-0.5 * value, 0.5 * value)
        Else
          m_X.Set(-0.5 * value, 0.5 * value)
        End If
        ' A negative width gives the same increasing interval as its positive value. Only the
        ' proxy caches are cleared, so the reference id stays as it is.
        m_X.MakeIncreasing()
        ClearProxyCaches()
      End Set
    End Property

    '------------------------------------------------------------------------------
    ' Returns the depth (Length of the Y-interval)
    '------------------------------------------------------------------------------
    Public Property Depth() As Double
      Get
        If m_Y Is Nothing Then Return 0
        Return m_Y.Length
      End Get
      Set(ByVal value As Double)
        ' Same scheme as Width: the interval is centred on zero, made increasing, and the proxy
        ' caches are dropped.
        If m_Y Is Nothing Then
          m_Y = New OnInterval(-0.5 * value, 0.5 * value)
        Else
          m_Y.Set(-0.5 * value, 0.5 * value)
        End If
        m_Y.MakeIncreasing()
        ClearProxyCaches()
      End Set
    End Property

    '------------------------------------------------------------------------------
    ' Returns the height (Length of the Z-interval)
    '------------------------------------------------------------------------------
    Public Property Height() As Double
      Get
        If m_Z Is Nothing Then Return 0
        Return m_Z.Length
      End Get
      Set(ByVal value As Double)
        ' Same scheme as Width, applied to the z interval.
        If m_Z Is Nothing Then
          m_Z = New OnInterval(-0.5 * value, 0.5 * value)
        Else
          m_Z.Set(-0.5 * value, 0.5 * value)
        End If
        m_Z.MakeIncreasing()
        ClearProxyCaches()
      End Set
    End Property

    '------------------------------------------------------------------------------
    ' Returns the corner lower left front
    '------------------------------------------------------------------------------
    Public ReadOnly Property A() As On3dPoint
      Get
        ' Corners A to D lie on Z.Min and E to H on Z.Max, each group going around in the order
        ' (min,min), (max,min), (max,max), (min,max) in x and y. Corners, Transform, BRep and Mesh
        ' all depend on this order.
        Return m_Plane.PointAt(X.Min, Y.Min, Z.Min)
      End Get
    End Property

    '------------------------------------------------------------------------------
    ' Returns the corner lower right front
    '------------------------------------------------------------------------------
    Public ReadOnly Property B() As On3dPoint
      Get
        Return m_Plane.PointAt(X.Max, Y.Min, Z.Min)
      End Get
    End Property

    '------------------------------------------------------------------------------
    ' Returns the corner lower right back
    '------------------------------------------------------------------------------
    Public ReadOnly Property C() As On3dPoint
      Get
        Return m_Plane.PointAt(X.Max, Y.Max, Z.Min)
      End Get
    End Property

    '------------------------------------------------------------------------------
    ' Returns the corner Lower Left Back
    '------------------------------------------------------------------------------
    Public ReadOnly Property D() As On3dPoint
      Get
        Return m_Plane.PointAt(X.Min, Y.Max, Z.Min)
      End Get
    End Property

    '------------------------------------------------------------------------------
    ' Returns the corner upper left front
    '------------------------------------------------------------------------------
    Public ReadOnly Property E() As On3dPoint
      Get
        Return m_Plane.PointAt(X.Min, Y.Min, Z.Max)
      End Get
    End Property

    '------------------------------------------------------------------------------
    ' Returns the corner upper right front
    '------------------------------------------------------------------------------
    Public ReadOnly Property F() As On3dPoint
      Get
        Return m_Plane.PointAt(X.Max, Y.Min, Z.Max)
      End Get
    End Property

    '------------------------------------------------------------------------------
    ' Returns the corner upper right back
    '------------------------------------------------------------------------------
    Public ReadOnly Property G() As On3dPoint
      Get
        Return m_Plane.PointAt(X.Max, Y.Max, Z.Max)
      End Get
    End Property

    '------------------------------------------------------------------------------
    ' Returns the corner upper left back
    '------------------------------------------------------------------------------
    Public ReadOnly Property H() As On3dPoint
      Get
        Return m_Plane.PointAt(X.Min, Y.Max, Z.Max)
      End Get
    End Property

    '------------------------------------------------------------------------------
    ' Gets the center of the box
    '------------------------------------------------------------------------------
    Public ReadOnly Property Center() As On3dPoint
      Get
        Return m_Plane.PointAt(X.Mid, Y.Mid, Z.Mid)
      End Get
    End Property

    '------------------------------------------------------------------------------
    ' Returns the Diagonal of the Box (from Lower Left front To Upper right back)
    '------------------------------------------------------------------------------
    Public ReadOnly Property Diagonal() As On3dVector
      Get
        ' Runs from the (min,min,min) corner to the (max,max,max) corner. With a decreasing
        ' interval it points the other way along that axis.
        Return G - A
      End Get
    End Property

    '------------------------------------------------------------------------------
    ' Gets all 8 corners as an array
    '------------------------------------------------------------------------------
    Public ReadOnly Property Corners() As On3dPointArray
      Get
        ' The array indices 0 to 7 are A to H. Transform reads indices 0, 2 and 6, so the append
        ' order must not change.
        Dim pArr As New On3dPointArray(8)
        pArr.Append(A)
        pArr.Append(B)
        pArr.Append(C)
        pArr.Append(D)
        pArr.Append(E)
        pArr.Append(F)
        pArr.Append(G)
        pArr.Append(H)
        Return pArr
      End Get
    End Property

    ''' <summary>
    ''' Surface area of the six faces. For sizes 2 x 4 x 6, Ax = 12, Ay = 24 and Az = 8, giving 88.
    ''' Absolute values keep decreasing intervals from producing negative terms.
    ''' </summary>
    Public ReadOnly Property Area() As Double
      Get
        Dim Ax As Double = Math.Abs(Width * Height)   '-- Area of XZ-Plane
        Dim Ay As Double = Math.Abs(Depth * Height)   '-- Area of YZ-Plane
        Dim Az As Double = Math.Abs(Width * Depth)    '-- Area of XY-Plane

        Return (2.0 * Ax) + (2.0 * Ay) + (2.0 * Az)
      End Get
    End Property

    Public ReadOnly Property Volume() As Double
      Get
        ' For 2 x 4 x 6 this gives 48. It is zero as soon as any one size is zero, which BRep uses
        ' to detect a flat box.
        Return Math.Abs(Width * Depth * Height)
      End Get
    End Property

    ''' <summary>
    ''' MaxDim and MinDim feed the proxy's Ratio. MinDim is zero for a flat box.
    ''' </summary>
    Public ReadOnly Property MaxDim() As Double
      Get
        Dim vW As Double = Math.Abs(Width)
        Dim vH As Double = Math.Abs(Height)
        Dim vD As Double = Math.Abs(Depth)

        Return Math.Max(vW, Math.Max(vH, vD))
      End Get
    End Property

    Public ReadOnly Property MinDim() As Double
      Get
        Dim vW As Double = Math.Abs(Width)
        Dim vH As Double = Math.Abs(Height)
        Dim vD As Double = Math.Abs(Depth)

        Return Math.Min(vW, Math.Min(vH, vD))
      End Get
    End Property

    ''' <summary>
    ''' Bakes the box as a Brep. Nothing is added when the box is invalid or cannot form a Brep, and
    ''' the default bake attributes are used when none are given.
    ''' </summary>
    Public Overrides Function AddToDocument(ByVal iDoc As MRhinoDoc, Optional ByVal obj_att As IRhinoObjectAttributes = Nothing) As IRhinoObject
      If Not Me.IsValid Then Return Nothing
      Dim myBrep As OnBrep = Me.BRep
      If myBrep Is Nothing Then Return Nothing
      If obj_att Is Nothing Then obj_att = EH_ActiveObject.BakeGeometryDefaultAttributes
      Return iDoc.AddBrepObject(myBrep, obj_att)
    End Function

#Region " IEH_GeometricGoo.IsGeometryLoaded "

    ''' <summary>
    ''' Geometry counts as loaded exactly when the plane and intervals exist and are valid.
    ''' </summary>
    Public Overrides ReadOnly Property IsGeometryLoaded() As Boolean
      Get
        Return Me.IsValid
      End Get
    End Property

#End Region

#Region " IEH_GeometricGoo.LoadGeometry "

    ''' <summary>
    ''' A valid box needs no loading. A standalone box that is invalid cannot be repaired, so it
    ''' returns False. A referenced box is rebuilt from the document object's world bounding box, so
    ''' any orientation the object has is lost and the result is world-aligned.
    ''' </summary>
    Public Overrides Function LoadGeometry() As Boolean
      If Me.IsValid Then Return True
      If Not Me.IsReferencedGeometry Then Return False
      ' Clears stale proxy data before loading so Contains and ClosestPoint rebuild their
      ' transforms from the new plane.
      ClearCaches()

      Dim iBoundingBox As IOnBoundingBox

      '-- Retrieve Bounding box from referenced Geometry
      Dim rh_obj As IRhinoObject = RhUtil.RhinoApp.ActiveDoc.LookupObject(m_UUID)
      ' Returns False when the id is not found in the active document or the object has no
      ' bounding box. The box then stays invalid.
      If rh_obj Is Nothing Then Return False
      iBoundingBox = rh_obj.BoundingBox
      If iBoundingBox Is Nothing Then Return False
      SetBoxFromCenter(iBoundingBox)
      Return True
    End Function

    ''' <summary>
    ''' Places the plane origin at the bounding box centre with world x and y axes, and uses half
    ''' the diagonal on each side. For min (0,0,0) and max (4,2,6) this gives centre (2,1,3) and
    ''' intervals [-2,2], [-1,1] and [-3,3]. The reference id is left untouched.
    ''' </summary>
    Protected Sub SetBoxFromCenter(ByVal box As IOnBoundingBox)
      Dim C As On3dPoint = box.Min + (box.Diagonal * 0.5)
      Dim hX As Double = 0.5 * box.Diagonal.x
      Dim hY As Double = 0.5 * box.Diagonal.y
      Dim hZ As Double = 0.5 * box.Diagonal.z

      Me.m_Plane = New OnPlane(C, New On3dVector(1, 0, 0), New On3dVector(0, 1, 0))
      Me.m_X = New OnInterval(-hX, hX)
      Me.m_Y = New OnInterval(-hY, hY)
      Me.m_Z = New OnInterval(-hZ, hZ)
    End Sub

#End Region

#Region " IEH_GeometricGoo.ClearCaches "

    ''' <summary>
    ''' Lazily built caches: the box in plane-local coordinates and the two transforms between that
    ''' frame and world space. They are filled by ProxyBox and the two XForm properties and emptied
    ''' by ClearCaches and ClearProxyCaches.
    ''' </summary>
    Private m_ProxyBox As OnBoundingBox
    Private x_Proxy_To_World As OnXform
    Private x_World_To_Proxy As OnXform

    ''' <summary>
    ''' Besides the proxy caches, a referenced box also drops its plane and intervals. This makes
    ''' IsValid false, so the next LoadGeometry reloads them from the document.
    ''' </summary>
    Public Overrides Sub ClearCaches()
      MyBase.ClearCaches()
      Me.m_ProxyBox = Nothing
      Me.x_Proxy_To_World = Nothing
      Me.x_World_To_Proxy = Nothing
      If IsReferencedGeometry Then
        m_Plane = Nothing
        m_X = Nothing
        m_Y = Nothing
        m_Z = Nothing
      End If
    End Sub

    ''' <summary>
    ''' Used after edits to the plane or intervals that must keep the reference id and geometry.
    ''' Nulling these forces ProxyBox and the XForm properties to rebuild from current values.
    ''' </summary>
    Private Sub ClearProxyCaches()
      Me.m_ProxyBox = Nothing
      Me.x_Proxy_To_World = Nothing
      Me.x_World_To_Proxy = Nothing
    End Sub

#End Region

    ''' <summary>
    ''' Bounds the eight world-space corners, so a rotated box gets a larger axis-aligned bounding
    ''' box than its own extents.
    ''' </summary>
    Public Overrides Function CalculateBoundingBox() As OnBoundingBox
      If LoadGeometry() = False Then Return Nothing
      Dim pArr As On3dPointArray = Me.Corners
      Return pArr.BoundingBox
    End Function

    ''' <summary>
    ''' Maps the world point into the plane's local frame, where the box is the axis-aligned
    ''' ProxyBox, and tests it there.
    ''' </summary>
    Public Function Contains(ByVal S As IOn3dPoint) As Boolean
      If Not LoadGeometry() Then Return False
      Dim P As New On3dPoint(S)
      P.Transform(Me.XForm_World_To_Proxy)
      Return Me.ProxyBox.IsPointIn(P)
    End Function

    ''' <summary>
    ''' Finds the closest point in the local frame and maps it back to world coordinates with the
    ''' inverse change of basis.
    ''' </summary>
    Public Function ClosestPoint(ByVal S As IOn3dPoint) As On3dPoint
      If Not LoadGeometry() Then Return Nothing
      Dim P As New On3dPoint(S), rP As On3dPoint
      P.Transform(Me.XForm_World_To_Proxy)
      rP = Me.ProxyBox.ClosestPoint(P)
      rP.Transform(Me.XForm_Proxy_To_World)
      Return rP
    End Function

    ''' <summary>
    ''' Returns -1 for an invalid box, otherwise the number of zero-length intervals: 0 for a solid,
    ''' 1 for a flat rectangle, 2 for a line and 3 for a point.
    ''' </summary>
    Public Function IsDegenerate() As Integer
      If Not Me.IsValid Then Return -1
      Dim ix As Integer = 0
      If m_X.Length = 0 Then ix += 1
      If m_Y.Length = 0 Then ix += 1
      If m_Z.Length = 0 Then ix += 1
      Return ix
    End Function

    ''' <summary>
    ''' Spans interval start to end on each axis in local coordinates. It is cached until one of the
    ''' cache-clearing methods runs.
    ''' </summary>
    Protected ReadOnly Property ProxyBox() As OnBoundingBox
      Get
        If m_ProxyBox IsNot Nothing Then Return m_ProxyBox
        m_ProxyBox = New OnBoundingBox(New On3dPoint(m_X.Min, m_Y.Min, m_Z.Min), New On3dPoint(m_X.Max, m_Y.Max, m_Z.Max))
        Return m_ProxyBox
      End Get
    End Property

    ''' <summary>
    ''' The change of basis from coordinates relative to m_Plane into world XY coordinates. It
    ''' returns Nothing without a plane, and it is cached.
    ''' </summary>
    Protected ReadOnly Property XForm_Proxy_To_World() As OnXform
      Get
        If x_Proxy_To_World IsNot Nothing Then Return x_Proxy_To_World
        If m_Plane Is Nothing Then Return Nothing
        x_Proxy_To_World = New OnXform
        x_Proxy_To_World.ChangeBasis(m_Plane, OnPlane.World_xy)
        Return x_Proxy_To_World
      End Get
    End Property

    ''' <summary>
    ''' The inverse mapping, from world coordinates into the plane's frame, so that a world point
    ''' can be compared with ProxyBox.
    ''' </summary>
    Protected ReadOnly Property XForm_World_To_Proxy() As OnXform
      Get
        If x_World_To_Proxy IsNot Nothing Then Return x_World_To_Proxy
        If m_Plane Is Nothing Then Return Nothing
        x_World_To_Proxy = New OnXform
        x_World_To_Proxy.ChangeBasis(OnPlane.World_xy, m_Plane)
        Return x_World_To_Proxy
      End Get
    End Property

#Region " IEH_Transformable "

    ''' <summary>
    ''' A transform that is not a similarity (for example a non-uniform scale or a shear) cannot
    ''' keep a rectangular box. Such a box is converted to a Brep, and the transformed Brep is
    ''' returned while this box stays unchanged. A similarity changes this box in place, and the
    ''' method then returns Nothing.
    ''' </summary>
    Public Overrides Function Transform(ByVal xForm As IOnXform) As IEH_GeometricGoo
      If Not Me.IsValid Then Return Nothing

      If xForm.IsSimilarity = 0 Then
        Dim gBrep As New EH_Brep(BRep)
        gBrep.Transform(xForm)
        Return gBrep
      End If

      ' The corners are captured before the plane moves, then both are transformed so the corners
      ' can be measured in the new frame.
      Dim C As On3dPointArray = Me.Corners
      m_Plane.Transform(xForm)
      C.Transform(xForm)
      '-- Recalculate Intervals along X and Y : 0-2
      Dim xMin, xMax As Double
      Dim yMin, yMax As Double
      ' The x and y intervals are re-derived by projecting corner A (index 0) and corner C (index
      ' 2) onto the moved plane. Z comes from signed distances to A and G (index 6). For a uniform
      ' scale of 2 on the default cube, A goes to (-2,-2,-2) and G to (2,2,2), so every interval
      ' becomes [-2,2].
      m_Plane.ClosestPointTo(C(0), xMin, yMin)
      m_Plane.ClosestPointTo(C(2), xMax, yMax)

      '-- Recalculate Interval along Z : 0-6
      Dim zMin, zMax As Double
      zMin = m_Plane.DistanceTo(C(0))
      zMax = m_Plane.DistanceTo(C(6))

      '--- Set New intervals
      m_X.Set(xMin, xMax)
      m_Y.Set(yMin, yMax)
      m_Z.Set(zMin, zMax)

      ' The transformed box no longer matches any document object, so the id is cleared and the
      ' cached frame data is discarded.
      m_UUID = Guid.Empty
      Me.ClearCaches()
      Return Nothing
    End Function

    ''' <summary>
    ''' Morphs never keep a box shape, so the result is always a new Brep and this box is left as it
    ''' was.
    ''' </summary>
    Public Overrides Function Morph(ByVal xMorph As IOnSpaceMorph) As IEH_GeometricGoo
      Dim GBrep As New EH_Brep(Me.BRep)
      Call GBrep.Morph(xMorph)
      Return GBrep
    End Function

    ''' <summary>
    ''' After the base translation, the box is detached from any document object and its cached
    ''' transforms are rebuilt on next use.
    ''' </summary>
    Public Overrides Sub Translate(ByVal vMove As IOn3dVector)
      MyBase.Translate(vMove)
      m_UUID = Guid.Empty
      ClearCaches()
    End Sub

    ''' <summary>
    ''' Flips any decreasing interval so that corner winding in BRep and Mesh gives outward-facing
    ''' faces.
    ''' </summary>
    Protected Sub MakeIncreasing()
      If m_X IsNot Nothing Then m_X.MakeIncreasing()
      If m_Y IsNot Nothing Then m_Y.MakeIncreasing()
      If m_Z IsNot Nothing Then m_Z.MakeIncreasing()
    End Sub

#End Region

#Region " IO Members "

    ''' <summary>
    ''' A leading flag records validity. The plane and intervals are written only for a valid box,
    ''' so an invalid one costs a single boolean.
    ''' </summary>
    Public Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean
      iWriter.WriteBoolean(Me.IsValid)
      If Me.IsValid Then
        iWriter.WriteOnPlane(m_Plane)
        iWriter.WriteOnInterval(m_X)
        iWriter.WriteOnInterval(m_Y)
        iWriter.WriteOnInterval(m_Z)
      End If
      Return True
    End Function

    ''' <summary>
    ''' Mirrors Write_WRM. When the flag is False, every field stays Nothing and the box reads back
    ''' as invalid.
    ''' </summary>
    Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean
      m_Plane = Nothing
      m_X = Nothing
      m_Y = Nothing
      m_Z = Nothing
      ClearCaches()

      If iReader.ReadBoolean() Then
        m_Plane = iReader.ReadOnPlane
        m_X = iReader.ReadOnInterval()
        m_Y = iReader.ReadOnInterval()
        m_Z = iReader.ReadOnInterval()
      End If

      Return True
    End Function

    ''' <summary>
    ''' Stores the plane as origin, x axis and y axis, and each interval by its raw end values, so
    ''' decreasing intervals keep their direction.
    ''' </summary>
    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      writer.SetPlane("Plane", New GH_Plane(m_Plane.origin.x, m_Plane.origin.y, m_Plane.origin.z, m_Plane.xaxis.x, m_Plane.xaxis.y, m_Plane.xaxis.z, m_Plane.yaxis.x, m_Plane.yaxis.y, m_Plane.yaxis.z))
      writer.SetInterval1D("X", New GH_Interval1D(m_X.m_t(0), m_X.m_t(1)))
      writer.SetInterval1D("Y", New GH_Interval1D(m_Y.m_t(0), m_Y.m_t(1)))
      writer.SetInterval1D("Z", New GH_Interval1D(m_Z.m_t(0), m_Z.m_t(1)))
      Return True
    End Function

    ''' <summary>
    ''' Fields are nulled and caches cleared before reading. Read rebuilds the plane from the saved
    ''' origin and two axes, and its z axis follows from these.
    ''' </summary>
    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      m_Plane = Nothing
      m_X = Nothing
      m_Y = Nothing
      m_Z = Nothing
      ClearCaches()

      Dim pln As GH_Plane = reader.GetPlane("Plane")
      Dim xx As GH_Interval1D = reader.GetInterval1D("X")
      Dim yy As GH_Interval1D = reader.GetInterval1D("Y")
      Dim zz As GH_Interval1D = reader.GetInterval1D("Z")

      m_Plane = New OnPlane(New On3dPoint(pln.Origin.x, pln.Origin.y, pln.Origin.z), _
                            New On3dVector(pln.XAxis.x, pln.XAxis.y, pln.XAxis.z), _
                            New On3dVector(pln.YAxis.x, pln.YAxis.y, pln.YAxis.z))
      m_X = New OnInterval(xx.a, xx.b)
      m_Y = New OnInterval(yy.a, yy.b)
      m_Z = New OnInterval(zz.a, zz.b)
      Return True
    End Function

#End Region

    Public Overrides Function ToString() As String
      Return EH_DataConverter.FormatBox(Me)
    End Function


#Region " IEH_GeometryConversions "

    ''' <summary>
    ''' Area is zero whenever at least two sizes are zero, so line-like and point-like boxes yield
    ''' Nothing. The intervals are made increasing before any corners are taken.
    ''' </summary>
    Public Function BRep() As OnBrep
      If Me.Area = 0 Then Return Nothing 'Only points lead to no area.
      MakeIncreasing()

      ' With a non-zero area and a zero volume, exactly one size is normally zero. The box is then
      ' built as a single planar face from the four corners of the face that has extent.
      If Me.Volume = 0 Then
        '-- Degenerate Box, turns into plane due to rounding or zero radius.
        Dim pArr As On3dPoint() = New On3dPoint(3) {}
        If m_X.Length = 0 Then
          pArr(0) = Me.A
          pArr(1) = Me.D
          pArr(2) = Me.H
          pArr(3) = Me.E

        ElseIf m_Y.Length = 0 Then
          pArr(0) = Me.A
          pArr(1) = Me.B
          pArr(2) = Me.F
          pArr(3) = Me.E

        ElseIf m_Z.Length = 0 Then
          pArr(0) = Me.A
          pArr(1) = Me.B
          pArr(2) = Me.C
          pArr(3) = Me.D
        Else
          ' Reached only when the volume product is zero although no length is exactly zero, for
          ' example when very small sizes underflow.
          Return Nothing
        End If

        Return RhUtil.RhinoCreate1FaceBrepFromPoints(pArr)
      End If

      '-- Box as a solid
      Dim corners As On3dPoint() = New On3dPoint(7) {}
      corners(0) = Me.A
      corners(1) = Me.B
      corners(2) = Me.C
      corners(3) = Me.D
      corners(4) = Me.E
      corners(5) = Me.F
      corners(6) = Me.G
      corners(7) = Me.H
      Return OnUtil.ON_BrepBox(corners)
    End Function

    ''' <summary>
    ''' Each of the six faces gets its own four vertices, 24 in all, rather than sharing the 8
    ''' corners. This gives every face flat vertex normals. The constructor reserves 6 faces and 24
    ''' vertices, with vertex normals and no texture coordinates.
    ''' </summary>
    Public Function Mesh() As OnMesh
      Me.MakeIncreasing()

      Dim X As New OnMesh(6, 24, True, False)
      X.SetVertex(0, Me.A) : X.SetVertex(1, Me.B) : X.SetVertex(2, Me.C) : X.SetVertex(3, Me.D)
      ' The bottom face is wound D, C, B from A, against the corner order, so that its normal
      ' points away from the box along negative z.
      X.SetQuad(0, 0, 3, 2, 1)

      X.SetVertex(4, Me.A) : X.SetVertex(5, Me.B) : X.SetVertex(6, Me.F) : X.SetVertex(7, Me.E)
      X.SetQuad(1, 4, 5, 6, 7)

      X.SetVertex(8, Me.B) : X.SetVertex(9, Me.C) : X.SetVertex(10, Me.G) : X.SetVertex(11, Me.F)
      X.SetQuad(2, 8, 9, 10, 11)

      X.SetVertex(12, Me.C) : X.SetVertex(13, Me.D) : X.SetVertex(14, Me.H) : X.SetVertex(15, Me.G)
      X.SetQuad(3, 12, 13, 14, 15)

      X.SetVertex(16, Me.D) : X.SetVertex(17, Me.A) : X.SetVertex(18, Me.E) : X.SetVertex(19, Me.H)
      X.SetQuad(4, 16, 17, 18, 19)

      X.SetVertex(20, Me.E) : X.SetVertex(21, Me.H) : X.SetVertex(22, Me.G) : X.SetVertex(23, Me.F)
      ' The top face is wound E, F, G, H so that its normal points along positive z. The side
      ' faces are ordered to face outward when the intervals are increasing.
      X.SetQuad(5, 20, 23, 22, 21)
      X.ComputeVertexNormals()
      X.ComputeFaceNormals()
      Return X
    End Function

#End Region


#Region " Types.CastTo<Q> / CastFrom<Q> "

    ''' <summary>
    ''' All conversion logic is delegated to EH_DataConverter, which fills this box from the source
    ''' object.
    ''' </summary>
    Public Overrides Function CastFrom(ByVal source As Object) As Boolean
      Return EH_DataConverter.ToBox(source, Me)
    End Function

    Public Overrides Function CastTo(Of T)(ByRef target As T) As Boolean

      ' Matches when T is the Brep type or one of its base types. Referenced geometry is loaded
      ' first, and the cast fails when no Brep can be made.
      If GetType(T).IsAssignableFrom(EH_TypeLib.t_on_brep) Then
        If Not LoadGeometry() Then Return False
        Dim ptr As Object = Me.BRep
        If ptr Is Nothing Then Return False
        target = ptr
        Return True
      End If

      ' Same pattern for meshes. The mesh is built from the corners, reusing the Brep check's
      ' loading step.
      If GetType(T).IsAssignableFrom(EH_TypeLib.t_on_mesh) Then
        If Not LoadGeometry() Then Return False
        Dim ptr As Object = Me.Mesh
        If ptr Is Nothing Then Return False
        target = ptr
        Return True
      End If

      Return False
    End Function

#End Region

    ''' <summary>
    ''' Presents the owning box in a property grid. Each editable value is handed out in a wrapper
    ''' whose change callback clears the owner's proxy caches after an edit.
    ''' </summary>
    Public Class EH_BoxProxy
      Inherits EH_GooProxy(Of EH_Box)


      Public Sub New(ByVal Value As EH_Box)
        MyBase.New(Value)
      End Sub

#Region " ID & Status "

      <System.ComponentModel.Description("Object ID of referenced geometry")> _
      <System.ComponentModel.Category("Reference")> _
      <System.ComponentModel.DisplayName("Object ID")> _
      <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
      Public Property ObjectID() As String
        Get
          ' Shows the id only for referenced boxes, otherwise it shows "none".
          If Me.m_owner.IsReferencedGeometry Then
            Return String.Format("{0}", m_owner.ReferenceID)
          Else
            Return "none"
          End If
        End Get
        Set(ByVal value As String)
          ' Standalone boxes ignore edits. A string the Guid constructor rejects throws and is
          ' ignored, which leaves the id as it was.
          If Not Me.m_owner.IsReferencedGeometry Then Return
          Try
            Dim uu As New System.Guid(value)
            m_owner.ReferenceID = uu
            ' Clearing caches after the id changes makes the next LoadGeometry fetch the new
            ' object's bounding box.
            m_owner.ClearCaches()
          Catch ex As Exception
          End Try
        End Set
      End Property

#End Region

#Region " Dimensions "

      <System.ComponentModel.Description("Area of box")> _
      <System.ComponentModel.Category("Properties")> _
      Public ReadOnly Property Area() As String
        Get
          If Not Me.m_owner.IsValid Then Return "unset"
          ' Shown with three decimals and the document unit symbol squared. The volume uses the
          ' unit cubed.
          Return String.Format("{0:0.000} {1}²", Me.m_owner.Area, EH_DataConverter.RhinoUnitSymbol)
        End Get
      End Property

      <System.ComponentModel.Description("Volume of box")> _
      <System.ComponentModel.Category("Properties")> _
      Public ReadOnly Property Volume() As String
        Get
          If Not Me.m_owner.IsValid Then Return "unset"
          Return String.Format("{0:0.000} {1}³", Me.m_owner.Volume, EH_DataConverter.RhinoUnitSymbol)
        End Get
      End Property

      <System.ComponentModel.Description("Ratio of thickness vs. thinness")> _
      <System.ComponentModel.Category("Properties")> _
      Public ReadOnly Property Ratio() As String
        Get
          If Not m_owner.IsValid Then Return "unset"
          ' A box with any zero size reports infinity instead of dividing by zero. For sizes 2 x 4
          ' x 6 the ratio is 6 / 2, giving 3.00.
          If m_owner.MinDim = 0 Then Return (String.Format("{0}", Double.PositiveInfinity))
          Return (String.Format("{0:0.00}", (m_owner.MaxDim / m_owner.MinDim)))
        End Get
      End Property
#End Region

#Region " Geometry! "


      <System.ComponentModel.Description("Box base-plane origin")> _
      <System.ComponentModel.Category("Geometry")> _
      <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
      Public ReadOnly Property Origin() As EH_On3dPoint_Wrapper
        Get
          ' The wrapper is built around the plane's origin. Edits reach the owner through
          ' BasePlaneOriginChanged.
          Dim pl As OnPlane = m_owner.Plane
          Return New EH_On3dPoint_Wrapper( _
                pl.origin, _
                New EH_WrapperChanged(AddressOf Me.BasePlaneOriginChanged))
        End Get
      End Property

      ''' <summary>
      ''' Moving the origin directly leaves the plane's stored equation stale, so it is recomputed
      ''' before the cached transforms are dropped.
      ''' </summary>
      Private Sub BasePlaneOriginChanged(ByVal sender As EH_WrapperBase)
        Me.m_owner.Plane.UpdateEquation()
        Me.m_owner.ClearProxyCaches()
      End Sub

      <System.ComponentModel.Description("Box base-plane X-axis")> <System.ComponentModel.Category("Geometry")> <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
      Public ReadOnly Property XAxis() As EH_On3dVector_Wrapper
        Get
          Dim pl As OnPlane = Me.m_owner.Plane
          Return New EH_On3dVector_Wrapper( _
                pl.xaxis, _
                New EH_WrapperChanged(AddressOf Me.XAxisChanged))
        End Get
      End Property

      ''' <summary>
      ''' The new axis is passed to EH_OnPlaneModifier, which applies it to the owner's plane in
      ''' place. The cached transforms are then rebuilt on next use.
      ''' </summary>
      Protected Sub XAxisChanged(ByVal sender As EH_WrapperBase)
        Dim sndr As EH_On3dVector_Wrapper = DirectCast(sender, EH_On3dVector_Wrapper)
        EH_OnPlaneModifier.Set_X(Me.m_owner.Plane, sndr.InternalVector)
        Me.m_owner.ClearProxyCaches()
      End Sub

      <System.ComponentModel.Description("Box base-plane Y-axis")> _
      <System.ComponentModel.Category("Geometry")> _
      <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
      Public ReadOnly Property YAxis() As EH_On3dVector_Wrapper
        Get
          Dim pl As OnPlane = Me.m_owner.Plane
          Return New EH_On3dVector_Wrapper( _
                pl.yaxis, _
                New EH_WrapperChanged(AddressOf Me.YAxisChanged))
        End Get
      End Property

      Protected Sub YAxisChanged(ByVal sender As EH_WrapperBase)
        Dim sndr As EH_On3dVector_Wrapper = DirectCast(sender, EH_On3dVector_Wrapper)
        EH_OnPlaneModifier.Set_Y(Me.m_owner.Plane, sndr.InternalVector)
        Me.m_owner.ClearProxyCaches()
      End Sub

      <System.ComponentModel.Description("Box base-plane Z-axis")> _
      <System.ComponentModel.Category("Geometry")> _
      <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
      Public ReadOnly Property ZAxis() As EH_On3dVector_Wrapper
        Get
          Dim pl As OnPlane = Me.m_owner.Plane
          Return New EH_On3dVector_Wrapper( _
                pl.zaxis, _
                New EH_WrapperChanged(AddressOf Me.ZAxisChanged))
        End Get
      End Property

      Protected Sub ZAxisChanged(ByVal sender As EH_WrapperBase)
        Dim sndr As EH_On3dVector_Wrapper = DirectCast(sender, EH_On3dVector_Wrapper)
        EH_OnPlaneModifier.Set_Z(Me.m_owner.Plane, sndr.InternalVector)
        Me.m_owner.ClearProxyCaches()
      End Sub

      ''' <summary>
      ''' Shared by the three size wrappers. Interval edits change ProxyBox, so only the proxy
      ''' caches need clearing.
      ''' </summary>
      Private Sub SizeChanged(ByVal sender As EH_WrapperBase)
        Me.m_owner.ClearProxyCaches()
      End Sub

      <System.ComponentModel.DisplayName("X Size")> _
      <System.ComponentModel.Category("Dimensions")> _
      <System.ComponentModel.Description("Width of the box (dimension in base plane x-direction)")> _
      <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
      Public ReadOnly Property XSize() As EH_OnInterval_Wrapper
        Get
          ' Wraps the owner's live x interval, so edits in the grid resize the box directly.
          Return New EH_OnInterval_Wrapper(Me.m_owner.X, New EH_WrapperChanged(AddressOf Me.SizeChanged))
        End Get
      End Property

      <System.ComponentModel.DisplayName("Y Size")> _
      <System.ComponentModel.Category("Dimensions")> _
      <System.ComponentModel.Description("Depth of the box (dimension in base plane y-direction)")> _
      <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
      Public ReadOnly Property YSize() As EH_OnInterval_Wrapper
        Get
          Return New EH_OnInterval_Wrapper(Me.m_owner.Y, New EH_WrapperChanged(AddressOf Me.SizeChanged))
        End Get
      End Property

      <System.ComponentModel.Description("Height of the box (dimension in base plane z-direction)")> _
      <System.ComponentModel.Category("Dimensions")> _
      <System.ComponentModel.DisplayName("Z Size")> _
      <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
      Public ReadOnly Property ZSize() As EH_OnInterval_Wrapper
        Get
          Return New EH_OnInterval_Wrapper(Me.m_owner.Z, New EH_WrapperChanged(AddressOf Me.SizeChanged))
        End Get
      End Property

#End Region

    End Class

  End Class

End Namespace
