' Represents a 3D point that is either a plain coordinate or a reference into the active Rhino
' document: a point object, a position on a curve or Brep edge, or a uv position on a Brep face.
' It also lets users pick such points interactively. The reference record is the lasting state,
' while the coordinate acts as a cache: ClearCaches drops it and LoadGeometry rebuilds it by
' looking up the referenced object and evaluating the record against it. Geometric edits such as
' Transform and Translate first load the coordinate and then discard the reference, so the point
' becomes a plain coordinate. Two serializers persist both parts, the binary one as a flag-led
' sequence and the XML one as optional named items. The shared GetPoint loop drives the nested
' getter classes and option prompts, dispatching on the most recently used algorithm kept in an
' argument object, and the nested proxy exposes the same state to a property grid.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Imports RMA.OpenNURBS
Imports RMA.Rhino

Imports Grasshopper.Archive
Imports Grasshopper.Display
Imports Grasshopper.GUI
Imports Grasshopper.Kernel.Expressions
Imports Grasshopper.Kernel.Utility
Imports Grasshopper.Plugin

Namespace Kernel.Types

  ''' <summary>
  ''' Two fields carry all state. When m_RefData is present with a type other than coordinate or
  ''' unset, it is authoritative and m_Point is only a cached evaluation of it. With no record,
  ''' m_Point alone is the value. ReferenceType reports unset when both are Nothing and coordinate
  ''' when only the point exists, so callers never need to test the fields directly.
  ''' </summary>
  Public Class EH_Point
    Implements IEH_GeometricGoo

#Region "private variables"
    ''' <summary>
    ''' Literal or cached coordinate. Nothing means either that no value was ever set or that a
    ''' referenced point's cache was cleared and waits for LoadGeometry to re-evaluate it.
    ''' </summary>
    Protected m_Point As On3dPoint
    ''' <summary>
    ''' Reference record holding type, document object id, component index and two parameter slots;
    ''' Nothing for plain coordinates.
    ''' </summary>
    Protected m_RefData As EH_PointRefData
#End Region

#Region "constructors"
    ''' <summary>
    ''' Leaves both fields Nothing, so the new instance reports ReferenceType unset and IsValid
    ''' False until something is assigned.
    ''' </summary>
    Sub New()
    End Sub
    Sub New(ByVal nx As Double, ByVal ny As Double, ByVal nz As Double)
      m_Point = New On3dPoint(nx, ny, nz)
    End Sub
    ''' <summary>
    ''' Copy constructor: each part that is present is rebuilt as a new object, so later edits to
    ''' this instance's fields do not replace iOther's. Because iOther is dereferenced directly, a
    ''' Nothing argument throws here, unlike Set, which accepts Nothing.
    ''' </summary>
    Sub New(ByVal iOther As EH_Point)
      If (iOther.m_Point IsNot Nothing) Then m_Point = New On3dPoint(iOther.m_Point)
      If (iOther.m_RefData IsNot Nothing) Then m_RefData = New EH_PointRefData(iOther.m_RefData)
    End Sub
    '---
    Public Sub [Set](ByVal iother As EH_Point)

      ' Both fields are cleared first, so a Nothing argument, or an argument that lacks one of the
      ' two parts, leaves no stale data behind.
      m_Point = Nothing
      m_RefData = Nothing

      If (iother Is Nothing) Then Exit Sub

      If (Not iother.m_Point Is Nothing) Then
        m_Point = New On3dPoint(iother.m_Point)
      End If

      If (Not iother.m_RefData Is Nothing) Then
        m_RefData = New EH_PointRefData(iother.m_RefData)
      End If

    End Sub
    ''' <summary>
    ''' Turns this instance into a plain coordinate built from iother, dropping any reference
    ''' record; a Nothing argument leaves the instance unset.
    ''' </summary>
    Public Sub [Set](ByVal iother As IOn3dPoint)
      m_Point = Nothing
      m_RefData = Nothing
      If (iother Is Nothing) Then Exit Sub
      m_Point = New On3dPoint(iother)
    End Sub
#End Region

#Region "operators"
    ''' <summary>
    ''' Goes through the Point property, so converting a referenced point may query the active
    ''' document and yields Nothing when the reference cannot be evaluated.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal [in] As EH_Point) As On3dPoint
      If ([in] Is Nothing) Then Return Nothing
      Return [in].Point
    End Operator
#End Region

#Region "IGH_Goo Members"
    ''' <summary>
    ''' Both interface duplicates route through DuplicatePointGeometry, so every copy is produced by
    ''' the copy constructor and owns its own point and record objects.
    ''' </summary>
    Public Function Duplicate() As IEH_Goo Implements IEH_GeometricGoo.Duplicate
      Return DuplicatePointGeometry()
    End Function
    Public Function DuplicateGeometry() As IEH_GeometricGoo Implements IEH_GeometricGoo.DuplicateGeometry
      Return DuplicatePointGeometry()
    End Function
    Public Function DuplicatePointGeometry() As EH_Point
      Return New EH_Point(Me)
    End Function
    Public Sub CreateFromCoordinate(ByVal pt As IOn3dPoint)
      [Set](pt)
    End Sub
    ''' <summary>
    ''' Only the reference record is replaced; the following ClearCaches drops any previous
    ''' coordinate because the new type is point_object, so the location is read from the document
    ''' on the next LoadGeometry. Index -1 and zero parameters mark a whole point object, which
    ''' LoadGeometry accepts.
    ''' </summary>
    Public Sub CreateFromPointObject(ByVal id As Guid)
      Dim rdata As New EH_PointRefData
      rdata.m_RefType = EH_PointRefType.point_object
      rdata.m_RefIndex = -1
      rdata.m_RefID = id
      rdata.m_RefParam(0) = 0.0
      rdata.m_RefParam(1) = 0.0
      m_RefData = rdata
      ClearCaches()
    End Sub
    ''' <summary>
    ''' A free curve is stored as an edge reference with index -1; ReferencesCurve and
    ''' ReferencesEdge later tell the two apart by the sign of that index.
    ''' </summary>
    Public Sub CreateFromCurveRatio(ByVal crv_id As Guid, ByVal crv As IOnCurve, ByVal t As Double)
      CreateFromEdgeRatio(crv_id, crv, -1, t)
    End Sub
    Public Sub CreateFromCurveDistance(ByVal crv_id As Guid, ByVal crv As IOnCurve, ByVal t As Double, ByVal bFromStart As Boolean)
      CreateFromEdgeDistance(crv_id, crv, -1, t, bFromStart)
    End Sub
    ''' <summary>
    ''' The parameter t goes into the record through SetCurveParam together with the supplied curve.
    ''' When LoadGeometry resolves the reference, e_index selects the edge in the Brep's edge list,
    ''' while -1 means brp_id names a standalone curve object instead.
    ''' </summary>
    Public Sub CreateFromEdgeRatio(ByVal brp_id As Guid, ByVal edge As IOnCurve, ByVal e_index As Integer, ByVal t As Double)
      Dim rdata As New EH_PointRefData
      rdata.m_RefType = EH_PointRefType.curve_ratio
      rdata.m_RefIndex = e_index
      rdata.m_RefID = brp_id
      rdata.SetCurveParam(edge, t)
      rdata.m_RefParam(1) = 0.0 ' Ratios on edges should always represent a point in Brep space.
      '----------------------------------------------------------
      m_RefData = rdata
      ClearCaches()
    End Sub
    ''' <summary>
    ''' Defaults to measuring from the curve end and switches to curve_dist_start when bFromStart is
    ''' True. Otherwise it matches CreateFromEdgeRatio, including the -1 index convention for free
    ''' curves and the cache drop at the end.
    ''' </summary>
    Public Sub CreateFromEdgeDistance(ByVal brp_id As Guid, ByVal edge As IOnCurve, ByVal e_index As Integer, ByVal t As Double, ByVal bFromStart As Boolean)
      Dim rdata As New EH_PointRefData
      rdata.m_RefType = EH_PointRefType.curve_dist_end
      If (bFromStart) Then rdata.m_RefType = EH_PointRefType.curve_dist_start
      rdata.m_RefID = brp_id
      rdata.m_RefIndex = e_index
      rdata.SetCurveParam(edge, t)
      rdata.m_RefParam(1) = 0.0 ' Distances on edges should always represent a point in Brep space.
      '----------------------------------------------------------------------------------------------
      m_RefData = rdata
      ClearCaches()
    End Sub
    ''' <summary>
    ''' f_index selects the face in the Brep's face list, and u and v are stored through
    ''' SetSurfaceParam using srf. ReferenceSurface later resolves that same index against the Brep
    ''' found by brp_id.
    ''' </summary>
    Public Sub CreateFromSurfaceParam(ByVal brp_id As Guid, ByVal f_index As Integer, ByVal srf As OnSurface, ByVal u As Double, ByVal v As Double)
      Dim rdata As New EH_PointRefData
      rdata.m_RefType = EH_PointRefType.srf_param
      rdata.m_RefIndex = f_index
      rdata.m_RefID = brp_id
      rdata.SetSurfaceParam(srf, u, v)
      m_RefData = rdata
      ClearCaches()
    End Sub
    ''' <summary>
    ''' Creates the property-grid proxy defined at the end of this class, wrapping this instance as
    ''' its owner.
    ''' </summary>
    Public Function EmitProxy() As IEH_GooProxy Implements IEH_Goo.EmitProxy
      Return New EH_PointProxy(Me)
    End Function
    Public Overrides Function ToString() As String
      Return EH_DataConverter.FormatPoint(Me)
    End Function
    Public ReadOnly Property TypeDescription() As String Implements IEH_Goo.TypeDescription
      Get
        Return "3D Point coordinate"
      End Get
    End Property
    Public ReadOnly Property TypeName() As String Implements IEH_Goo.TypeName
      Get
        Return "Point"
      End Get
    End Property

#End Region

#Region "methods"
    Public Function ShowReferenceDialog() As DialogResult
      Return ShowReferenceDialog(Nothing)
    End Function
    ''' <summary>
    ''' Coordinates and unset points have no reference parameters to edit, so no dialog is shown and
    ''' DialogResult.None comes back. Every referenced type opens the same editor loaded from this
    ''' point, and the Using block disposes the editor whatever the dialog returns.
    ''' </summary>
    Public Function ShowReferenceDialog(ByVal owner As IWin32Window) As DialogResult
      If (Me.ReferenceType() = EH_PointRefType.coordinate) Then Return DialogResult.None ' Never show dialogs for points defined as coordinates.
      If (Me.ReferenceType() = EH_PointRefType.unset) Then Return DialogResult.None

      Using box_editor As New EH_PointCurveParamEditor
        box_editor.LoadPoint(Me)
        If (owner Is Nothing) Then
          Return box_editor.ShowDialog()
        Else
          Return box_editor.ShowDialog(owner)
        End If
      End Using

    End Function
    ''' <summary>
    ''' Creates an empty record only when none exists, so callers can then write single record
    ''' fields without wiping the ones already set.
    ''' </summary>
    Public Sub EnsureReferenceData()
      If (m_RefData IsNot Nothing) Then Exit Sub
      m_RefData = New EH_PointRefData
    End Sub
#End Region

#Region "reference data access"
    '------------------------------------------------------------------
    Public Property ReferenceData() As EH_PointRefData
      Get
        Return m_RefData
      End Get
      Set(ByVal value As EH_PointRefData)
        m_RefData = value
      End Set
    End Property
    ''' <summary>
    ''' Returning -1 without a record matches the free-curve and whole-point-object convention, so a
    ''' coordinate never looks like an edge or face reference.
    ''' </summary>
    Public Function ReferenceIndex() As Integer
      If (m_RefData Is Nothing) Then Return -1
      Return m_RefData.m_RefIndex
    End Function
    Public Sub ReferenceIndex(ByVal new_index As Integer)
      EnsureReferenceData()
      m_RefData.m_RefIndex = new_index
    End Sub
    ''' <summary>
    ''' index picks the parameter slot, 0 or 1. Without a record both slots read as 0.0 instead of
    ''' failing.
    ''' </summary>
    Public Function ReferenceParam(ByVal index As Integer) As Double
      If (m_RefData Is Nothing) Then Return 0.0
      Return m_RefData.m_RefParam(index)
    End Function
    ''' <summary>
    ''' Writing a parameter creates a record first if needed; a freshly created record keeps the
    ''' type its constructor gives it until ReferenceType is set.
    ''' </summary>
    Public Sub ReferenceParam(ByVal index As Integer, ByVal new_param As Double)
      EnsureReferenceData()
      m_RefData.m_RefParam(index) = new_param
    End Sub
    Public Sub SetReferenceParams(ByVal u As Double, ByVal v As Double)
      EnsureReferenceData()
      m_RefData.m_RefParam(0) = u
      m_RefData.m_RefParam(1) = v
    End Sub
    '--
    Public Function ReferencesEdge() As Boolean
      ' True only for the three curve-based types with a non-negative index, meaning the index
      ' points into a Brep's edge list.
      Select Case ReferenceType()
        Case EH_PointRefType.curve_ratio, EH_PointRefType.curve_dist_start, EH_PointRefType.curve_dist_end
          Return (ReferenceIndex() >= 0)
        Case Else
          Return False
      End Select
    End Function
    ''' <summary>
    ''' Complement of ReferencesEdge within the curve types: a negative index means the reference id
    ''' names a standalone curve object. For point, surface, coordinate and unset types both
    ''' functions return False.
    ''' </summary>
    Public Function ReferencesCurve() As Boolean
      Select Case ReferenceType()
        Case EH_PointRefType.curve_ratio, EH_PointRefType.curve_dist_start, EH_PointRefType.curve_dist_end
          Return (ReferenceIndex() < 0)
        Case Else
          Return False
      End Select
    End Function
    ''' <summary>
    ''' Without a record, the type is derived from whether a coordinate exists. With a record, its
    ''' stored type is returned even when it says coordinate or unset.
    ''' </summary>
    Public Function ReferenceType() As EH_PointRefType
      If (m_RefData Is Nothing) Then
        If (m_Point Is Nothing) Then Return EH_PointRefType.unset
        Return EH_PointRefType.coordinate
      End If
      Return m_RefData.m_RefType
    End Function
    ''' <summary>
    ''' Choosing coordinate or unset discards the whole record, so later reads derive the type from
    ''' m_Point alone. Any other type keeps the record's id, index and parameters and changes only
    ''' its type, creating an empty record first when none exists.
    ''' </summary>
    Public Sub ReferenceType(ByVal new_type As EH_PointRefType)
      If ((new_type = EH_PointRefType.coordinate) Or (new_type = EH_PointRefType.unset)) Then
        m_RefData = Nothing
      Else
        EnsureReferenceData()
        m_RefData.m_RefType = new_type
      End If
    End Sub
    ''' <summary>
    ''' A record counts as a reference only when its type is a real reference kind and it carries a
    ''' non-empty document id. The proxy uses this test to decide whether its reference fields show
    ''' values.
    ''' </summary>
    Public ReadOnly Property IsReferencedGeometry() As Boolean Implements IEH_GeometricGoo.IsReferencedGeometry
      Get
        If (m_RefData Is Nothing) Then Return False
        If (m_RefData.m_RefType = EH_PointRefType.coordinate) Then Return False
        If (m_RefData.m_RefType = EH_PointRefType.unset) Then Return False
        Return (m_RefData.m_RefID <> Guid.Empty)
      End Get
    End Property
    Public Property ReferenceID() As Guid Implements IEH_GeometricGoo.ReferenceID
      Get
        If (m_RefData Is Nothing) Then Return Guid.Empty
        Return m_RefData.m_RefID
      End Get
      Set(ByVal value As Guid)
        ' An empty id never creates a record; it only blanks an existing one. Assigning Guid.Empty
        ' to a coordinate point therefore leaves it without reference data, while any other id
        ' creates a record if needed.
        If (value = Guid.Empty) Then
          If (m_RefData IsNot Nothing) Then m_RefData.m_RefID = Guid.Empty
        Else
          EnsureReferenceData()
          m_RefData.m_RefID = value
        End If
      End Set
    End Property
#End Region

#Region "reference geometry enabling"
    '-----------------------------------------------------------------------------------
    Public ReadOnly Property IsGeometryLoaded() As Boolean Implements IEH_GeometricGoo.IsGeometryLoaded
      Get
        ' Reports only whether a coordinate is held right now; it does not try to resolve the
        ' reference.
        Return (m_Point IsNot Nothing)
      End Get
    End Property
    ''' <summary>
    ''' Lazy evaluation: a held m_Point is returned as is. Otherwise the referenced object is looked
    ''' up in the active document and evaluated according to the record's type. The result stays
    ''' cached in m_Point until ClearCaches, Read, Read_WRM or a Create method drops it. Returns
    ''' False when there is no record, the object is missing, or its kind does not match the type.
    ''' </summary>
    Public Function LoadGeometry() As Boolean Implements IEH_GeometricGoo.LoadGeometry
      If (m_Point IsNot Nothing) Then Return True

      '-------------------------------------------------------------
      ' All follow cases require an IRhinoObject...
      '-------------------------------------------------------------
      If (m_RefData Is Nothing) Then Return False
      ' Every referenced type needs the document object, so this single lookup serves all branches
      ' of the Select below.
      Dim active_ref As IRhinoObject = (RhUtil.RhinoApp.ActiveDoc.LookupObject(ReferenceID))
      If (active_ref Is Nothing) Then Return False
      '---------------------------------------------------------------------
      Select Case ReferenceType()
        Case EH_PointRefType.point_object
          ' Point references accept index 0, which the legacy Read_WRM path writes, and -1, which
          ' CreateFromPointObject writes. A larger index falls out of the Select and the load
          ' fails.
          If (ReferenceIndex() <= 0) Then
            ' The object must really be a point object. If the id now names an object of another
            ' kind, the load fails instead of casting.
            If (Not active_ref.IsKindOf(MRhinoPointObject.m_CRhinoPointObject_class_id)) Then Return False
            Dim pointref As IRhinoPointObject = _
                MRhinoPointObject.ConstCast(active_ref)
            m_Point = New On3dPoint(pointref.Point().point)
            Return True
          End If
          '----------------------------------------------------------------------------
        Case EH_PointRefType.curve_ratio, EH_PointRefType.curve_dist_start, EH_PointRefType.curve_dist_end
          ' ReferenceCurve resolves either a curve object or a Brep edge depending on the index
          ' sign; EvCurve on the record then turns the stored parameter into a location.
          Dim refcurve As IOnCurve = ReferenceCurve(active_ref)
          If (refcurve Is Nothing) Then Return False
          ' If EvCurve yields Nothing, the load reports failure and the cache stays empty, so the
          ' next access retries the evaluation.
          m_Point = m_RefData.EvCurve(refcurve)
          Return (Not m_Point Is Nothing)
          '----------------------------------------------------------------------------
        Case EH_PointRefType.srf_param
          ' Faces are resolved only through a Brep object and the record's face index; EvSurface
          ' then evaluates the stored uv parameters on that face.
          Dim refsrf As IOnSurface = ReferenceSurface(active_ref)
          If (refsrf Is Nothing) Then Return False
          m_Point = m_RefData.EvSurface(refsrf)
          Return (Not m_Point Is Nothing)
          '----------------------------------------------------------------------------
      End Select
      ' Reached for records typed unset or coordinate, and for point records with an index above
      ' zero.
      Return False
    End Function
    ''' <summary>
    ''' Convenience overload that does its own document lookup; an empty id or a missing object
    ''' returns Nothing instead of failing.
    ''' </summary>
    Public Function ReferenceCurve() As IOnCurve
      If (ReferenceID = Guid.Empty) Then Return Nothing
      Dim active_ref As IRhinoObject = (RhUtil.RhinoApp.ActiveDoc.LookupObject(ReferenceID))
      If (active_ref Is Nothing) Then Return Nothing
      Return ReferenceCurve(active_ref)
    End Function
    ''' <summary>
    ''' Returns the curve object's geometry for a negative index, or the indexed edge of the Brep
    ''' for a non-negative one. Any mismatch between object kind and index sign, or an index beyond
    ''' the edge count, yields Nothing. For example, index 3 on a Brep with 3 edges fails the count
    ''' test because valid indices run from 0 to 2.
    ''' </summary>
    Public Function ReferenceCurve(ByVal ref As IRhinoObject) As IOnCurve
      '----------------------------------------------------------------
      ' Only allow [curve_**** cases, as active object might be a Brep.
      '----------------------------------------------------------------
      Select Case ReferenceType()
        Case EH_PointRefType.curve_ratio, EH_PointRefType.curve_dist_start, EH_PointRefType.curve_dist_end
          If (ReferenceIndex() < 0) Then
            If (Not ref.IsKindOf(MRhinoCurveObject.m_CRhinoCurveObject_class_id)) Then Return Nothing
            Dim objref As IRhinoCurveObject = _
                MRhinoCurveObject.ConstCast(ref)
            If (objref Is Nothing) Then Return Nothing
            Return objref.Curve()
          Else
            If (Not ref.IsKindOf(MRhinoBrepObject.m_CRhinoBrepObject_class_id)) Then Return Nothing
            Dim objref As IRhinoBrepObject = _
                MRhinoBrepObject.ConstCast(ref)
            If (objref Is Nothing) Then Return Nothing
            Dim topoBrep As IOnBrep = objref.Brep()
            If (topoBrep Is Nothing) Then Return Nothing
            If (ReferenceIndex() >= topoBrep.m_E.Count) Then Return Nothing
            Return topoBrep.m_E(ReferenceIndex())
          End If
        Case Else
          Return Nothing
      End Select
    End Function
    Public Function ReferenceSurface() As IOnBrepFace
      If (ReferenceID = Guid.Empty) Then Return Nothing
      Dim ref As IRhinoObject = (RhUtil.RhinoApp.ActiveDoc.LookupObject(ReferenceID))
      If (ref Is Nothing) Then Return Nothing
      Return ReferenceSurface(ref)
    End Function
    ''' <summary>
    ''' Accepts only srf_param records whose non-negative index lies within the Brep's face list.
    ''' The index written by CreateFromSurfaceParam or by the surface getter is used directly as the
    ''' face position.
    ''' </summary>
    Public Function ReferenceSurface(ByVal ref As IRhinoObject) As IOnBrepFace
      If (ReferenceType() <> EH_PointRefType.srf_param) Then Return Nothing
      If (ReferenceIndex() < 0) Then Return Nothing
      If (Not ref.IsKindOf(MRhinoBrepObject.m_CRhinoBrepObject_class_id)) Then Return Nothing
      Dim objref As IRhinoBrepObject = MRhinoBrepObject.ConstCast(ref)
      If (objref Is Nothing) Then Return Nothing
      Dim topoBrep As IOnBrep = objref.Brep()
      If (topoBrep Is Nothing) Then Return Nothing
      If (ReferenceIndex() >= topoBrep.m_F.Count) Then Return Nothing
      Return topoBrep.m_F(ReferenceIndex())
    End Function
#End Region

#Region "geometric functions"

    ''' <summary>
    ''' Drops m_Point only when it is a cached evaluation, that is when a record exists whose type
    ''' is not coordinate; a plain coordinate is the value itself and must survive. Every place that
    ''' changes reference parameters calls this, so LoadGeometry recomputes the location on the next
    ''' access.
    ''' </summary>
    Public Sub ClearCaches() Implements IEH_GeometricGoo.ClearCaches
      If (m_RefData Is Nothing) Then Exit Sub
      If (m_Point Is Nothing) Then Exit Sub
      If (m_RefData.m_RefType = EH_PointRefType.coordinate) Then Exit Sub
      '-----------------------------------------------------------------------
      m_Point = Nothing
    End Sub

    ''' <summary>
    ''' Loads the geometry first, so the box may come from the document. The box is degenerate, with
    ''' minimum and maximum both at the point, and Nothing is returned when the point cannot be
    ''' resolved.
    ''' </summary>
    Public Function CalculateBoundingBox() As OnBoundingBox Implements IEH_GeometricGoo.CalculateBoundingBox
      If (Not LoadGeometry()) Then Return Nothing
      '-----------------------------------------------
      Dim bbox As OnBoundingBox
      bbox = New OnBoundingBox(m_Point, m_Point)
      Return bbox
    End Function
    '--------------------------------------------------------------------------------
    Public ReadOnly Property Boundingbox() As OnBoundingBox Implements IEH_GeometricGoo.Boundingbox
      Get
        ' Recomputed on every read; a document lookup happens only when no coordinate is currently
        ' cached.
        Return CalculateBoundingBox()
      End Get
    End Property
    ''' <summary>
    ''' Mutates this instance and returns it rather than a copy. A point that cannot be resolved
    ''' comes back unchanged with its reference still attached.
    ''' </summary>
    Public Function Transform(ByVal xForm As IOnXform) As IEH_GeometricGoo Implements IEH_GeometricGoo.Transform
      If (Not LoadGeometry()) Then Return Me
      '----------------------------------------------
      m_Point.Transform(xForm)
      m_RefData = Nothing ' Reference data no longer relates to object.
      Return Me
    End Function
    Public Function Morph(ByVal xMorph As IOnSpaceMorph) As IEH_GeometricGoo Implements IEH_GeometricGoo.Morph
      ' IsValid calls LoadGeometry, so the morph works on the resolved location. Afterwards the
      ' instance holds a plain coordinate.
      If (Not IsValid()) Then Return Nothing
      '---------------------------------------------
      m_Point = xMorph.MorphPoint(m_Point)
      m_RefData = Nothing ' Reference data no longer relates to object.
      Return Nothing
    End Function
    ''' <summary>
    ''' Same pattern as Transform: load, move in place by vMove, then detach from the reference. A
    ''' point that cannot be resolved is left untouched.
    ''' </summary>
    Public Sub Translate(ByVal vMove As IOn3dVector) Implements IEH_GeometricGoo.Translate
      If (Not LoadGeometry()) Then Exit Sub
      '-----------------------------------
      m_Point += vMove
      m_RefData = Nothing ' Reference data no longer relates to object.
    End Sub
    '------------------------------------------------------------
    Public ReadOnly Property IsValid() As Boolean Implements IEH_Goo.IsValid
      Get
        ' Valid means the location can be obtained now. A referenced point whose document object
        ' was deleted reads as invalid, and reading this property can fill the cache as a side
        ' effect.
        LoadGeometry()
        Return (Not m_Point Is Nothing)
      End Get
    End Property

#End Region

#Region "geometric transofrmations"

    ''' <summary>
    ''' A NaN argument means keep the current component, or use 0 when there is no point yet. For
    ''' example, on (1, 2, 3), SetPoint(z:=5) gives (1, 2, 5), and on an empty point SetPoint(x:=4)
    ''' gives (4, 0, 0). The record is always discarded afterwards, so the result is a plain
    ''' coordinate, and an actual NaN component cannot be stored through this overload.
    ''' </summary>
    Public Sub SetPoint(Optional ByVal x As Double = Double.NaN, _
                       Optional ByVal y As Double = Double.NaN, _
                       Optional ByVal z As Double = Double.NaN)
      If (Double.IsNaN(x)) Then
        If (m_Point Is Nothing) Then
          x = 0
        Else
          x = m_Point.x
        End If
      End If
      If (Double.IsNaN(y)) Then
        If (m_Point Is Nothing) Then
          y = 0
        Else
          y = m_Point.y
        End If
      End If
      If (Double.IsNaN(z)) Then
        If (m_Point Is Nothing) Then
          z = 0
        Else
          z = m_Point.z
        End If
      End If
      m_Point = New On3dPoint(x, y, z)
      ReferenceData = Nothing
    End Sub
    ''' <summary>
    ''' A Nothing argument clears only the coordinate and leaves any record in place. Otherwise the
    ''' components go through the NaN-aware overload, which also removes the record.
    ''' </summary>
    Public Sub SetPoint(ByVal pt As IOn3dPoint)
      If (pt Is Nothing) Then
        m_Point = Nothing
      Else
        SetPoint(pt.x, pt.y, pt.z)
      End If
    End Sub
    ''' <summary>
    ''' Reading this property resolves the reference when needed, so it may touch the active
    ''' document and returns Nothing for unset or unresolvable points.
    ''' </summary>
    Public ReadOnly Property Point() As On3dPoint
      Get
        LoadGeometry()
        Return m_Point
      End Get
    End Property

#End Region

#Region "I/O osnap geometry to and from Rhino"

    ''' <summary>
    ''' Adds a new point object at the resolved location. When no attributes are supplied, a fresh
    ''' attribute set reset by Default is used. Returns Nothing without touching the document if the
    ''' location cannot be resolved.
    ''' </summary>
    Public Function AddToDocument(ByVal iDoc As MRhinoDoc, Optional ByVal obj_att As IRhinoObjectAttributes = Nothing) As IRhinoObject Implements IEH_GeometricGoo.AddToDocument
      If (Not LoadGeometry()) Then Return Nothing
      '----------------------------------------------------------
      If (obj_att Is Nothing) Then
        '----------------------------------------------------
        Dim att As New MRhinoObjectAttributes
        att.Default()
        obj_att = att
      End If
      '----------------------------------------------------------
      Return iDoc.AddPointObject(Me.Point, obj_att)
    End Function

    ''' <summary>
    ''' Binary layout: a Boolean telling whether reference data follows, then a point, then, only
    ''' when the flag is True, the id, the type as Int32, the index as Int32 and both parameters as
    ''' doubles. A missing coordinate is written as the origin so the layout stays fixed. Read_WRM
    ''' reads the fields back in exactly this order.
    ''' </summary>
    Public Function Write_WRM(ByVal iWriter As IEH_ArchiveWriter) As Boolean Implements IEH_GeometricGoo.Write_WRM

      If (m_RefData Is Nothing) Then
        '--------------------------------------------------
        ' I think in this situation, we're looking at
        ' disposable memory, pick a default in-memory value
        ' and continue on.
        '--------------------------------------------------
        iWriter.WriteBoolean(False)
        If (m_Point Is Nothing) Then
          iWriter.Archive.AddMessage( _
              "EH_PointGeometry has neither a coordinate nor reference data. It may have been disposed.", _
              EH_ArchiveMessageLevel.Error)
          iWriter.WriteOn3dPoint(New On3dPoint(0.0, 0.0, 0.0))
        Else
          iWriter.WriteOn3dPoint(m_Point)
        End If
      Else
        iWriter.WriteBoolean(True)
        ' For references without a cached location the origin is written as a placeholder.
        ' Read_WRM drops that point again through ClearCaches for every type except coordinate, so
        ' it does not become the value of a referenced point.
        If (m_Point Is Nothing) Then
          iWriter.WriteOn3dPoint(New On3dPoint(0.0, 0.0, 0.0))
        Else
          iWriter.WriteOn3dPoint(m_Point)
        End If
        iWriter.WriteGuid(m_RefData.m_RefID)
        iWriter.WriteInt32(m_RefData.m_RefType)
        iWriter.WriteInt32(m_RefData.m_RefIndex)
        iWriter.WriteDouble(m_RefData.m_RefParam(0))
        iWriter.WriteDouble(m_RefData.m_RefParam(1))
      End If

      Return True
    End Function
    ''' <summary>
    ''' Mirrors Write_WRM for current archives. Archives older than the version passed to CompareTo
    ''' used a shorter layout: a flag followed either by a point object id or by a coordinate.
    ''' </summary>
    Public Function Read_WRM(ByVal iReader As IEH_ArchiveReader) As Boolean Implements IEH_GeometricGoo.Read_WRM

      ' Blanks any existing id and drops a cached evaluation before reading, so a reused instance
      ' does not carry these into the branches below.
      ReferenceID = Guid.Empty
      ClearCaches()

      If (iReader.Archive.Version.CompareTo(0, 3, 3) = EH_VersionComparison.IAmOlder) Then
        ' The legacy reference stored only the id, so the record is rebuilt as a whole point
        ' object with index 0 and zero parameters, a combination LoadGeometry accepts.
        If (iReader.ReadBoolean()) Then
          EnsureReferenceData()
          m_RefData.m_RefType = EH_PointRefType.point_object
          m_RefData.m_RefIndex = 0
          m_RefData.m_RefParam(0) = 0.0
          m_RefData.m_RefParam(1) = 0.0
          m_RefData.m_RefID = iReader.ReadGUID
        Else
          m_RefData = Nothing
          m_Point = iReader.ReadOn3dPoint()
        End If
      ElseIf (iReader.ReadBoolean()) Then
        ' SetPoint discards the record, so it must run before EnsureReferenceData; reversing the
        ' two would lose the reference fields read next.
        SetPoint(iReader.ReadOn3dPoint)
        EnsureReferenceData()
        m_RefData.m_RefID = iReader.ReadGUID
        Try ' In case we're reading a reference type we don't yet recognize...
          m_RefData.m_RefType = iReader.ReadInt32
        Catch ex As Exception
          iReader.Archive.AddMessage("EH_PointGeometry failed to propery deserialize itself.", EH_ArchiveMessageLevel.Error)
          iReader.Archive.AddMessage("This is most likely a forward compatability problem.", EH_ArchiveMessageLevel.Error)
          ' An unreadable type falls back to point_object so the instance still carries a
          ' reference record, and the problem is reported to the archive instead of being thrown.
          m_RefData.m_RefType = EH_PointRefType.point_object
        End Try
        m_RefData.m_RefIndex = iReader.ReadInt32
        m_RefData.m_RefParam(0) = iReader.ReadDouble()
        m_RefData.m_RefParam(1) = iReader.ReadDouble()
      Else
        SetPoint(iReader.ReadOn3dPoint)
      End If

      ' This final cache drop makes each referenced point re-evaluate from the document instead of
      ' using the coordinate stored in the archive.
      ClearCaches()
      '-----------------------------------------
      Return True
    End Function
#End Region

#Region "I/O osnap geometry to and from .gh"

    ''' <summary>
    ''' XML layout: an optional Coordinate item and an optional ReferenceData chunk, each written
    ''' only when the matching field exists. Read tests for both before reading. The reference type
    ''' is stored as a name rather than a number.
    ''' </summary>
    Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements GH_IO.Serialization.GH_ISerializable.Write

      writer.AddComment("EH_Point only stores data which exists, test the existence of data fields prior to reading.")

      '----------------------------------------
      ' Write coordinates to XML file.
      '----------------------------------------
      If (Not m_Point Is Nothing) Then
        writer.SetPoint3D("Coordinate", New GH_IO.Types.GH_Point3D(m_Point.x, m_Point.y, m_Point.z))
      End If

      '-------------------------------------
      ' Write reference data to XML file.
      '-------------------------------------
      If (Not m_RefData Is Nothing) Then

        Dim refwriter As GH_IO.Serialization.GH_IWriter = _
            writer.CreateChunk("ReferenceData")

        refwriter.SetGuid("RefID", m_RefData.m_RefID)
        refwriter.SetInt32("RefIndex", m_RefData.m_RefIndex)
        refwriter.SetDouble("RefParam", 0, m_RefData.m_RefParam(0))
        refwriter.SetDouble("RefParam", 1, m_RefData.m_RefParam(1))

        ' The names differ from the enum names for the distance and surface types (curve_start,
        ' curve_end, surface_parameter). Read maps these same strings back, so both tables must
        ' change together.
        Select Case m_RefData.m_RefType
          Case EH_PointRefType.unset
            refwriter.SetString("RefType", "unset")
          Case EH_PointRefType.coordinate
            refwriter.SetString("RefType", "coordinate")
          Case EH_PointRefType.point_object
            refwriter.SetString("RefType", "point_object")
          Case EH_PointRefType.curve_ratio
            refwriter.SetString("RefType", "curve_ratio")
          Case EH_PointRefType.curve_dist_start
            refwriter.SetString("RefType", "curve_start")
          Case EH_PointRefType.curve_dist_end
            refwriter.SetString("RefType", "curve_end")
          Case EH_PointRefType.srf_param
            refwriter.SetString("RefType", "surface_parameter")
          Case Else
            ' An unknown enum value is stored as unset with an error message, so such a point
            ' reads back as a record that cannot be resolved.
            refwriter.SetString("RefType", "unset")
            writer.AddMessage("Point reference data type is unknown. This point will not deserialize correctly.", GH_IO.Serialization.GH_Message_Type.error)
        End Select

      End If

      '-------------------------------------------------------------
      If (m_Point Is Nothing) AndAlso (m_RefData Is Nothing) Then
        ' Writing still returns True for an empty point; only an error message is added.
        writer.AddMessage("EH_PointGeometry has neither a coordinate nor reference data. It is effectively invalid and should not have been part of the definition.", GH_IO.Serialization.GH_Message_Type.error)
      End If

      Return True

    End Function
    ''' <summary>
    ''' Starts from a fully empty instance, so items missing from the file stay Nothing instead of
    ''' keeping old values.
    ''' </summary>
    Public Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean Implements GH_IO.Serialization.GH_ISerializable.Read

      m_RefData = Nothing
      m_Point = Nothing
      ClearCaches()

      '--------------------------------------------------
      ' Try to read coordinate geometry from .gh files.
      '--------------------------------------------------
      If (reader.ItemExists("Coordinate")) Then
        Dim pt_store As GH_IO.Types.GH_Point3D = _
            reader.GetPoint3D("Coordinate")
        ' The stored coordinate becomes m_Point; for referenced points it is dropped again by the
        ' final ClearCaches.
        m_Point = New On3dPoint(pt_store.x, pt_store.y, pt_store.z)
      End If

      '--------------------------------------------------------
      ' Try to read reference data from .gh files.
      '--------------------------------------------------------
      If (reader.ChunkExists("ReferenceData")) Then

        Dim refreader As GH_IO.Serialization.GH_IReader = _
            reader.FindChunk("ReferenceData")

        EnsureReferenceData()

        m_RefData.m_RefID = refreader.GetGuid("RefID")
        m_RefData.m_RefIndex = refreader.GetInt32("RefIndex")
        m_RefData.m_RefParam(0) = refreader.GetDouble("RefParam", 0)
        m_RefData.m_RefParam(1) = refreader.GetDouble("RefParam", 1)

        Dim str_reftype As String = refreader.GetString("RefType")
        ' Matching ignores case because the stored string is lowercased first. Any unrecognized
        ' name becomes unset and logs an error, which leaves the point unresolvable.
        Select Case (str_reftype.ToLowerInvariant)
          Case "unset"
            m_RefData.m_RefType = EH_PointRefType.unset
          Case "coordinate"
            m_RefData.m_RefType = EH_PointRefType.coordinate
          Case "point_object"
            m_RefData.m_RefType = EH_PointRefType.point_object
          Case "curve_ratio"
            m_RefData.m_RefType = EH_PointRefType.curve_ratio
          Case "curve_start"
            m_RefData.m_RefType = EH_PointRefType.curve_dist_start
          Case "curve_end"
            m_RefData.m_RefType = EH_PointRefType.curve_dist_end
          Case "surface_parameter"
            m_RefData.m_RefType = EH_PointRefType.srf_param
          Case Else
            m_RefData.m_RefType = EH_PointRefType.unset
            reader.AddMessage("Curve reference type is unrecognized. Point will not deserialize correctly.", GH_IO.Serialization.GH_Message_Type.error)
        End Select

      End If
      ' As in Read_WRM, referenced points re-evaluate from the document on demand, while a plain
      ' coordinate, or a record typed coordinate, keeps the stored location.
      ClearCaches()

      Return True

    End Function

#End Region

#Region "point picking utility"

    ''' <summary>
    ''' Carries the settings and memory shared by the picking helpers: prompts, single or multiple
    ''' picking, preselection, a base point for rubber-band lines, the last algorithm used and a
    ''' remembered Brep face. GetPoint and the getter functions update m_MostRecentAlgorithm and
    ''' m_BasePoint as picks succeed, so one instance keeps the picking context between picks.
    ''' </summary>
    Public Class EH_GetPointArgs
      '--------------------------------------------------------------------
      ' Set default values.
      '--------------------------------------------------------------------
      Sub New()
        ' Defaults: multiple picks, no preselection, empty prompts for SetDefaultSingular or
        ' SetDefaultPlural to fill, point objects as the first algorithm, and no remembered face.
        m_bAllowPreselect = False
        m_bAllowMultiple = True
        m_BasePoint = Nothing
        m_PointObjectPrompt = String.Empty
        m_CoordinatePrompt = String.Empty
        m_CurvePrompt = String.Empty
        m_SurfacePrompt = String.Empty
        m_PickSurfacePrompt = String.Empty
        m_MostRecentAlgorithm = EH_PointRefType.point_object
        m_brep_id = Guid.Empty
        m_face_id = -1
      End Sub
      '--------------------------------------------------------------------
      ' Does our document contain any of the object type specified?
      '--------------------------------------------------------------------
      Public Shared Function DocumentObjectCount(ByVal state As IRhinoObjectIterator.object_state, ByVal filter As IOn.object_type) As Integer
        ' Counts active objects in the active document that match the filter and state. Hidden
        ' objects are always skipped, and locked ones are skipped unless the snap-to-locked
        ' modeling aid is on, so the count reflects what can be picked. The iterator is disposed
        ' before returning.
        Dim DocRhino As MRhinoDoc = RhUtil.RhinoApp.ActiveDoc()
        Dim ObjIter As MRhinoObjectIterator = New MRhinoObjectIterator(DocRhino, state, IRhinoObjectIterator.object_category.active_objects)
        ObjIter.SetObjectFilter(filter)
        Dim iObj As IRhinoObject = ObjIter.First()
        Dim _rv As Integer = 0
        Dim bSnapLocked As Boolean = RhUtil.RhinoApp.AppSettings.ModelAidSettings.m_snap_to_locked
        While (Not iObj Is Nothing)
          If (iObj.IsHidden()) Then
            iObj = ObjIter.Next()
            Continue While
          End If
          If (Not bSnapLocked) Then
            If (iObj.IsLocked()) Then
              iObj = ObjIter.Next()
              Continue While
            End If
          End If
          _rv += 1
          iObj = ObjIter.Next()
        End While
        ObjIter.Dispose()

        Return _rv

      End Function
      '--------------------------------------------------------------------
      ' Pick the most recent reference algorithm most likely to succeed.
      '--------------------------------------------------------------------
      Protected Sub SetDefaultPickAlgorithm()
        ' Falls back to coordinate picking when nothing pickable exists. Point objects take
        ' priority; failing those, curves, surfaces or Breps select curve_ratio. For example, a
        ' document with two curves and no points yields curve_ratio.
        m_MostRecentAlgorithm = EH_PointRefType.coordinate
        If (DocumentObjectCount(IRhinoObjectIterator.object_state.normal_objects, IOn.object_type.point_object) > 0) Then
          m_MostRecentAlgorithm = EH_PointRefType.point_object
          Exit Sub
        End If
        If (DocumentObjectCount(IRhinoObjectIterator.object_state.normal_objects, IOn.object_type.curve_object Or IOn.object_type.surface_object Or IOn.object_type.brep_object) > 0) Then
          m_MostRecentAlgorithm = EH_PointRefType.curve_ratio
          Exit Sub
        End If
      End Sub
      '--------------------------------------------------------------------
      ' Masks for request specific text or referencing algorithms.
      '--------------------------------------------------------------------
      Public Sub SetDefaultSingular()
        ' Each default prompt set also reruns SetDefaultPickAlgorithm, so calling it overwrites
        ' any m_MostRecentAlgorithm set earlier.
        m_PointObjectPrompt = "Point object to reference"
        m_CoordinatePrompt = "Coordinate to reference"
        m_CurvePrompt = "Point on curve to reference"
        m_SurfacePrompt = "Point on surface to reference"
        m_PickSurfacePrompt = "Base surface for point reference"
        SetDefaultPickAlgorithm()
      End Sub
      Public Sub SetDefaultPlural()
        m_PointObjectPrompt = "Point objects to reference"
        m_CoordinatePrompt = "Coordinates to reference"
        m_CurvePrompt = "Points on curve to reference"
        m_SurfacePrompt = "Points on surface to reference"
        m_PickSurfacePrompt = "Base surface for point reference"
        SetDefaultPickAlgorithm()
      End Sub
      '--------------------------------------------------------------------
      ' Utility functions for dealing with faces.
      '--------------------------------------------------------------------
      Public Sub SetDefaultFace(ByVal brep_id As Guid, ByVal face_index As Integer)
        ' Stores the Brep and face index that SelectDefaultFace selects again before the next
        ' surface pick.
        m_brep_id = brep_id
        m_face_id = face_index
      End Sub
      ''' <summary>
      ''' An empty id and index -1 make SelectDefaultFace do nothing.
      ''' </summary>
      Public Sub ClearDefaultFace()
        m_brep_id = Guid.Empty
        m_face_id = -1
      End Sub
      ''' <summary>
      ''' Selects the remembered face again as a sub-object, but only if the Brep is still in the
      ''' document, is still a Brep and still has that face index; any mismatch does nothing.
      ''' GetSurfaceParam calls this at the start of every pass, and its object getter has
      ''' preselection enabled.
      ''' </summary>
      Public Sub SelectDefaultFace()

        If (m_brep_id = Guid.Empty) Then Exit Sub
        If (m_face_id < 0) Then Exit Sub

        Dim objref As IRhinoObject = RhUtil.RhinoApp().ActiveDoc().LookupObject(m_brep_id)
        If (objref Is Nothing) Then Exit Sub
        If (Not objref.IsKindOf(MRhinoBrepObject.m_CRhinoBrepObject_class_id)) Then Exit Sub

        Dim breFace As IRhinoBrepObject = MRhinoBrepObject.ConstCast(objref)
        If (breFace Is Nothing) Then Exit Sub
        If (breFace.Brep.m_F.Count <= m_face_id) Then Exit Sub
        Dim face_index As OnCOMPONENT_INDEX = New OnCOMPONENT_INDEX(IOnCOMPONENT_INDEX.TYPE.brep_face, m_face_id)
        breFace.SelectSubObject(face_index, True, True)

      End Sub
      '--------------------------------------------------------------------
      ' Switches.
      '--------------------------------------------------------------------
      Public m_bAllowMultiple As Boolean
      ''' <summary>
      ''' Only the point-object getter reads this switch; the surface getter enables preselection
      ''' regardless of it.
      ''' </summary>
      Public m_bAllowPreselect As Boolean
      '--------------------------------------------------------------------
      ' Point picking prompts.
      '--------------------------------------------------------------------
      Public m_PointObjectPrompt As String
      Public m_CoordinatePrompt As String
      Public m_CurvePrompt As String
      Public m_SurfacePrompt As String
      Public m_PickSurfacePrompt As String
      '--------------------------------------------------------------------
      ' Parameters for drawing a line from base point.
      '--------------------------------------------------------------------
      Public m_BasePoint As On3dPoint
      '--------------------------------------------------------------------
      ' Remember the previous referencing algorithm.
      '--------------------------------------------------------------------
      Public m_MostRecentAlgorithm As EH_PointRefType
      '--------------------------------------------------------------------
      ' Information necessary to preselect a Brep face.
      '--------------------------------------------------------------------
      Private m_brep_id As Guid
      ''' <summary>
      ''' Paired with m_brep_id; -1 means no face is remembered.
      ''' </summary>
      Private m_face_id As Integer
    End Class

    ''' <summary>
    ''' Interactive getter for a point on a curve or Brep edge. Every mouse move rebuilds a
    ''' reference record for the object under the cursor, plus a highlighted sub-curve with arrow
    ''' tags, so the record is ready when the user clicks. The algorithm fixed at construction
    ''' decides whether the record measures a ratio or a distance from the start or end.
    ''' </summary>
    Protected Class EH_GetPointOnCurve
      ' Finds a point on a curve with possible preselection
      '--------------------------------------------------------------------
      Inherits MRhinoGetPoint
      '--------------------------------------------------------------------
      ' Constructor for point on curve parameters.
      '--------------------------------------------------------------------
      Public Sub New(ByVal args As EH_GetPointArgs, ByVal algorithm As EH_PointRefType)
        ' Only the three curve algorithms are accepted; any other value throws before the getter
        ' is configured.
        Select Case algorithm
          Case EH_PointRefType.curve_ratio, _
              EH_PointRefType.curve_dist_start, _
              EH_PointRefType.curve_dist_end
          Case Else
            Throw New Exception("EH_GetPointOnCurve::New() requires an EH_PointRefType::curve_**** enum")
        End Select
        m_algorithm = algorithm
        ' A base point left by earlier picks serves both as the getter's base point and as the
        ' start of a rubber-band line to the cursor.
        Me.SetCommandPrompt(args.m_CurvePrompt)
        EnableCurveSnapArrow(True)
        EnableObjectSnapCursors(True)
        EnableSnapToCurves(True)
        PermitObjectSnap(True)
        Me.AcceptNothing(True)
        If (args.m_BasePoint IsNot Nothing) Then
          SetBasePoint(args.m_BasePoint)
          DrawLineFromPoint(args.m_BasePoint, True)
        End If
      End Sub
      '--------------------------------------------------------------------
      ' Data access points.
      '--------------------------------------------------------------------
      ReadOnly Property RefData() As EH_PointRefData
        Get
          Return m_refdata
        End Get
      End Property
      '--------------------------------------------------------------------
      ' Display functions for dynamic draws.
      '--------------------------------------------------------------------
      Protected Sub SolveCurve()
        ' All results are reset first, so moving over empty space leaves m_refdata Nothing, which
        ' GetCurveParam treats as a pick in empty space.
        m_refdata = Nothing
        m_curve = Nothing
        m_parameter = Double.NaN
        Dim objref As New MRhinoObjRef
        If (Not PointOnObject(objref)) Then Exit Sub
        ' CurveParameter returns the curve and writes its parameter into m_parameter; when no
        ' curve comes back the record stays Nothing.
        m_curve = objref.CurveParameter(m_parameter)
        If (m_curve Is Nothing) Then Exit Sub
        Dim rd As New EH_PointRefData
        rd.m_RefID = objref.m_uuid
        ' The record starts as a free-curve reference; its id comes from the picked object and its
        ' type is this getter's algorithm.
        rd.m_RefIndex = -1
        rd.m_RefType = m_algorithm
        rd.SetCurveParam(m_curve, m_parameter)
        rd.m_RefParam(1) = 0.0
        '---------------------------------------------------
        Dim geom_type As IRhinoObject.GEOMETRY_TYPE = objref.GeometryType
        ' When the pick landed on a Brep edge, the index is replaced by that edge's index, which
        ' turns the record into an edge reference on the object whose id was stored above.
        If (geom_type = IRhinoObject.GEOMETRY_TYPE.edge_object) Then
          rd.m_RefIndex = objref.Edge().m_edge_index
        End If
        m_refdata = rd
      End Sub
      ''' <summary>
      ''' Builds m_subcurve, the part of the curve that the stored value measures, and shows its
      ''' length in the status bar. For example, on a domain of [0, 10] with the record evaluating
      ''' to parameter 4, curve_dist_start trims a copy to [0, 4] and curve_dist_end trims one to
      ''' [4, 10]. With curve_ratio the whole curve is copied and the length from the start up to
      ''' the parameter is measured on it.
      ''' </summary>
      Protected Sub SolveSubCurve()
        m_subcurve = Nothing
        '-------------------------------------------------------------------------------
        If (Double.IsNaN(m_parameter) Or (m_curve Is Nothing)) Then
          m_curve = Nothing
          m_parameter = Double.NaN
          CreateArrowTags()
          Exit Sub
        End If
        '---------------------------------------------------------------------
        Dim length As Double = 0
        '----------------------------------------------------------------------------------
        Dim param As Double = m_refdata.EvCurveParam(m_curve)
        Dim dStart As Double = m_curve.Domain().Min()
        Dim dEnd As Double = m_curve.Domain().Max()
        '---------------------------------------------------------
        Select Case m_algorithm
          Case EH_PointRefType.curve_ratio
            m_subcurve = m_curve.DuplicateCurve()
            m_subcurve.GetLength(length, 0.00000001, New OnInterval(dStart, param))
            RhUtil.RhinoApp.SetStatusBarDistancePane(length, True)
            CreateArrowTags()
          Case EH_PointRefType.curve_dist_start
            ' A pick at or before the start has zero distance. No sub-curve is built because no
            ' length would remain, and the status bar shows 0.
            If (param <= dStart) Then
              RhUtil.RhinoApp.SetStatusBarDistancePane(0.0, True)
              CreateArrowTags()
              Exit Sub
            End If
            m_subcurve = m_curve.DuplicateCurve
            m_subcurve.Trim(New OnInterval(dStart, param))
            m_subcurve.GetLength(length)
            RhUtil.RhinoApp.SetStatusBarDistancePane(length, True)
            CreateArrowTags()
          Case EH_PointRefType.curve_dist_end
            ' Same rule at the other end: a pick at or after the end measures zero and leaves no
            ' sub-curve.
            If (param >= dEnd) Then
              RhUtil.RhinoApp.SetStatusBarDistancePane(0.0, True)
              CreateArrowTags()
              Exit Sub
            End If
            m_subcurve = m_curve.DuplicateCurve
            m_subcurve.Trim(New OnInterval(param, dEnd))
            m_subcurve.GetLength(length)
            RhUtil.RhinoApp.SetStatusBarDistancePane(length, True)
            CreateArrowTags()
        End Select
      End Sub
      ''' <summary>
      ''' Places two arrows from the sub-curve. For the distance methods they sit at both ends of
      ''' the sub-curve and point away from it. For ratio both sit at the picked parameter and point
      ''' in opposite directions. All tags stay Nothing when there is no sub-curve.
      ''' </summary>
      Protected Sub CreateArrowTags()

        p_tag0 = Nothing
        p_tag1 = Nothing
        v_tag0 = Nothing
        v_tag1 = Nothing

        If (m_subcurve Is Nothing) Then Exit Sub

        Dim dStart As Double = m_subcurve.Domain().Min()
        Dim dEnd As Double = m_subcurve.Domain().Max()
        Dim param As Double = m_refdata.EvCurveParam(m_curve)

        Select Case m_algorithm
          Case EH_PointRefType.curve_ratio
            p_tag0 = m_subcurve.PointAt(param)
            p_tag1 = m_subcurve.PointAt(param)
            v_tag0 = -m_subcurve.TangentAt(param)
            v_tag1 = m_subcurve.TangentAt(param)
          Case EH_PointRefType.curve_dist_start
            p_tag0 = m_subcurve.PointAt(dStart)
            p_tag1 = m_subcurve.PointAt(param)
            v_tag0 = -m_subcurve.TangentAt(dStart)
            v_tag1 = m_subcurve.TangentAt(param)
          Case EH_PointRefType.curve_dist_end
            p_tag0 = m_subcurve.PointAt(param)
            p_tag1 = m_subcurve.PointAt(dEnd)
            v_tag0 = -m_subcurve.TangentAt(param)
            v_tag1 = m_subcurve.TangentAt(dEnd)
        End Select


      End Sub
      '--------------------------------------------------------------------
      Public Overrides Sub OnMouseMove(ByVal vp As MRhinoViewport, ByVal nFlags As UInteger, ByVal point As IOn3dPoint, ByVal view_wnd_point As Point)
        ' SolveSubCurve must follow SolveCurve because it reads m_curve, m_parameter and m_refdata
        ' as SolveCurve just left them.
        MyBase.OnMouseMove(vp, nFlags, point, view_wnd_point)
        SolveCurve()
        SolveSubCurve()
      End Sub
      Public Overrides Sub DynamicDraw(ByVal hdc As IntPtr, ByVal viewport As MRhinoViewport, ByVal pt As IOn3dPoint)
        MyBase.DynamicDraw(hdc, viewport, pt)
        If (Double.IsNaN(m_parameter)) Then Exit Sub
        If (m_subcurve IsNot Nothing) Then
          ' The previous curve thickness is kept and restored, so the wider line applies only to
          ' the sub-curve.
          Dim thickness As Integer = viewport.DisplayPipeline.SetCurveThickness(2)
          viewport.DrawCurve(m_subcurve)
          viewport.DisplayPipeline.SetCurveThickness(thickness)
        End If
        ' Each arrow is drawn only when both its position and its direction exist.
        If ((Not p_tag0 Is Nothing) AndAlso (Not v_tag0 Is Nothing)) Then EH_Conduit.DrawArrowHead(viewport, p_tag0, v_tag0, DynamicDrawColor())
        If ((Not p_tag1 Is Nothing) AndAlso (Not v_tag1 Is Nothing)) Then EH_Conduit.DrawArrowHead(viewport, p_tag1, v_tag1, DynamicDrawColor())

      End Sub

      '--------------------------------------------------------------------
      Protected m_algorithm As EH_PointRefType
      Protected m_curve As IOnCurve
      Protected m_subcurve As OnCurve
      Protected m_parameter As Double = Double.NaN
      Protected m_refdata As EH_PointRefData
      '--------------------------------------------------------------------
      Protected p_tag0 As On3dPoint
      Protected p_tag1 As On3dPoint
      Protected v_tag0 As On3dVector
      Protected v_tag1 As On3dVector
    End Class
    ''' <summary>
    ''' Getter for a point constrained to one Brep face. Each mouse move records a srf_param
    ''' reference for the cursor's uv position and the two iso-curves through it. When FaceIsSurface
    ''' reports False for the face, it also records the four iso-curves at the domain limits for
    ''' display.
    ''' </summary>
    Protected Class EH_GetPointOnSurface
      ' Finds a point on a surface with possible edge or face preselection...
      '--------------------------------------------------------------------
      Inherits MRhinoGetPoint
      '--------------------------------------------------------------------
      ' Constructors for point on surface commands.
      '--------------------------------------------------------------------
      Public Sub New(ByVal args As EH_GetPointArgs, ByVal face As IOnBrepFace)
        ' ReDim with upper bound 3 gives four slots, one for each domain boundary.
        ReDim m_edges(3)
        m_face = face
        Me.SetCommandPrompt(args.m_SurfacePrompt)
        ' Constraining the getter to the face restricts picking to it, so SolveIsoCurves works
        ' against the face given here.
        Constrain(face)
        PermitObjectSnap(True)
        Me.AcceptNothing(True)
        If (args.m_BasePoint IsNot Nothing) Then
          SetBasePoint(args.m_BasePoint)
          DrawLineFromPoint(args.m_BasePoint, True)
        End If
      End Sub
      '--------------------------------------------------------------------
      ' Data access points.
      '--------------------------------------------------------------------
      ReadOnly Property RefData() As EH_PointRefData
        Get
          Return m_refdata
        End Get
      End Property
      '--------------------------------------------------------------------
      ' Display functions for dynamic draws.
      '--------------------------------------------------------------------
      Protected Sub SolveIsoCurves()
        ' Every mouse move starts from a clean slate; NaN u and v tell DynamicDraw there is
        ' nothing to show.
        m_refdata = Nothing
        m_iso_u = Nothing
        m_iso_v = Nothing
        m_edges(0) = Nothing
        m_edges(1) = Nothing
        m_edges(2) = Nothing
        m_edges(3) = Nothing
        m_u = Double.NaN
        m_v = Double.NaN
        '------------------------------------------------------------
        Dim objref As New MRhinoObjRef
        If (Not PointOnObject(objref)) Then Exit Sub
        Dim surface As IOnSurface = objref.SurfaceParameter(m_u, m_v)
        If (surface Is Nothing) Then Exit Sub
        '-------------------------------------------------------------------
        ' Find PointOnSurfaceRefData...
        '---------------------------------------------------------------------
        m_refdata = New EH_PointRefData
        m_refdata.m_RefID = Guid.Empty ' We ALWAYS pass *this* face...
        m_refdata.m_RefIndex = m_face.m_face_index
        m_refdata.m_RefType = EH_PointRefType.srf_param
        m_refdata.SetSurfaceParam(surface, m_u, m_v)

        '-------------------------------------------------------------------
        ' Find currently UV located iso curve [iso curve requires [0;1]].
        '----------------------------------------------------------------------
        m_iso_u = surface.IsoCurve(0, m_v)
        m_iso_v = surface.IsoCurve(1, m_u)

        '-----------------------------------------------------------
        ' We could be dealing with a SRF, in which case not all the
        ' edges make sense.
        '-----------------------------------------------------------
        If Not (m_face.Brep.FaceIsSurface(m_face.m_face_index)) Then
          ' The Domain(1) limits give the curves along u at the lowest and highest v, and the
          ' Domain(0) limits give the curves along v at the lowest and highest u.
          m_edges(0) = surface.IsoCurve(0, surface.Domain(1).Min())
          m_edges(1) = surface.IsoCurve(0, surface.Domain(1).Max())
          m_edges(2) = surface.IsoCurve(1, surface.Domain(0).Min())
          m_edges(3) = surface.IsoCurve(1, surface.Domain(0).Max())
        End If

      End Sub
      Public Overrides Sub OnMouseMove(ByVal vp As MRhinoViewport, ByVal nFlags As UInteger, ByVal point As IOn3dPoint, ByVal view_wnd_point As Point)
        MyBase.OnMouseMove(vp, nFlags, point, view_wnd_point)
        ' Rebuilding on every move keeps the record in step with the cursor, so the record read
        ' after GetPoint describes the last hovered location.
        SolveIsoCurves()
      End Sub
      '-------------------------------------------------------
      Public Overrides Sub DynamicDraw(ByVal hdc As IntPtr, ByVal viewport As MRhinoViewport, ByVal pt As IOn3dPoint)
        MyBase.DynamicDraw(hdc, viewport, pt)
        '---------------------------------------------------
        If (Double.IsNaN(m_u) Or Double.IsNaN(m_v)) Then Exit Sub
        '---------------------------------------------------------
        If (m_iso_u IsNot Nothing) Then
          Dim u_dom_min As Double = m_iso_u.Domain().Min()
          Dim u_dom_max As Double = m_iso_u.Domain().Max()
          ' Arrows mark both ends of each iso-curve, the start arrow along the reversed tangent.
          ' The curve is drawn at thickness 2 and the previous thickness is restored afterwards.
          EH_Conduit.DrawArrowHead(viewport, m_iso_u.PointAtStart(), -m_iso_u.TangentAt(u_dom_min), DynamicDrawColor())
          EH_Conduit.DrawArrowHead(viewport, m_iso_u.PointAtEnd(), m_iso_u.TangentAt(u_dom_max), DynamicDrawColor())
          Dim thickness As Integer = viewport.DisplayPipeline().SetCurveThickness(2)
          viewport.DrawCurve(m_iso_u)
          viewport.DisplayPipeline().SetCurveThickness(thickness)
        End If
        If (m_iso_v IsNot Nothing) Then
          Dim v_dom_min As Double = m_iso_v.Domain().Min()
          Dim v_dom_max As Double = m_iso_v.Domain().Max()
          EH_Conduit.DrawArrowHead(viewport, m_iso_v.PointAtStart(), -m_iso_v.TangentAt(v_dom_min), DynamicDrawColor())
          EH_Conduit.DrawArrowHead(viewport, m_iso_v.PointAtEnd(), m_iso_v.TangentAt(v_dom_max), DynamicDrawColor())
          Dim thickness As Integer = viewport.DisplayPipeline().SetCurveThickness(2)
          viewport.DrawCurve(m_iso_v)
          viewport.DisplayPipeline().SetCurveThickness(thickness)
        End If
        ' Boundary curves use the current thickness and get no arrows; empty slots are skipped.
        For i As Integer = 0 To 3
          If (m_edges(i) Is Nothing) Then Continue For
          viewport.DrawCurve(m_edges(i))
        Next
      End Sub

      '--------------------------------------------------------------------
      Protected m_u As Double = Double.NaN
      Protected m_v As Double = Double.NaN
      Protected m_refdata As EH_PointRefData
      '--------------------------------------------------------------------
      ' Set current face and iso curves.
      '--------------------------------------------------------------------
      Protected m_face As IOnBrepFace
      Protected m_iso_u As OnCurve
      Protected m_iso_v As OnCurve
      Protected m_edges() As OnCurve
    End Class
    '--------------------------------------------------------------------
    ' I/O specific classes.
    '--------------------------------------------------------------------
    Public Shared Function GetPoint(Optional ByVal Args As EH_GetPointArgs = Nothing) As List(Of EH_Point)
      '--------------------------------------------------------------------
      ' Set default point pick parameters.
      '--------------------------------------------------------------------
      If (Args Is Nothing) Then
        ' Without arguments, plural prompts are used and the starting algorithm is chosen from
        ' what the document contains.
        Args = New EH_GetPointArgs
        Args.SetDefaultPlural()
      End If
      '--------------------------------------------------------------------
      Dim _rv As New List(Of EH_Point)
      '--------------------------------------------------------------------
      Dim rptTarget As Integer = 0
      '--------------------------------------------------------------------
      Dim pt_base As On3dPoint = Nothing
      '--------------------------------------------------------------------
      While (True)
        '-----------------------------------------
        ' Number of points in list when started.
        '-----------------------------------------
        rptTarget = _rv.Count
        '-------------------------------------------------------------------
        ' Switch over different referencing algorithms.
        '-------------------------------------------------------------------
        Dim GetPointResult As EH_RhinoGetterResult
        ' Each pass runs one getter chosen by the last algorithm used. Getters update
        ' m_MostRecentAlgorithm on success, so a switch made through the Type option carries over
        ' to later passes. rptTarget, set just before, marks how many points existed so only the
        ' newly added ones are drawn below.
        Select Case (Args.m_MostRecentAlgorithm)
          Case EH_PointRefType.point_object
            GetPointResult = GetPointReference(_rv, Args)
          Case EH_PointRefType.curve_ratio, _
              EH_PointRefType.curve_dist_start, _
              EH_PointRefType.curve_dist_end
            GetPointResult = GetCurveParam(_rv, Args)
          Case EH_PointRefType.srf_param
            GetPointResult = GetSurfaceParam(_rv, Args)
          Case Else
            GetPointResult = GetPointCoordinate(_rv, Args)
        End Select

        '-----------------------------------------------
        ' How do we interpret the results of geometry?
        '-----------------------------------------------
        Select Case (GetPointResult)
          Case EH_RhinoGetterResult.Preselected
            ' A preselection ends picking at once with what was gathered.
            Return _rv
          Case EH_RhinoGetterResult.PickedOne, _
              EH_RhinoGetterResult.PickedMore
            ' Single-pick mode returns after the first success.
            If (Not Args.m_bAllowMultiple) Then Return _rv
            If (_rv.Count > 0) Then
              ' The last point becomes pt_base; the getters themselves move Args.m_BasePoint
              ' forward for the next rubber band.
              pt_base = _rv(_rv.Count - 1).Point
              For i As Integer = rptTarget To _rv.Count - 1
                EH_InstanceServer.ActiveConduit.AddTempPoint(_rv(i).Point)
              Next
              ' A connecting line is drawn only when exactly one point was added in this pass and
              ' an earlier one exists. For example, with 2 points before and 1 added, the count is
              ' 3, equal to rptTarget + 1, so a line joins points 2 and 3. A multi-object pick
              ' that adds 2 points gives 4, and no line is drawn here.
              If (_rv.Count > 1) AndAlso (_rv.Count = rptTarget + 1) Then
                '----------------------------------------------------
                ' Draw a line between gathered points.
                '----------------------------------------------------
                EH_InstanceServer.ActiveConduit.AddTempLine(New OnLine(_rv(_rv.Count - 2).Point, _rv(_rv.Count - 1).Point))
              End If
              ' Regenerating the document makes the temporary conduit points and lines visible.
              RhUtil.RhinoApp().ActiveDoc().Regen()
            End If
          Case EH_RhinoGetterResult.Nothing ' Return whatever's in list so far.
            Return _rv
          Case EH_RhinoGetterResult.Cancel
            ' Cancel returns Nothing rather than an empty list, so callers can tell an aborted
            ' pick from one that ended with no points.
            Return Nothing
        End Select
      End While
    End Function
    '--------------------------------------------------------------------
    Protected Shared Function AlgorithmToString(ByVal Al As EH_PointRefType) As String
      ' These labels double as command option names. SwitchRefAlgorithm compares the chosen
      ' option's name against them, and all three curve types share Curve, so they map to a single
      ' option.
      Select Case (Al)
        Case EH_PointRefType.coordinate
          Return "Coordinate"
        Case EH_PointRefType.point_object
          Return "Point"
        Case EH_PointRefType.curve_ratio, _
            EH_PointRefType.curve_dist_start, _
            EH_PointRefType.curve_dist_end
          Return "Curve"
        Case EH_PointRefType.srf_param
          Return "Surface"
        Case EH_PointRefType.unset
          Return "Unset"
      End Select
      Return "" ' Hopefully we don't get here...
    End Function
    Protected Shared Function MethodToString(ByVal Al As EH_PointRefType) As String
      ' Labels for the Method option in GetCurveParam; any type other than the three curve types
      ' throws.
      Select Case (Al)
        Case EH_PointRefType.curve_ratio
          Return "Ratio"
        Case EH_PointRefType.curve_dist_start
          Return "FromStart"
        Case EH_PointRefType.curve_dist_end
          Return "FromEnd"
        Case Else
          Throw New Exception("MethodToString requires a EH_PointRefType::curve_**** value")
      End Select
    End Function
    '--------------------------------------------------------------------
    Protected Shared Function SwitchRefAlgorithm(ByVal rcList As List(Of EH_Point), ByVal Args As EH_GetPointArgs, Optional ByVal sDefault As EH_PointRefType = EH_PointRefType.unset) As EH_RhinoGetterResult
      ' Unset means the caller gave no explicit default, so the last used algorithm is offered.
      If (sDefault = EH_PointRefType.unset) Then sDefault = Args.m_MostRecentAlgorithm
      '--------------------------------------------------------------------
      Dim go As New MRhinoGetOption
      go.SetCommandPrompt("Point reference type")
      go.SetDefaultString(AlgorithmToString(sDefault))
      go.AcceptNothing(True)
      go.AddCommandOption(New MRhinoCommandOptionName(AlgorithmToString(EH_PointRefType.coordinate)))
      go.AddCommandOption(New MRhinoCommandOptionName(AlgorithmToString(EH_PointRefType.point_object)))
      go.AddCommandOption(New MRhinoCommandOptionName(AlgorithmToString(EH_PointRefType.curve_ratio)))
      go.AddCommandOption(New MRhinoCommandOptionName(AlgorithmToString(EH_PointRefType.srf_param)))

      '--------------------------------------------------------------------
      Select Case (go.GetOption())
        ' The chosen option's English name selects the next getter, which is called directly. That
        ' getter may come back here through its own Type option, so each switch adds one nested
        ' call. Any name other than the three tested falls to coordinate picking.
        Case IRhinoGet.result.option
          '--------------------------------------------------------------------
          Dim Option_name As String = go.Option().m_english_option_name
          '--------------------------------------------------------------------
          If (Option_name = AlgorithmToString(EH_PointRefType.point_object)) Then
            Return GetPointReference(rcList, Args)
            '--------------------------------------------------------------------
          ElseIf (Option_name = AlgorithmToString(EH_PointRefType.curve_ratio)) Then
            Return GetCurveParam(rcList, Args)
            '--------------------------------------------------------------------
          ElseIf (Option_name = AlgorithmToString(EH_PointRefType.srf_param)) Then
            ' The remembered face is cleared so the surface getter asks for a new Brep instead of
            ' selecting the old face again.
            Args.ClearDefaultFace()
            Return GetSurfaceParam(rcList, Args)
            '--------------------------------------------------------------------
          Else
            Return GetPointCoordinate(rcList, Args)
            '--------------------------------------------------------------------
          End If
        ' Pressing Enter without a choice leaves the Select with no Return, so the function ends
        ' with the default EH_RhinoGetterResult value.
        Case IRhinoGet.result.Nothing
        Case Else
          Return EH_RhinoGetterResult.Cancel
      End Select
    End Function
    '--------------------------------------------------------------------
    Protected Shared Function GetPointReference(ByVal rcList As List(Of EH_Point), ByVal Args As EH_GetPointArgs) As EH_RhinoGetterResult
      '--------------------------------------------------------------------
      Dim gObject As New MRhinoGetObject
      gObject.SetCommandPrompt(Args.m_PointObjectPrompt)
      gObject.AcceptNothing(True)
      ' Preselection follows the Args switch, and the geometry filter allows only point objects.
      gObject.EnablePreSelect(Args.m_bAllowPreselect)
      gObject.SetGeometryFilter(IRhinoGetObject.GEOMETRY_TYPE_FILTER.point_object)
      gObject.AddCommandOption(New MRhinoCommandOptionName("Type"), New MRhinoCommandOptionValue(AlgorithmToString(EH_PointRefType.point_object)))
      '-----------------------------------------------
      Dim go_result As IRhinoGet.result
      ' Multiple mode passes -1 as the upper limit; single mode asks for exactly one object.
      If Args.m_bAllowMultiple Then
        go_result = gObject.GetObjects(1, -1)
      Else
        go_result = gObject.GetObjects(1, 1)
      End If

      Select Case go_result
        Case IRhinoGet.result.object
          Args.m_MostRecentAlgorithm = EH_PointRefType.point_object
          '-----------------------------------------------
          ' Build list from member objects.
          '-----------------------------------------------
          For i As Integer = 0 To gObject.ObjectCount - 1
            ' Each selected point object becomes a reference by its id, and reading new_pt.Point
            ' resolves it from the document for the temporary display. Args.m_BasePoint moves to
            ' each point in turn, so the temporary lines chain from the previous pick through
            ' every selected object.
            Select Case (gObject.Object(i).GeometryType)
              Case IRhinoObject.GEOMETRY_TYPE.point_object
                Dim new_pt As New EH_Point()
                new_pt.CreateFromPointObject(gObject.Object(i).m_uuid)
                rcList.Add(new_pt)
                If (EH_InstanceServer.ActiveConduit IsNot Nothing) Then
                  EH_InstanceServer.ActiveConduit.AddTempPoint(new_pt.Point)
                  If (Args.m_BasePoint IsNot Nothing) Then
                    EH_InstanceServer.ActiveConduit.AddTempLine(New OnLine(Args.m_BasePoint, new_pt.Point))
                  End If
                End If
                Args.m_BasePoint = New On3dPoint(new_pt.Point)
            End Select
          Next
          '-----------------------------------------------
          ' How was geometry returned?
          '-----------------------------------------------
          If (gObject.ObjectsWerePreSelected) Then Return EH_RhinoGetterResult.Preselected
          ' The result kind tells GetPoint whether to stop, as for a preselection, or to keep
          ' picking.
          If (gObject.ObjectCount = 1) Then Return EH_RhinoGetterResult.PickedOne
          Return EH_RhinoGetterResult.PickedMore
          '--------------------------------------------------------------------
        Case IRhinoGet.result.option
          '--------------------------------------------------------------------
          Select Case (gObject.Option().m_english_option_name)
            Case "Type"
              ' The current algorithm is passed as the default for the switch prompt.
              Return SwitchRefAlgorithm(rcList, Args, EH_PointRefType.point_object)
          End Select
          '--------------------------------------------------------------------
        Case IRhinoGet.result.Nothing
          Return EH_RhinoGetterResult.Nothing
          '--------------------------------------------------------------------
        Case Else
          Return EH_RhinoGetterResult.Cancel
      End Select

    End Function
    '--------------------------------------------------------------------
    Protected Shared Function GetPointCoordinate(ByVal rcList As List(Of EH_Point), ByVal Args As EH_GetPointArgs) As EH_RhinoGetterResult
      '--------------------------------------------------------------------
      Dim gPoint As New MRhinoGetPoint
      gPoint.SetCommandPrompt(Args.m_CoordinatePrompt)
      gPoint.AcceptNothing(True)
      ' The Type option shows the current mode and opens SwitchRefAlgorithm when clicked.
      gPoint.AddCommandOption(New MRhinoCommandOptionName("Type"), New MRhinoCommandOptionValue(AlgorithmToString(EH_PointRefType.coordinate)))
      If Not (Args.m_BasePoint Is Nothing) Then
        gPoint.SetBasePoint(Args.m_BasePoint)
        gPoint.DrawLineFromPoint(Args.m_BasePoint, True)
      End If
      '-------------------------------------------------------------------------------------
      Select Case (gPoint.GetPoint())
        Case IRhinoGet.result.point ' Coordinate is automatically in world space
          ' A picked coordinate becomes a plain point with no reference record, and it becomes the
          ' base point for the next pick.
          Args.m_MostRecentAlgorithm = EH_PointRefType.coordinate
          Args.m_BasePoint = New On3dPoint(gPoint.Point)
          Dim temp As New EH_Point()
          temp.CreateFromCoordinate(gPoint.Point)
          rcList.Add(temp)
          Return EH_RhinoGetterResult.PickedOne
          '--------------------------------------------------------------------
        Case IRhinoGet.result.option
          '--------------------------------------------------------------------
          Select Case (gPoint.Option.m_english_option_name)
            Case "Type"
              Return SwitchRefAlgorithm(rcList, Args, EH_PointRefType.coordinate)
          End Select
          '-----------------------------------------------------------------
        Case IRhinoGet.result.Nothing
          Return EH_RhinoGetterResult.Nothing
          '-----------------------------------------------------------------
        Case Else
          Return EH_RhinoGetterResult.Cancel    ' (MRhinoGet.Cancel) Or other stuff returns the default getter error.
          '-----------------------------------------------------------------
      End Select

    End Function
    '--------------------------------------------------------------------
    Protected Shared Function GetCurveParam(ByVal rcList As List(Of EH_Point), ByVal Args As EH_GetPointArgs) As EH_RhinoGetterResult
      '-------------------------------------------------------------------------
      Static mr_Method As EH_PointRefType = EH_PointRefType.curve_ratio
      '-------------------------------------------------------------------------
      ' Force to last point picked across commands.
      '-------------------------------------------------------------------------
      Select Case (Args.m_MostRecentAlgorithm)
        ' mr_Method is a Static local, so the chosen curve method persists between calls for the
        ' life of the process. It is overwritten here only when the last algorithm in Args is
        ' itself a curve type; otherwise the method chosen in an earlier call is kept.
        Case EH_PointRefType.curve_ratio
          mr_Method = EH_PointRefType.curve_ratio
        Case EH_PointRefType.curve_dist_start
          mr_Method = EH_PointRefType.curve_dist_start
        Case EH_PointRefType.curve_dist_end
          mr_Method = EH_PointRefType.curve_dist_end
      End Select
      '--------------------------------------------------------------------
      While (True)
        '-------------------------------------------------------------------------
        ' Loop over getter to allow for reference method changes.
        '-------------------------------------------------------------------------
        Dim gCurve As New EH_GetPointOnCurve(Args, mr_Method)
        gCurve.AddCommandOption(New MRhinoCommandOptionName("Type"), New MRhinoCommandOptionValue(AlgorithmToString(EH_PointRefType.curve_ratio)))
        gCurve.AddCommandOption(New MRhinoCommandOptionName("Method"), New MRhinoCommandOptionValue(MethodToString(mr_Method)))
        Select Case gCurve.GetPoint()
          '-----------------------------------------------------------------
          Case IRhinoGet.result.option
            '-----------------------------------------------------------------
            Select Case (gCurve.Option().m_english_option_name)
              Case "Type"
                ' mr_Method is offered as the default, which SwitchRefAlgorithm displays as Curve.
                Return SwitchRefAlgorithm(rcList, Args, mr_Method)
                '--------------------------------------------------------------------
              Case "Method"
                Dim mo As New MRhinoGetOption
                mo.SetCommandPrompt("Curve reference method")
                mo.AddCommandOption(New MRhinoCommandOptionName(MethodToString(EH_PointRefType.curve_ratio)))
                mo.AddCommandOption(New MRhinoCommandOptionName(MethodToString(EH_PointRefType.curve_dist_start)))
                mo.AddCommandOption(New MRhinoCommandOptionName(MethodToString(EH_PointRefType.curve_dist_end)))
                mo.SetDefaultString(MethodToString(mr_Method))
                '--------------------------------------------------------------------
                Select Case mo.GetOption()
                  '--------------------------------------------------------------------
                  Case IRhinoGet.result.option
                    ' The chosen label maps back to its curve type, and the loop then starts again
                    ' with a getter using it; pressing Enter keeps the current method.
                    Select Case (mo.Option.m_english_option_name)
                      Case MethodToString(EH_PointRefType.curve_ratio)
                        mr_Method = EH_PointRefType.curve_ratio
                      Case MethodToString(EH_PointRefType.curve_dist_start)
                        mr_Method = EH_PointRefType.curve_dist_start
                      Case MethodToString(EH_PointRefType.curve_dist_end)
                        mr_Method = EH_PointRefType.curve_dist_end
                    End Select
                    '--------------------------------------------------------------------
                  Case IRhinoGet.result.Nothing
                    '--------------------------------------------------------------------
                  Case Else
                    Return EH_RhinoGetterResult.Cancel
                End Select
            End Select
            '--------------------------------------------------------------------
          Case IRhinoGet.result.point
            '--------------------------------------------------------------------
            Args.m_MostRecentAlgorithm = mr_Method
            If (gCurve.RefData Is Nothing) Then
              ' A click with no curve under the cursor leaves the record Nothing; the user is told
              ' and asked again instead of the pick ending.
              RhUtil.RhinoApp().Print("While in curve reference mode, points cannot be picked in empty space..." & vbCrLf)
              Continue While
            End If
            Dim dPoint As New EH_Point
            ' The getter's last record becomes this point's reference. Reading Point right away
            ' evaluates it against the document to set the next base point.
            dPoint.ReferenceData = gCurve.RefData
            Args.m_BasePoint = New On3dPoint(dPoint.Point)
            rcList.Add(dPoint)
            Return EH_RhinoGetterResult.PickedOne
            '--------------------------------------------------------------------
          Case IRhinoGet.result.Nothing
            '--------------------------------------------------------------------
            Return EH_RhinoGetterResult.Nothing
            '--------------------------------------------------------------------
          Case Else
            '--------------------------------------------------------------------
            Return EH_RhinoGetterResult.Cancel
            '--------------------------------------------------------------------
        End Select
      End While
    End Function
    '--------------------------------------------------------------------
    Protected Shared Function GetSurfaceParam(ByVal rcList As List(Of EH_Point), ByVal Args As EH_GetPointArgs) As EH_RhinoGetterResult
      '--------------------------------------------------------------------
      Dim dPoint As EH_Point
      Dim gBrp As MRhinoGetObject
      Dim gSrf As EH_GetPointOnSurface
      Dim breFace As IRhinoBrepObject
      Dim face As IOnBrepFace
      Dim refFaceID As OnCOMPONENT_INDEX
      Dim refBrepID As Guid
      '--------------------------------------------------------------------
      While (True)
        '------------------------------------------------------------------
        face = Nothing
        ' Each pass first picks a Brep face and then a point on it. face and refBrepID are reset
        ' so a failed object pick cannot reuse values from the previous pass.
        refBrepID = Guid.Empty
        '--------------------------------------------------------------------
        ' "Drop" existing face so that brep gets picked first.
        '--------------------------------------------------------------------
        Args.SelectDefaultFace()
        '--------------------------------------------------------------------
        ' Force brep pick [without face preselection.
        '--------------------------------------------------------------------
        gBrp = New MRhinoGetObject
        gBrp.SetCommandPrompt(Args.m_PickSurfacePrompt)
        gBrp.SetGeometryFilter(IRhinoGetObject.GEOMETRY_TYPE_FILTER.surface_object)
        gBrp.EnablePreSelect(True)
        gBrp.EnablePostSelect(True)
        ' Sub-object selection lets a single face of a multi-face Brep be chosen instead of the
        ' whole object.
        gBrp.EnableSubObjectSelect(True)
        gBrp.AddCommandOption(New MRhinoCommandOptionName("Type"), New MRhinoCommandOptionValue(AlgorithmToString(EH_PointRefType.srf_param)))
        '-----------------------------------------------------
        ' To avoid having person pick a second time, we ask for
        ' preselected faces directly.
        '-----------------------------------------------------
        Select Case gBrp.GetObjects(1, 1)
          Case IRhinoGet.result.object
            ' The object's id becomes the reference id stored later. Face() is Nothing when the
            ' pick was not a face, which ends the pass at the check after the Select.
            refBrepID = gBrp.Object(0).ObjectUuid
            face = gBrp.Object(0).Face()
            If (face Is Nothing) Then Exit Select
            '-------------------------------------------------
            ' Tag "default" face for iterative style picking.
            '-------------------------------------------------
            Args.SetDefaultFace(refBrepID, face.m_face_index)
            '--------------------------------------------------------------
            ' CALL THIS BEFORE PICKPOINTONOBJECT OR THE PREDYN WILL CRASH!
            ' Update select face.
            '--------------------------------------------------------------
            breFace = MRhinoBrepObject.ConstCast(gBrp.Object(0).Object())
            If Not (breFace Is Nothing) Then
              refFaceID = New OnCOMPONENT_INDEX(IOnCOMPONENT_INDEX.TYPE.brep_face, face.m_face_index)
              breFace.SelectSubObject(refFaceID, True, True)
            End If
            '-------------------------------------------------------------------------
          Case IRhinoGet.result.option
            '--------------------------------------------------------------------
            Select Case (gBrp.Option().m_english_option_name)
              Case "Type"
                ' Selection is cleared and the display refreshed before switching, so the face
                ' highlighted for this mode does not stay selected in the next getter.
                RhUtil.RhinoApp.ActiveDoc().UnselectAll()
                RhUtil.RhinoApp.ActiveDoc().Regen()
                Return SwitchRefAlgorithm(rcList, Args, EH_PointRefType.srf_param)
            End Select
            '--------------------------------------------------------------------
          Case IRhinoGet.result.Nothing
            Return EH_RhinoGetterResult.Nothing
            '--------------------------------------------------------------------
          Case Else
            Return EH_RhinoGetterResult.Cancel
            '--------------------------------------------------------------------
        End Select
        ' Reached when the object pick produced no face or when an option other than Type was
        ' chosen.
        If (face Is Nothing) Then
          Return EH_RhinoGetterResult.Nothing
        End If
        '--------------------------------------------------------------------
        gSrf = New EH_GetPointOnSurface(Args, face)
        gSrf.AddCommandOption(New MRhinoCommandOptionName("Type"), New MRhinoCommandOptionValue(AlgorithmToString(EH_PointRefType.srf_param)))
        '--------------------------------------------------------------------
        Select Case gSrf.GetPoint()
          Case IRhinoGet.result.option
            '--------------------------------------------------------------------
            Select Case (gSrf.Option().m_english_option_name)
              Case "Type"
                RhUtil.RhinoApp.ActiveDoc.UnselectAll()
                RhUtil.RhinoApp.ActiveDoc.Regen()
                Return SwitchRefAlgorithm(rcList, Args, EH_PointRefType.srf_param)
            End Select
            '--------------------------------------------------------------------
          Case IRhinoGet.result.point
            '--------------------------------------------------------------------
            Args.m_MostRecentAlgorithm = EH_PointRefType.srf_param
            ' An empty record means the click did not land on the face; unlike the curve getter,
            ' this ends the pick instead of asking again.
            If (gSrf.RefData Is Nothing) Then
              Return EH_RhinoGetterResult.Nothing
            End If
            dPoint = New EH_Point
            dPoint.ReferenceData = gSrf.RefData
            ' The record from the getter has an empty id, so the Brep id from the object pick is
            ' filled in here, before Point evaluates the record.
            dPoint.ReferenceData.m_RefID = refBrepID
            rcList.Add(dPoint)
            ' Reading Point resolves the new reference to set the next base point.
            Args.m_BasePoint = New On3dPoint(dPoint.Point)
            Return EH_RhinoGetterResult.PickedOne
            '--------------------------------------------------------------------
          Case IRhinoGet.result.Nothing
            '--------------------------------------------------------------------
            Return EH_RhinoGetterResult.Nothing
            '--------------------------------------------------------------------
          Case Else
            '--------------------------------------------------------------------
            Return EH_RhinoGetterResult.Cancel
            '--------------------------------------------------------------------
        End Select
      End While
    End Function

#End Region

#Region "casting"

    ''' <summary>
    ''' The conversion rules live in EH_DataConverter.ToPoint, which receives the source and this
    ''' instance as its target.
    ''' </summary>
    Public Function CastFrom(ByVal source As Object) As Boolean Implements IEH_Goo.CastFrom
      Return EH_DataConverter.ToPoint(source, Me)
    End Function
    Public Function CastTo(Of T)(ByRef target As T) As Boolean Implements IEH_Goo.CastTo
      ' Only targets to which an On3dPoint can be assigned succeed, and they receive a newly
      ' constructed On3dPoint at the resolved location. Any other target type, or a point that
      ' cannot be resolved, returns False and leaves target unchanged.
      If (GetType(T).IsAssignableFrom(EH_TypeLib.t_on_point)) Then
        If (Not LoadGeometry()) Then Return False
        Dim pt As Object = New On3dPoint(m_Point)
        target = DirectCast(pt, T)
        Return True
      End If
      Return False
    End Function

#End Region

    ''' <summary>
    ''' Property-grid view of an EH_Point. Each property reads or writes the owning point m_owner,
    ''' and edits to reference values clear its cache so the displayed coordinates are evaluated
    ''' again.
    ''' </summary>
    Public Class EH_PointProxy
      Inherits EH_GooProxy(Of EH_Point)

      Sub New(ByVal Value As EH_Point)
        MyBase.New(Value)
      End Sub

      '#################################################################################
      ' PROPERTIES:
      '-----------
      ' REFERENCE
      '   Referenced
      '   ReferenceID
      '   ReferenceType
      '   Distance
      '   TParameterRatio
      '   UVParameterRatio [.U & .V]
      ' GEOMETRY
      '   Coordinates [.X, .Y, & .Z]
      '#################################################################################

#Region "properties [EH_PointProxy]"
      ' GEOMETRY REFERENCING --------------------------------------------------------#
      <Description("Point references an object in Rhino."), _
       Category("Reference")> _
      Public ReadOnly Property Referenced() As Boolean
        Get
          ' Same test as the owner's: a real reference type with a non-empty id.
          Return m_owner.IsReferencedGeometry
        End Get
      End Property
      <DisplayName("Reference object ID"), _
       Description("Object Reference ID"), _
       Category("Reference")> _
      Public ReadOnly Property ReferenceID() As String
        Get
          ' Unreferenced points show none instead of an empty Guid.
          If (Not m_owner.IsReferencedGeometry) Then Return "none"
          Return String.Format("{0}", m_owner.ReferenceID)
        End Get
      End Property
      <Description("Reference Type"), _
       DisplayName("Reference type"), _
       Category("Reference")> _
      Public ReadOnly Property ReferenceType() As String
        Get
          If Not (m_owner.IsReferencedGeometry) Then Return "none"
          '----------------------------------------------------
          Select Case (m_owner.ReferenceData.m_RefType)
            Case EH_PointRefType.unset
              Return "unset"
            Case EH_PointRefType.point_object
              Return "Point object"
            Case EH_PointRefType.curve_ratio
              If (m_owner.ReferencesCurve) Then
                Return "Curve parameter ratio"
              ElseIf (m_owner.ReferencesEdge) Then
                Return "Edge parameter ratio"
              End If
            Case EH_PointRefType.curve_dist_start
              If (m_owner.ReferencesCurve) Then
                Return "Distance from curve start"
              ElseIf (m_owner.ReferencesEdge) Then
                Return "Distance from edge start"
              End If
            Case EH_PointRefType.curve_dist_end
              If (m_owner.ReferencesCurve) Then
                Return "Distance from curve end"
              ElseIf (m_owner.ReferencesEdge) Then
                Return "Distance from edge end"
              End If
            Case EH_PointRefType.srf_param
              Return "Surface parameter ratio"
          End Select
          '----------------------------------------------------
          Return "none"
        End Get
      End Property
      <RefreshProperties(RefreshProperties.All), _
       Description("Reference distance along curve or edge. Only applies when point is a curve or edge reference."), _
       Category("Reference")> _
      Public Property Distance() As String
        Get
          If (Not m_owner.IsReferencedGeometry) Then Return "None"
          ' Only the distance types show slot 0 as a distance; ratio and surface references show
          ' None.
          Select Case m_owner.ReferenceData.m_RefType
            Case EH_PointRefType.curve_dist_start, EH_PointRefType.curve_dist_end
              Return EH_DataConverter.FormatDouble(m_owner.ReferenceData.m_RefParam(0))
          End Select
          Return "None"
        End Get
        Set(ByVal value As String)
          If Not (m_owner.IsReferencedGeometry) Then Exit Property
          Select Case m_owner.ReferenceData.m_RefType
            Case EH_PointRefType.curve_dist_start, EH_PointRefType.curve_dist_end
              '---------------------------------------------------------------------
              ' Double parser will NEVER return a NUMBER, so we'll use a diff ...
              '---------------------------------------------------------------------
              Dim expr_Parser As New EH_ExpressionParser(False)
              ' The text goes through the expression parser; a missing, null or non-numeric result
              ' leaves the distance unchanged.
              Dim new_val As IEH_ParserVariant = expr_Parser.Evaluate(value)
              '---------------------------------------------------------
              If (new_val Is Nothing) Then Exit Property
              If (new_val.VariantType = EH_VariantType.Null) Then Exit Property
              If Not (new_val.IsNumeric) Then Exit Property
              m_owner.ReferenceData.m_RefParam(0) = new_val.VariantToDouble()
              ' Clearing the cache makes the next Point read evaluate the location again from the
              ' new value.
              m_owner.ClearCaches()
          End Select
        End Set
      End Property
      <RefreshProperties(RefreshProperties.All), _
       Description("Reference parameter ratio along curve or edge domain. Only applies when point is a curve or edge reference."), _
       DisplayName("Ratio (t)"), _
       Category("Reference")> _
      Public Property TParameterRatio() As String
        Get
          If Not (m_owner.IsReferencedGeometry) Then Return "None"
          ' Slot 0 is shown as a ratio only for curve_ratio references.
          Select Case m_owner.ReferenceData.m_RefType
            Case EH_PointRefType.curve_ratio
              Return EH_DataConverter.FormatDouble(m_owner.ReferenceData.m_RefParam(0))
          End Select
          Return "None"
        End Get
        Set(ByVal value As String)
          If Not (m_owner.IsReferencedGeometry) Then Exit Property
          Select Case m_owner.ReferenceData.m_RefType
            Case EH_PointRefType.curve_ratio
              '---------------------------------------------------------------------
              ' Double parser will NEVER return a NUMBER, so we'll use a diff ...
              '---------------------------------------------------------------------
              Dim expr_Parser As New EH_ExpressionParser(False)
              Dim new_val As IEH_ParserVariant = expr_Parser.Evaluate(value)
              '---------------------------------------------------------
              If (new_val Is Nothing) Then Exit Property
              If (new_val.VariantType = EH_VariantType.Null) Then Exit Property
              If Not (new_val.IsNumeric) Then Exit Property
              m_owner.ReferenceData.m_RefParam(0) = new_val.VariantToDouble()
              ' As with Distance, the cleared cache makes the coordinate properties show the
              ' location for the new ratio.
              m_owner.ClearCaches()
          End Select
        End Set
      End Property
      '-------------------------------------------------------------------------
      <RefreshProperties(RefreshProperties.All), _
       Description("Reference parameter ratio along surface uv domain. Only applies when point is a surface reference."), _
       DisplayName("Ratio (uv)"), _
       Category("Reference")> _
      Public ReadOnly Property UVParameterRatio() As EH_PointRefUV_Wrapper ' .U & .V
        Get
          If Not (m_owner.IsReferencedGeometry) Then Return Nothing
          Select Case m_owner.ReferenceData.m_RefType
            Case EH_PointRefType.srf_param
              ' The wrapper receives the owner's record and SrfRefChanged as its change callback.
              ' The callback clears the owner's cache, so the next read evaluates the surface
              ' point again.
              Return New EH_PointRefUV_Wrapper(m_owner.m_RefData, AddressOf SrfRefChanged)
          End Select
          Return Nothing
        End Get
      End Property
      '-------------------------------------------------------------------------
      Protected Sub SrfRefChanged(ByVal sender As EH_WrapperBase)
        m_owner.ClearCaches()
      End Sub
      '
      ' GEOMETRY MANIPULATION --------------------------------------------------------#
      <RefreshProperties(RefreshProperties.All), _
       Description("X-coordinate"), _
       Category("Geometry")> _
      Public Property X() As Double
        Get
          ' Reading a coordinate resolves the reference when needed; NaN signals an unset or
          ' unresolvable point.
          If (m_owner.Point Is Nothing) Then Return Double.NaN
          Return m_owner.Point.x
        End Get
        Set(ByVal value As Double)
          ' The other components come from the current resolved location, or 0 when there is none.
          ' CreateFromCoordinate then replaces the point with a plain coordinate, so editing X
          ' detaches a referenced point from its object. For example, a curve point at (1, 2, 3)
          ' set to X = 5 becomes the coordinate (5, 2, 3).
          Dim cx As Double = 0
          Dim cy As Double = 0
          Dim cz As Double = 0
          '-------------------------------------------------------
          If (m_owner.Point IsNot Nothing) Then
            cx = m_owner.Point.x
            cy = m_owner.Point.y
            cz = m_owner.Point.z
          End If
          '-------------------------------------------------------
          m_owner.CreateFromCoordinate(New On3dPoint(value, cy, cz))
          ' The base proxy's m_userstring is reset after every coordinate edit.
          m_userstring = Nothing
        End Set
      End Property
      <Description("Y-coordinate"), _
       RefreshProperties(RefreshProperties.All), _
       Category("Geometry")> _
      Public Property Y() As Double
        Get
          If (m_owner.Point Is Nothing) Then Return Double.NaN
          Return m_owner.Point.y
        End Get
        Set(ByVal value As Double)
          ' Same pattern as X: the current x and z are kept, y is replaced, and any reference is
          ' dropped.
          Dim cx As Double = 0
          Dim cy As Double = 0
          Dim cz As Double = 0
          '-------------------------------------------------------
          If (m_owner.Point IsNot Nothing) Then
            cx = m_owner.Point.x
            cy = m_owner.Point.y
            cz = m_owner.Point.z
          End If
          '-------------------------------------------------------
          m_owner.CreateFromCoordinate(New On3dPoint(cx, value, cz))
          m_userstring = Nothing
        End Set
      End Property
      <RefreshProperties(RefreshProperties.All), _
       Category("Geometry"), _
       Description("Z-coordinate")> _
      Public Property Z() As Double
        Get
          If (m_owner.Point Is Nothing) Then Return Double.NaN
          Return m_owner.Point.z
        End Get
        Set(ByVal value As Double)
          ' Same pattern as X: the current x and y are kept, z is replaced, and any reference is
          ' dropped.
          Dim cx As Double = 0
          Dim cy As Double = 0
          Dim cz As Double = 0
          '-------------------------------------------------------
          If (m_owner.Point IsNot Nothing) Then
            cx = m_owner.Point.x
            cy = m_owner.Point.y
            cz = m_owner.Point.z
          End If
          '-------------------------------------------------------
          m_owner.CreateFromCoordinate(New On3dPoint(cx, cy, value))
          m_userstring = Nothing
        End Set
      End Property
#End Region

    End Class

  End Class
End Namespace
