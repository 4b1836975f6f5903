' Wraps a single-face brep as a Grasshopper surface value that either refers to a Rhino document
' object by id or holds its own brep. For a referenced value, only the id is stored, and m_Surface
' is filled lazily by LoadGeometry, which the members that read geometry call first. ClearCaches
' throws the cached brep away again for referenced values, so it is re-read on next use. Edits
' (Transform, Morph, Translate, Untrim) work on the loaded brep, then clear m_UUID and the caches.
' The nested proxy shows topology and measurement properties in a property grid, and the shared
' prompt functions build referenced surfaces from user picks.
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports GH_IO
Imports GH_IO.Serialization
Imports Grasshopper.Archive
Imports Grasshopper.Plugin
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.ComponentModel

Namespace Kernel.Types

  ''' <summary>
  ''' EH_Surface represents Surface Geometry that is referenced by id or by value,
  ''' the Surface may be transformed, morphed, or culled. It sets the standard all
  ''' geometry wrappers should follow.
  ''' </summary>
  Partial Public Class EH_Surface
    Inherits EH_GeometricGoo

#Region "Constructors"
    Public Sub New()
      MyBase.New()
    End Sub
    Public Sub New(ByVal nSurface As IOnSurface)
      MyBase.New()
      [Set](nSurface)
    End Sub

    Public Sub New(ByVal nBRep As IOnBrep)
      MyBase.New()
      [Set](nBRep)
    End Sub
    ''' <summary>
    ''' Stores only the id; no geometry is fetched until LoadGeometry runs.
    ''' </summary>
    Public Sub New(ByVal nUUID As Guid)
      MyBase.New(nUUID)
    End Sub
    ''' <param name="iOther">Surface to duplicate</param>
    Public Sub New(ByVal iOther As EH_Surface)
      MyBase.New()
      [Set](iOther)
    End Sub
#End Region

#Region "Reset"
    ''' <summary>
    ''' Converts any surface to its one-face brep form, so internally every value is held as an
    ''' OnBrep; a null argument leaves the current state untouched.
    ''' </summary>
    Public Overloads Sub [Set](ByVal iOther As IOnSurface)
      If iOther Is Nothing Then Return
      m_Surface = iOther.BrepForm()
      m_Trimmed = False
      ClearCaches()
    End Sub
    Public Overloads Sub [Set](ByVal iOther As IOnBrep)
      If iOther Is Nothing Then Return
      ' Only the first surface and the first face are read later (m_S(0), m_F(0)), so a brep with
      ' more than one surface does not fit this wrapper.
      ASSERT(iOther.m_S.Count = 1, "EH_Surface cannot be constructed with an ON_Brep.m_S.Count() != 1")
      m_Surface = New OnBrep(iOther)
      ' IsSurface is false when the single face has trims other than its natural boundary, and
      ' m_Trimmed records exactly that.
      m_Trimmed = Not m_Surface.IsSurface
      ClearCaches()
    End Sub

    ''' <summary>
    ''' Only the id changes; for a referenced value, ClearCaches drops any loaded brep so that the
    ''' next access reads the object with the new id.
    ''' </summary>
    Public Overloads Sub [Set](ByVal iUUID As System.Guid)
      m_UUID = iUUID
      ClearCaches()
    End Sub
    ''' <param name="iother">Surface to duplicate</param>
    Public Overloads Sub [Set](ByVal iother As EH_Surface)
      If iother Is Nothing Then Return
      m_UUID = iother.m_UUID
      m_Trimmed = iother.m_Trimmed
      ' The box and the brep are rebuilt as new instances from iother's, while the id and trim
      ' flag are copied as values.
      If Not iother.m_Box Is Nothing Then m_Box = New OnBoundingBox(iother.m_Box)
      If Not iother.m_Surface Is Nothing Then m_Surface = New OnBrep(iother.m_Surface)
      ClearCaches()
    End Sub

#End Region

#Region "Transformations"
    Public Overrides Function DuplicateGeometry() As IEH_GeometricGoo
      Return DuplicateSurfaceGeometry()
    End Function
    Public Function DuplicateSurfaceGeometry() As EH_Surface
      Return New EH_Surface(Me)
    End Function
    Public Overrides Function EmitProxy() As IEH_GooProxy
      Return New EH_Surface.EH_SurfaceProxy(Me)
    End Function

#End Region

#Region "Properties"
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        ' Unlike IsGeometryLoaded, this forces a load, so a reference to a missing or multi-face
        ' object reports invalid.
        LoadGeometry()
        If m_Surface Is Nothing Then Return False
        Return m_Surface.IsValid
      End Get
    End Property
    Public Overrides ReadOnly Property IsGeometryLoaded() As Boolean
      Get
        ' No load is attempted, so a referenced value whose cache was just cleared reports False
        ' here.
        Return (Not m_Surface Is Nothing)
      End Get
    End Property
    Public ReadOnly Property Surface() As OnSurface
      Get
        ' Precondition: the geometry must be loadable; otherwise m_Surface stays Nothing and
        ' indexing it raises a NullReferenceException.
        LoadGeometry()
        Return m_Surface.m_S(0)
      End Get
    End Property
    Public ReadOnly Property Face() As OnBrepFace
      Get
        LoadGeometry()
        Return m_Surface.m_F(0)
      End Get
    End Property
    Public Property BRep() As OnBrep
      Get
        LoadGeometry()
        Return m_Surface
      End Get
      Set(ByVal value As OnBrep)
        ' The setter assigns the brep directly without clearing caches; when Nothing is assigned,
        ' m_Trimmed keeps its previous value.
        m_Surface = value
        If Not m_Surface Is Nothing Then m_Trimmed = Not m_Surface.IsSurface
      End Set
    End Property
    Public ReadOnly Property Trimmed() As Boolean
      Get
        Return m_Trimmed
      End Get
    End Property
    Public Overrides Function ToString() As String
      Return EH_DataConverter.FormatSurface(Me)
    End Function

    Public Overrides ReadOnly Property TypeDescription() As String
      Get
        Return "3D Surface with trimming curves"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Surface"
      End Get
    End Property
#End Region

#Region "Caching"
    ''' <summary>
    ''' Returns True at once when a brep is cached; otherwise a referenced value looks its id up in
    ''' the active document. For example, an id that points at a two-face polysurface makes it
    ''' return False and leaves m_Surface Nothing.
    ''' </summary>
    Public Overrides Function LoadGeometry() As Boolean
      If Not m_Surface Is Nothing Then Return True
      If IsReferencedGeometry = False Then Return False

      Dim rh_obj As IRhinoObject = RhUtil.RhinoApp.ActiveDoc.LookupObject(m_UUID)
      If rh_obj Is Nothing Then Return False
      If Not rh_obj.IsKindOf(MRhinoBrepObject.m_CRhinoBrepObject_class_id) Then Return False
      Dim rh_brp As IRhinoBrepObject = MRhinoBrepObject.ConstCast(rh_obj)
      If rh_brp.Brep.m_F.Count <> 1 Then Return False

      ' A new OnBrep is built from the document brep, and later edits act on this value's
      ' m_Surface.
      m_Surface = New OnBrep(rh_brp.Brep)
      m_Trimmed = Not m_Surface.IsSurface
      Return True
    End Function
    ''' <summary>
    ''' Referenced values drop their brep so that it is re-read from the document; local values keep
    ''' the brep and only reset its cached bounding box. The uv lookup table is always emptied,
    ''' because its answers belong to the geometry that filled it.
    ''' </summary>
    Public Overrides Sub ClearCaches()
      MyBase.ClearCaches()
      m_UV_LUT.Clear()
      If IsReferencedGeometry Then
        m_Surface = Nothing
      Else
        If Not m_Surface Is Nothing Then m_Surface.ClearBoundingBox()
      End If
    End Sub
    Public Overrides Function CalculateBoundingBox() As OnBoundingBox
      If Not LoadGeometry() Then Return Nothing

      ' The EH_Brep helper is tried first; OpenNURBS's own tight box is computed only when the
      ' helper returns Nothing.
      Dim rg_box As OnBoundingBox = EH_Brep.BRepTightBoundingBox(m_Surface)
      If Not rg_box Is Nothing Then Return rg_box

      rg_box = New OnBoundingBox
      m_Surface.GetTightBoundingBox(rg_box)
      Return rg_box
    End Function

#End Region

#Region "Constructive modifications"

    Public Overrides Function Transform(ByVal xForm As RMA.OpenNURBS.IOnXform) As IEH_GeometricGoo
      If Not LoadGeometry() Then Return Nothing

      ' IsSimilarity gives 0 for a transform that is not a similarity (for example a non-uniform
      ' scale), so the brep is made deformable first. A value of -1 means an orientation-reversing
      ' similarity such as a mirror, after which Flip reverses the brep's orientation.
      If xForm.IsSimilarity = 0 AndAlso Not m_Surface.IsDeformable Then
        m_Surface.MakeDeformable()
      End If
      m_Surface.Transform(xForm)
      If xForm.IsSimilarity = -1 Then m_Surface.Flip()
      ' The change is made in place, so Nothing is returned; clearing the id first detaches the
      ' edited brep from the document object it came from.
      m_UUID = Guid.Empty
      ClearCaches()
      Return Nothing
    End Function
    Public Overrides Function Morph(ByVal xMorph As IOnSpaceMorph) As IEH_GeometricGoo
      If Not LoadGeometry() Then Return Nothing
      ' With the HQMorphs setting, the morph runs through a temporary brep object and the
      ' document's MorphObject. The direct branch falls back to this route when the brep cannot be
      ' morphed in place.
      If EH_InstanceServer.SettingsServer.GetValue("HQMorphs", False) Then
Proxy:  Dim proxyObject As New MRhinoBrepObject
        proxyObject.SetBrep(m_Surface)
        Dim newObj As MRhinoObject = RhUtil.RhinoApp.ActiveDoc.MorphObject(proxyObject, xMorph, False, False)
        ' A failed document morph returns Nothing and leaves m_Surface, the id and the caches as
        ' they were.
        If newObj Is Nothing Then Return Nothing
        Dim morphed As MRhinoBrepObject = MRhinoBrepObject.Cast(newObj)
        ' The cached brep is replaced with a new OnBrep built from the morphed object's brep.
        m_Surface = New OnBrep(morphed.Brep())
      Else
        ' MakeDeformable comes first so that the brep's surfaces can take a morph; if it is still
        ' not morphable, control jumps to the document route.
        If Not m_Surface.IsDeformable Then m_Surface.MakeDeformable()
        If Not m_Surface.IsMorphable Then GoTo Proxy
        m_Surface.Morph(xMorph)
      End If
      m_UUID = Guid.Empty
      ClearCaches()
      Return Nothing
    End Function
    Public Overrides Sub Translate(ByVal vMove As RMA.OpenNURBS.IOn3dVector)
      If Not LoadGeometry() Then Return
      ' A translation is a rigid move, so, unlike Transform, no deformability or orientation
      ' handling is done.
      m_Surface.Translate(vMove)
      m_UUID = Guid.Empty
      ClearCaches()
    End Sub
    ''' <summary>
    ''' Converts a trimmed surface to an untrimmed suface 
    ''' (use with caution: information maybe inaccurate or lost)
    ''' </summary>
    ''' <returns>True if conversion was successful.</returns>
    Public Function Untrim() As Boolean
      ' Returns False when nothing loads, when the brep already is an untrimmed surface, or when
      ' it holds no surface. Otherwise the brep is rebuilt from the first surface's BrepForm,
      ' which carries none of the old trims.
      If Not LoadGeometry() Then Return False
      If m_Surface.IsSurface Then Return False
      If m_Surface.m_S.Count = 0 Then Return False
      m_Surface = m_Surface.m_S(0).BrepForm
      m_Trimmed = False
      m_UUID = Guid.Empty
      ClearCaches()
      Return True
    End Function
#End Region

#Region "Evaluators"

    ''' <summary>
    ''' Answers are memoised in m_UV_LUT under a text key built from both parameters. For example, u
    ''' = 0.5 and v = 0.25 give the key "0.5;0.25", and only identical text hits the table.
    ''' ClearCaches empties it whenever the geometry changes.
    ''' </summary>
    Function IsPointOnFace(ByVal u As Double, ByVal v As Double) As Boolean
      Dim tol As String = CStr(u) & ";" & CStr(v)
      Dim b As Boolean
      If m_UV_LUT.TryGetValue(tol, b) Then Return b
      ' The test runs on the first face with the active document's absolute tolerance.
      b = RhUtil.RhinoIsPointOnFace(Face, RhUtil.RhinoApp.ActiveDoc.AbsoluteTolerance, False, u, v)
      m_UV_LUT.Add(tol, b)
      Return b
    End Function
    ''' <summary>
    ''' Filled only by IsPointOnFace and emptied only by ClearCaches.
    ''' </summary>
    Private m_UV_LUT As New SortedDictionary(Of String, Boolean) 'Surface UV -> Trimmed Surface UV LUT

    ''' <summary>
    ''' Geometry is loaded first; returns False when none can be loaded. Bounds get a 1e-10
    ''' slack, so on a domain of [0,1] u = 1.00000000005 passes but 1.0000001 fails.
    ''' </summary>
    Function IsPointOnDomain(ByVal u As Double, ByVal v As Double) As Boolean
      Const tol As Double = 0.0000000001
      If Not LoadGeometry() Then Return False
      ' Domain(0) is the u interval and Domain(1) the v interval of the first surface.
      Dim i As OnInterval = m_Surface.m_S(0).Domain(0)
      If i.Min - tol > u Then Return False
      If i.Max + tol < u Then Return False
      i = m_Surface.m_S(0).Domain(1)
      If i.Min - tol > v Then Return False
      If i.Max + tol < v Then Return False
      Return True
    End Function

    Function PointAt(ByVal u As Double, ByVal v As Double) As RMA.OpenNURBS.On3dPoint
      ' Returns Nothing for parameters outside the domain or, on trimmed values, inside a
      ' trimmed-away region; untrimmed values skip the face test entirely.
      If Not Me.IsPointOnDomain(u, v) Then Return Nothing
      If Me.Trimmed AndAlso Not Me.IsPointOnFace(u, v) Then Return Nothing
      Return m_Surface.m_S(0).PointAt(u, v)
    End Function

    Function NormalAt(ByVal u As Double, ByVal v As Double) As RMA.OpenNURBS.On3dVector
      If Not Me.IsPointOnDomain(u, v) Then Return Nothing
      If Me.Trimmed AndAlso Not Me.IsPointOnFace(u, v) Then Return Nothing
      Dim n As On3dVector = m_Surface.m_S(0).NormalAt(u, v)
      ' m_bRev means the face is oriented opposite to its underlying surface, so the surface
      ' normal is reversed to match the face.
      If m_Surface.m_F(0).m_bRev Then n.Reverse()
      Return n
    End Function

    Function FrameAt(ByVal u As Double, ByVal v As Double) As OnPlane
      If Not Me.IsPointOnDomain(u, v) Then Return Nothing
      If Me.Trimmed AndAlso Not Me.IsPointOnFace(u, v) Then Return Nothing
      Dim plane As New OnPlane
      If Not m_Surface.m_S(0).FrameAt(u, v, plane) Then Return Nothing
      ' Reversed faces get a flipped frame, the same adjustment NormalAt makes to its normal.
      If m_Surface.m_F(0).m_bRev Then plane.Flip()
      Return plane
    End Function

    Function Project(ByVal pt As IOn3dPoint, ByRef u As Double, ByRef v As Double, ByRef p As RMA.OpenNURBS.On3dPoint) As Boolean
      ' Finds the closest point on the underlying untrimmed surface, so the result may lie in a
      ' trimmed-away region. Each failure returns Nothing, which converts to False for a Boolean.
      If Not LoadGeometry() Then Return Nothing
      If pt Is Nothing Then Return Nothing
      If Not Surface.GetClosestPoint(pt, u, v) Then Return Nothing
      p = New On3dPoint(Surface.PointAt(u, v))
      Return True
    End Function
    ''' <summary>
    ''' Returns the closest UV and point of a pt on the trimmed surface.
    ''' </summary>
    ''' <param name="pt">Input point.</param>
    ''' <param name="u">Output UV of the projected point.</param>
    ''' <param name="v">Output UV of the projected point.</param>
    ''' <param name="p">Projected point.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    Function ProjectTrimmed(ByVal pt As IOn3dPoint, ByRef u As Double, ByRef v As Double, ByRef p As On3dPoint) As Boolean
      If Not LoadGeometry() Then Return Nothing
      If pt Is Nothing Then Return Nothing
      Dim idx As New OnCOMPONENT_INDEX
      p = New On3dPoint

      ' The closest point is first found on the trimmed brep itself. Its uv is then recovered by
      ' projecting that point back onto the first surface, so u and v describe a point on the
      ' face.
      If Not RhUtil.RhinoBrepClosestPoint(m_Surface, pt, idx, Nothing, Nothing, p) Then Return Nothing
      If Not Surface.GetClosestPoint(p, u, v) Then Return Nothing
      Return True
    End Function

    'Unified (optional)
    Public Overrides Function AddToDocument(ByVal iDoc As MRhinoDoc, Optional ByVal obj_att As IRhinoObjectAttributes = Nothing) As IRhinoObject
      If Not LoadGeometry() Then Return Nothing
      ' Without explicit attributes, the default bake attributes are used.
      If obj_att Is Nothing Then obj_att = EH_ActiveObject.BakeGeometryDefaultAttributes
      Return iDoc.AddBrepObject(BRep, obj_att)
    End Function
#End Region

#Region "IO functions (optional)"
    Public Overrides Function Write_WRM(ByVal iWriter As IEH_ArchiveWriter) As Boolean
      ' Only the reference id is archived, so brep data held by a local value is not written by
      ' either writer.
      iWriter.WriteGuid(m_UUID)
      Return True
    End Function
    Public Overrides Function Read_WRM(ByVal iReader As IEH_ArchiveReader) As Boolean
      ' State is wiped before the id is assigned. m_Surface is set to Nothing before ClearCaches,
      ' so no brep remains cached, and LoadGeometry has to re-read the geometry from the document
      ' on next use.
      m_UUID = Guid.Empty
      m_Box = Nothing
      m_Surface = Nothing
      ClearCaches()
      m_UUID = iReader.ReadGUID
      Return True
    End Function

    Public Overrides Function Write(ByVal writer As GH_IWriter) As Boolean
      writer.SetGuid("RefID", m_UUID)
      Return True
    End Function
    Public Overrides Function Read(ByVal reader As GH_IReader) As Boolean
      m_UUID = Guid.Empty
      m_Box = Nothing
      m_Surface = Nothing
      ClearCaches()
      ' Uses the same reset order as Read_WRM and reads the id from the "RefID" key that Write
      ' stores.
      m_UUID = reader.GetGuid("RefID")
      Return True
    End Function

#End Region

#Region "Component iPrompter functions (optional)"
    Shared Function GetSurface( _
          Optional ByVal ObjectPrompt As String = "Surface objects to reference", _
          Optional ByVal bAllowPreselect As Boolean = False, _
          Optional ByVal bAllowMultiple As Boolean = True) As System.Collections.Generic.List(Of EH_Surface)
      ' Prompts again while picks succeed and multiple selection is allowed, appending each
      ' round's references to this one list. A preselection or an empty Enter ends the loop with
      ' the gathered list, while cancelling returns Nothing and discards earlier picks.
      Dim rc As New System.Collections.Generic.List(Of EH_Surface)
      Do
        Select Case PromptForObjectReference(rc, bAllowPreselect, bAllowMultiple, ObjectPrompt)
          Case EH_RhinoGetterResult.Preselected ''Ready to solve
            Return rc
          Case EH_RhinoGetterResult.PickedOne, _
               EH_RhinoGetterResult.PickedMore ''All seems OK so far
            ' With single selection, one successful pick ends the loop.
            If Not bAllowMultiple Then Return rc
          Case EH_RhinoGetterResult.Nothing ''Use existing data
            Return rc
          Case EH_RhinoGetterResult.Cancel ''Abort operation
            Return Nothing
        End Select
      Loop
    End Function

    Shared Function PromptForObjectReference( _
                         ByVal rcList As System.Collections.Generic.List(Of EH_Surface), _
                         ByVal bAllowPreselect As Boolean, _
                         ByVal bAllowMultiple As Boolean, _
                         ByVal ObjectPrompt As String) As EH_RhinoGetterResult

      Dim go As New MRhinoGetObject
      If String.IsNullOrEmpty(ObjectPrompt) Then ObjectPrompt = "<Missing Getter Prompt>"
      go.SetCommandPrompt(ObjectPrompt)
      ' Only surface objects can be picked, and AcceptNothing lets the user finish with Enter and
      ' no pick.
      go.AcceptNothing(True)
      go.EnablePreSelect(bAllowPreselect)
      go.SetGeometryFilter(IRhinoGetObject.GEOMETRY_TYPE_FILTER.surface_object)

      Dim getResult As IRhinoGet.result
      ' GetObjects(1, -1) asks for at least one object with no upper limit; (1, 1) asks for
      ' exactly one.
      If bAllowMultiple Then getResult = go.GetObjects(1, -1) _
      Else getResult = go.GetObjects(1, 1)

      Select Case getResult

        Case IRhinoGet.result.object
          For i As Integer = 0 To go.ObjectCount - 1
            ' Each pick is stored as a reference by object id, not as a copy of its geometry.
            rcList.Add(New EH_Surface(go.Object(i).m_uuid))
            ' When a display conduit is active, the picked brep's edges are added to it as
            ' temporary curves; picks without a brep add none.
            If EH_InstanceServer.ActiveConduit Is Nothing Then Continue For
            Dim b As IOnBrep = go.Object(i).Brep
            If b Is Nothing Then Continue For
            For Each e As IOnBrepEdge In b.m_E
              EH_InstanceServer.ActiveConduit.AddTempCurve(e)
            Next
          Next
          ' Preselection is checked before the count, so a single preselected object still reports
          ' Preselected.
          If go.ObjectsWerePreSelected Then Return EH_RhinoGetterResult.Preselected
          If go.ObjectCount = 1 Then Return EH_RhinoGetterResult.PickedOne
          Return EH_RhinoGetterResult.PickedMore

        Case IRhinoGet.result.nothing
          Return EH_RhinoGetterResult.Nothing
        Case Else
          Return EH_RhinoGetterResult.Cancel

      End Select
    End Function
#End Region

#Region "Type Casters"
    Public Overrides Function CastFrom(ByVal source As Object) As Boolean
      Return EH_DataConverter.ToSurface(source, Me)
    End Function
    Public Overrides Function CastTo(Of T)(ByRef target As T) As Boolean
      ' Targets are tested in the order surface, brep, face, and each test returns a duplicate,
      ' not the cached object. A target type that accepts several of these, such as Object, gets
      ' the surface duplicate because that test comes first.
      If GetType(T).IsAssignableFrom(EH_TypeLib.t_on_surface) Then
        If Not LoadGeometry() Then Return False
        Dim output As Object = Surface.DuplicateSurface
        target = DirectCast(output, T)
        Return True
      End If

      If GetType(T).IsAssignableFrom(EH_TypeLib.t_on_brep) Then
        If Not LoadGeometry() Then Return False
        Dim output As Object = BRep.Duplicate
        target = DirectCast(output, T)
        Return True
      End If
      If GetType(T).IsAssignableFrom(EH_TypeLib.t_on_brepface) Then
        If Not LoadGeometry() Then Return False
        Dim output As Object = Face.Duplicate
        target = DirectCast(output, T)
        Return True
      End If

      Return False
    End Function
#End Region

#Region "Proxy class"
    Public Class EH_SurfaceProxy
      Inherits EH_GooProxy(Of EH_Surface)
      Public Sub New(ByVal Value As EH_Surface)
        MyBase.New(Value)
      End Sub

      ''' <summary>
      ''' No string parsing is supported
      ''' </summary>
      Public Overrides Function FromString(ByVal [in] As String) As Boolean
        Return False
      End Function

      <CategoryAttribute("Reference"), DescriptionAttribute("Object ID of referenced surface"), _
      DisplayName("Object ID"), _
      RefreshPropertiesAttribute(RefreshProperties.All)> _
      Public Property ObjectID() As String
        Get
          ' Referenced values show their id; local values show "none".
          If m_owner.IsReferencedGeometry Then _
          Return String.Format("{0}", m_owner.ReferenceID) _
          Else Return "none"
        End Get
        Set(ByVal value As String)
          ' The id can be edited only on referenced values; text that is not a valid Guid throws
          ' inside the Try and leaves the id unchanged.
          If Not m_owner.IsReferencedGeometry Then Return
          Try
            Dim tg As Guid = New Guid(value)
            m_owner.ReferenceID = tg
            m_owner.ClearCaches
          Catch ex As Exception

          End Try
        End Set
      End Property

      <CategoryAttribute("Topology"), DescriptionAttribute("Number of edges")> _
      Public ReadOnly Property EdgeCount() As Integer
        Get
          ' BRep runs LoadGeometry, so these counts read 0 when the geometry cannot be loaded.
          If m_owner.BRep Is Nothing Then Return 0
          Return m_owner.BRep.m_E.Count
        End Get
      End Property
      <CategoryAttribute("Topology"), DescriptionAttribute("Number of vertices")> _
      Public ReadOnly Property VertexCount() As Integer
        Get
          If m_owner.BRep Is Nothing Then Return 0
          Return m_owner.BRep.m_V.Count
        End Get
      End Property
      <CategoryAttribute("Topology"), DescriptionAttribute("Number of loops")> _
      Public ReadOnly Property LoopCount() As Integer
        Get
          If m_owner.BRep Is Nothing Then Return 0
          Return m_owner.BRep.m_L.Count
        End Get
      End Property
      <CategoryAttribute("Properties"), DescriptionAttribute("Solid (closed) Surface")> _
      Public ReadOnly Property Solid() As Boolean
        Get
          If m_owner.BRep Is Nothing Then Return False
          Return m_owner.BRep.IsSolid
        End Get
      End Property
      <CategoryAttribute("Properties"), DescriptionAttribute("True if surface is trimmed")> _
      Public ReadOnly Property Trimmed() As Boolean
        Get
          Return m_owner.Trimmed
        End Get
      End Property
      <CategoryAttribute("Properties"), DescriptionAttribute("Valid surface geometry")> _
      Public ReadOnly Property Planar() As Boolean
        Get
          If m_owner.BRep Is Nothing Then Return False
          Return m_owner.Face.IsPlanar
        End Get
      End Property
      <CategoryAttribute("Properties"), DescriptionAttribute("True if surface is singular along u or v")> _
      Public ReadOnly Property Singular() As Boolean
        Get
          If m_owner.BRep Is Nothing Then Return False
          ' IsSingular(0) checks the u direction and IsSingular(1) the v direction; either one is
          ' enough. Closed and Periodic below follow the same pattern.
          If m_owner.Face.IsSingular(0) Then Return True
          If m_owner.Face.IsSingular(1) Then Return True
          Return False
        End Get
      End Property
      <CategoryAttribute("Properties"), DescriptionAttribute("True if surface is closed along u or v")> _
      Public ReadOnly Property Closed() As Boolean
        Get
          If m_owner.BRep Is Nothing Then Return False
          If m_owner.Face.IsClosed(0) Then Return True
          If m_owner.Face.IsClosed(1) Then Return True
          Return False
        End Get
      End Property
      <CategoryAttribute("Properties"), DescriptionAttribute("True if surface is periodic along u or v")> _
      Public ReadOnly Property Periodic() As Boolean
        Get
          If m_owner.BRep Is Nothing Then Return False
          If m_owner.Face.IsPeriodic(0) Then Return True
          If m_owner.Face.IsPeriodic(1) Then Return True
          Return False
        End Get
      End Property
      <CategoryAttribute("Properties"), DescriptionAttribute("True if surface is deformable")> _
      Public ReadOnly Property Deformable() As Boolean
        Get
          If m_owner.BRep Is Nothing Then Return False
          Return m_owner.Face.IsDeformable
        End Get
      End Property
      <CategoryAttribute("Geometry"), DescriptionAttribute("Surface area")> _
      Public ReadOnly Property Area() As String
        Get
          ' When the geometry cannot be loaded, NaN is shown as text instead of an area.
          If m_owner.BRep Is Nothing Then Return String.Format("{0}", Double.NaN)
          Dim mp As New OnMassProperties
          ' Only the area flag is set, so no moments are computed; the area is formatted with
          ' three decimals and the document unit symbol.
          m_owner.BRep.AreaMassProperties(mp, True, False, False, False)
          Return String.Format("{0:0.000} {1}²", mp.Area, EH_DataConverter.RhinoUnitSymbol)
        End Get
      End Property
      <CategoryAttribute("Geometry"), DescriptionAttribute("Surface volume")> _
      Public ReadOnly Property Volume() As String
        Get
          If m_owner.BRep Is Nothing Then Return String.Format("{0}", Double.NaN)
          ' Volume is reported only for solid, manifold breps; any other brep gets an explanatory
          ' text instead of a number.
          If Not m_owner.BRep.IsSolid Then Return "Non-solid surface"
          If Not m_owner.BRep.IsManifold Then Return "Non-manifold surface"
          Dim mp As New OnMassProperties
          ' The bounding box centre is passed as the base point of the volume computation.
          m_owner.BRep.VolumeMassProperties(mp, True, False, False, False, m_owner.Boundingbox.Center)
          Return String.Format("{0:0.000} {1}³", mp.Volume, EH_DataConverter.RhinoUnitSymbol)
        End Get
      End Property
    End Class

#End Region
  End Class
End Namespace
