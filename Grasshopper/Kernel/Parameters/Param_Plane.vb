' Holds plane values as a persistent parameter, lets the user pick planes in the viewport,
' previews them and bakes them into the document as block instances. Prompting runs from
' Prompt_Plural to Prompt_Singular to GetPlane. GetPlane asks for an origin or a world-plane
' option, then an x-direction point through MRhinoGetPlane_X, then a y-direction point through
' MRhinoGetPlane_Y. Both getters rebuild an OnPlane on each mouse move and draw it as a small
' grid. Preview uses one EH_PlaneBucket, built lazily over the volatile data and dropped on
' solution blank or clear. Baking finds or creates one shared unit-grid block definition and
' places one instance of it per plane.
Imports System.Runtime.InteropServices
Imports GH_IO.Serialization

Imports Grasshopper.Display
Imports Grasshopper.Plugin

Imports RMA.Rhino
Imports RMA.OpenNURBS
Imports System.Drawing
Imports System


Namespace Kernel.Parameters
''' <summary>
''' Represents a persistent plane param.
''' </summary>
Public Class Param_Plane : Inherits EH_PersistentParam(Of Types.EH_Plane)

#Region "members"
  ''' <summary>
  ''' Cached preview bucket. It is Nothing until BakePreview runs with volatile data, and it is
  ''' reset by Solution_Blank, ClearPreviewGeometry and BakePreview when there is no data.
  ''' </summary>
  Protected m_PlaneBucket As EH_PlaneBucket
  ''' <summary>
  ''' Shared name used to look up and store the grid block definition, so every baked plane from any
  ''' instance of this parameter refers to the same definition.
  ''' </summary>
  Protected Shared plane_block_name As String = "*grasshopper_plane_object"
#End Region

  Public Sub New()
    MyBase.New(New EH_InstanceDescription("Plane", "Pln", "Represents a list of 3D Planes", "Params", "Geometry"), False)
  End Sub

  Protected Overrides Function InstantiateT() As Types.EH_Plane
    Return New Types.EH_Plane
  End Function

  ''' <summary>
  ''' value is overwritten only on success, so after nothing or cancel the caller's plane is
  ''' unchanged. Any GetPlane result other than success or nothing is reported as cancel.
  ''' </summary>
  Protected Overrides Function Prompt_Singular(ByRef value As Types.EH_Plane) As IRhinoCommand.result
    Dim new_value As New Types.EH_Plane
    Select Case GetPlane(new_value)
      Case IRhinoCommand.result.success
        value = new_value
        Return IRhinoCommand.result.success
      Case IRhinoCommand.result.nothing
        Return IRhinoCommand.result.nothing
      Case Else
        Return IRhinoCommand.result.cancel
    End Select
  End Function

  ''' <summary>
  ''' Keeps prompting until the user accepts nothing. Each accepted plane is added to the active
  ''' conduit as a temporary preview and the document is regenerated so it shows at once. A cancel
  ''' at any point discards every collected plane and leaves value untouched. Otherwise planes are
  ''' appended, so existing items are kept.
  ''' </summary>
  Protected Overrides Function Prompt_Plural(ByVal value As List(Of Types.EH_Plane)) As IRhinoCommand.result
#If DEBUG Then
    ASSERT_Util.ASSERT(Not EH_InstanceServer.ActiveConduit Is Nothing, "Pipeline is not instantiated")
#End If
    Dim planes As New List(Of Types.EH_Plane)
    While True
      Dim plane_value As New Types.EH_Plane
      Select Case Prompt_Singular(plane_value)
        Case IRhinoCommand.result.success
          planes.Add(plane_value)
          EH_InstanceServer.ActiveConduit.AddTempPlane(plane_value)
          RhUtil.RhinoApp.ActiveDoc.Regen()
        Case IRhinoCommand.result.nothing
          Exit While
        Case IRhinoCommand.result.cancel
          Return IRhinoCommand.result.cancel
      End Select
    End While
    ' Ending with nothing before any plane was picked counts as cancel, not as success with an
    ' empty list.
    If planes.Count = 0 Then Return IRhinoCommand.result.cancel
    value.AddRange(planes)
    Return IRhinoCommand.result.success
  End Function

  ''' <summary>
  ''' Three-stage interactive pick. It returns success with iPlane set, nothing when the user
  ''' accepts nothing at any stage or picks a degenerate direction, and cancel for anything else.
  ''' iPlane is assigned only on success.
  ''' </summary>
  Public Shared Function GetPlane(ByRef iPlane As Types.EH_Plane) As IRhinoCommand.result

    Dim origin As New MRhinoGetPoint
    origin.SetCommandPrompt("Plane origin")
    origin.AddCommandOption(New MRhinoCommandOptionName("WorldXY"))
    origin.AddCommandOption(New MRhinoCommandOptionName("WorldXZ"))
    origin.AddCommandOption(New MRhinoCommandOptionName("WorldYZ"))
    ' Lets Enter return nothing, which is the signal Prompt_Plural uses to end its loop.
    origin.AcceptNothing(True)
    Dim plane As MRhinoGetPlane_X
    Dim spine As MRhinoGetPlane_Y
    Dim P0 As On3dPoint = Nothing

#Region "retrieve origin"
    Select Case origin.GetPoint
      Case IRhinoGet.result.point
        P0 = origin.Point
      Case IRhinoGet.result.option
        Select Case origin.Option.m_english_option_name
          Case "WorldXY"
            ' Each world plane is an origin at (0,0,0) plus two axis vectors: XY uses (1,0,0) and
            ' (0,1,0), XZ uses (1,0,0) and (0,0,1), and YZ uses (0,1,0) and (0,0,1).
            iPlane = New Types.EH_Plane(New On3dPoint(0, 0, 0), New On3dVector(1, 0, 0), New On3dVector(0, 1, 0))
            Return IRhinoCommand.result.success
          Case "WorldXZ"
            iPlane = New Types.EH_Plane(New On3dPoint(0, 0, 0), New On3dVector(1, 0, 0), New On3dVector(0, 0, 1))
            Return IRhinoCommand.result.success
          Case "WorldYZ"
            iPlane = New Types.EH_Plane(New On3dPoint(0, 0, 0), New On3dVector(0, 1, 0), New On3dVector(0, 0, 1))
            Return IRhinoCommand.result.success
        End Select
      Case IRhinoGet.result.nothing
        Return IRhinoCommand.result.nothing
      Case Else
        Return IRhinoCommand.result.cancel
    End Select
#End Region

#Region "retrieve x-axis"
    Dim P1 As On3dPoint = Nothing
    Dim P As On3dVector = Nothing
    ' The x getter uses P0 as its base point, so its preview grid is centred on the chosen origin.
    plane = New MRhinoGetPlane_X("Plane x-direction", P0)
    Select Case plane.GetPoint
      Case IRhinoGet.result.point
        P1 = plane.Point
        ' P is the x-direction from the origin to the picked point. For example, P0 (1,2,0) and P1
        ' (4,2,0) give P (3,0,0). A tiny P means the second pick landed on the origin, so no axis
        ' can be formed and the pick counts as nothing.
        P = P1 - CType(P0, IOn3dPoint)
        If P.IsTiny Then Return IRhinoCommand.result.nothing
      Case IRhinoGet.result.nothing
        Return IRhinoCommand.result.nothing
      Case Else
        Return IRhinoCommand.result.cancel
    End Select
#End Region

#Region "retrieve y-axis"
    ' The y getter is constrained to the plane through P0 whose normal is P, so every picked
    ' y-direction is perpendicular to the x-axis.
    spine = New MRhinoGetPlane_Y("Plane y-direction", P0, P)
    Select Case spine.GetPoint
      Case IRhinoGet.result.point
        ' spine.Plane is set only in OnMouseMove. It is Nothing if the cursor never moved or last
        ' sat on the origin, and then the pick counts as nothing. Otherwise the result is the
        ' plane from the last mouse move.
        If spine.Plane Is Nothing Then Return IRhinoCommand.result.nothing
        iPlane = New Types.EH_Plane(spine.Plane)
        Return IRhinoCommand.result.success
      Case IRhinoGet.result.nothing
        Return IRhinoCommand.result.nothing
      Case Else
        Return IRhinoCommand.result.cancel
    End Select
#End Region

  End Function

  ''' <summary>
  ''' Point getter for the x-direction. It tracks a preview plane whose first axis follows the
  ''' cursor.
  ''' </summary>
  Public Class MRhinoGetPlane_X : Inherits MRhinoGetPoint

#Region "members"
    Protected m_Plane As OnPlane
#End Region

    Public Sub New(ByVal iPrompt As String, ByVal iOrigin As On3dPoint)
      MyBase.SetCommandPrompt(iPrompt)
      MyBase.SetBasePoint(iOrigin)
      MyBase.AcceptNothing(True)
    End Sub

    Public Overrides Sub OnMouseMove(ByVal vp As MRhinoViewport, ByVal nFlags As UInteger, ByVal point As IOn3dPoint, ByVal view_wnd_point As System.Drawing.Point)
      MyBase.OnMouseMove(vp, nFlags, point, view_wnd_point)
      Dim zp, xp, yp As On3dVector
      yp = New On3dPoint(point) - CType(MyBase.BasePoint, IOn3dPoint)
      If yp.IsTiny Or yp.IsZero Then
        m_Plane = Nothing
        Exit Sub
      End If
      yp.Unitize()
      ' Picks a helper vector that is not parallel to the direction: world X if the direction is
      ' exactly vertical, world Z otherwise. Their cross product gives the second axis. For
      ' example, (1,0,0) × (0,0,1) = (0,-1,0), and (0,0,1) × (1,0,0) = (0,1,0).
      If yp.x = 0.0# And yp.y = 0.0# Then
        xp = (New On3dVector(1.0, 0.0, 0.0))
      Else
        xp = (New On3dVector(0.0, 0.0, 1.0))
      End If
      zp = OnUtil.ON_CrossProduct(yp, xp)
      m_Plane = New OnPlane(MyBase.BasePoint, yp, zp)
    End Sub

    Public Overrides Sub DynamicDraw(ByVal hdc As IntPtr, ByVal viewport As MRhinoViewport, ByVal pt As IOn3dPoint)
      viewport.DrawPoint(MyBase.BasePoint)
      viewport.DrawActivePoint(pt)
      ' While no valid direction exists, only the origin and the cursor point are drawn. Otherwise
      ' the plane is shown as a grid of 10 lines, spacing 1.0, with every fifth line thick, in the
      ' preview wire colour.
      If m_Plane Is Nothing Then Exit Sub
      Dim cp As New On3dmConstructionPlane
      cp.m_plane = Plane
      cp.m_grid_line_count = 10
      cp.m_grid_spacing = 1.0
      cp.m_grid_thick_frequency = 5
      viewport.DrawConstructionPlane(cp, True, True, EH_Conduit.PreviewWireColour, EH_Conduit.PreviewWireColour)
    End Sub

    Public ReadOnly Property Plane() As OnPlane
      Get
        Return m_Plane
      End Get
    End Property

  End Class

  ''' <summary>
  ''' Point getter for the y-direction. Its points are constrained to the plane normal to the fixed
  ''' x-axis, and each mouse move builds the candidate final plane from that x-axis and the cursor
  ''' direction.
  ''' </summary>
  Public Class MRhinoGetPlane_Y : Inherits MRhinoGetPoint

#Region "members"
    Protected m_Plane As OnPlane
    Protected m_XAxis As On3dVector
#End Region

    Public Sub New(ByVal iPrompt As String, ByVal iOrigin As On3dPoint, ByVal iXAxis As On3dVector)
      MyBase.SetCommandPrompt(iPrompt)
      MyBase.SetBasePoint(iOrigin)
      Dim xy_plane As New OnPlane(iOrigin, iXAxis)
      MyBase.Constrain(xy_plane)
      m_XAxis = iXAxis
      MyBase.AcceptNothing(True)
    End Sub

    Public Overrides Sub OnMouseMove(ByVal vp As MRhinoViewport, ByVal nFlags As UInteger, ByVal point As IOn3dPoint, ByVal view_wnd_point As System.Drawing.Point)
      MyBase.OnMouseMove(vp, nFlags, point, view_wnd_point)
      Dim yp As On3dVector = New On3dPoint(point) - CType(MyBase.BasePoint, IOn3dPoint)
      If yp.IsTiny Or yp.IsZero Then
        m_Plane = Nothing
        Exit Sub
      End If
      yp.Unitize()
      ' Because of the constraint, yp is perpendicular to m_XAxis. For example, x-axis (3,0,0) and
      ' a cursor at origin+(0,2,0) give yp (0,1,0).
      m_Plane = New OnPlane(MyBase.BasePoint, m_XAxis, yp)
    End Sub

    Public Overrides Sub DynamicDraw(ByVal hdc As IntPtr, ByVal viewport As MRhinoViewport, ByVal pt As IOn3dPoint)
      viewport.DrawPoint(MyBase.BasePoint)
      viewport.DrawActivePoint(pt)
      If m_Plane Is Nothing Then Exit Sub
      Dim cp As New On3dmConstructionPlane
      cp.m_plane = Plane
      cp.m_grid_line_count = 10
      cp.m_grid_spacing = 1.0
      cp.m_grid_thick_frequency = 5
      viewport.DrawConstructionPlane(cp, True, True, EH_Conduit.PreviewWireColour, EH_Conduit.PreviewWireColour)
    End Sub

    Public ReadOnly Property Plane() As OnPlane
      Get
        Return m_Plane
      End Get
    End Property

  End Class

#Region "Param interface"
  Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Default_24x24_PlaneParameter
    End Get
  End Property

  Public Overrides ReadOnly Property PreviewCapable() As Boolean
    Get
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Forgetting the bucket makes the next BakePreview build a fresh one over the new volatile data.
  ''' </summary>
  Protected Friend Overrides Sub Solution_Blank()
    MyBase.Solution_Blank()
    If m_PlaneBucket Is Nothing Then Exit Sub
    m_PlaneBucket = Nothing
  End Sub

  ''' <summary>
  ''' Builds the bucket over m_VolatileData on first use, reuses it afterwards, and registers it
  ''' with the conduit on every call. With no volatile data the cached bucket is dropped and nothing
  ''' is registered.
  ''' </summary>
  Public Overrides Sub BakePreview(ByVal iConduit As EH_Conduit)
    If iConduit Is Nothing Then Exit Sub
    If VolatileDataCount = 0 Then
      If Not m_PlaneBucket Is Nothing Then
        m_PlaneBucket = Nothing
      End If
      Exit Sub
    End If
    If m_PlaneBucket Is Nothing Then m_PlaneBucket = New EH_PlaneBucket(Me, m_VolatileData)
    If m_PlaneBucket Is Nothing Then
      Exit Sub
    End If
    iConduit.AddBucket(m_PlaneBucket)
  End Sub

  ''' <summary>
  ''' Even with a Nothing conduit, the bucket is still marked expired and released.
  ''' </summary>
  Public Overrides Sub ClearPreviewGeometry(ByVal iConduit As EH_Conduit)
    If m_PlaneBucket Is Nothing Then Exit Sub
    If Not iConduit Is Nothing Then iConduit.RemoveBucket(m_PlaneBucket)
    m_PlaneBucket.Expired = True
    m_PlaneBucket = Nothing
  End Sub

  ''' <summary>
  ''' Adds a real curve object to the document and records it. These objects exist only long enough
  ''' to define the block.
  ''' </summary>
  Protected Shared Sub AppendBlockLine(ByVal iDoc As MRhinoDoc, ByVal list As List(Of MRhinoObject), ByVal A As IOn3dPoint, ByVal B As IOn3dPoint)
    Dim rh_object As MRhinoCurveObject = iDoc.AddCurveObject(New OnLine(A, B))
    list.Add(rh_object)
  End Sub

  ''' <summary>
  ''' Returns the index of the shared grid block, creating the definition on first use.
  ''' </summary>
  Protected Shared Function PlaneBlockIndex(ByVal iDoc As MRhinoDoc) As Integer
    Dim idx_def As Integer = iDoc.m_instance_definition_table.FindInstanceDefinition(plane_block_name)
    If idx_def >= 0 Then Return idx_def

    Dim bpy As New OnInstanceDefinition
    bpy.SetName(plane_block_name)
    Dim iRhinoObject As MRhinoObject
    Dim list As New List(Of MRhinoObject)

#Region "Draw grid"
    ' idx takes the values -1, -0.5, 0, 0.5 and 1. The bound sits slightly above 1.0 so the line
    ' at 1.0 is included. That gives 5 lines in each direction, a grid spanning -1 to 1 in world
    ' XY.
    Dim idx As Double = -1.0#
    Do
      'grid lines
      AppendBlockLine(iDoc, list, New On3dPoint(idx, -1, 0), New On3dPoint(idx, 1, 0))
      AppendBlockLine(iDoc, list, New On3dPoint(-1, idx, 0), New On3dPoint(1, idx, 0))
      idx += 0.5#
    Loop While idx <= 1.01#
#End Region

    ' Once the definition is added, the loose curve objects are deleted from the document so only
    ' the definition remains.
    idx_def = iDoc.m_instance_definition_table.AddInstanceDefinition(bpy, list.ToArray)
    For Each iRhinoObject In list
      iDoc.DeleteObject(New MRhinoObjRef(iRhinoObject), True, True)
    Next
    Return idx_def
  End Function

  ''' <summary>
  ''' Places one block instance for p. It returns Nothing for a null or invalid plane, a missing
  ''' definition, or when the document does not accept the object.
  ''' </summary>
  Protected Shared Function BakePlane(ByVal iDoc As MRhinoDoc, ByVal p As IOnPlane, ByVal obj_att As IRhinoObjectAttributes) As MRhinoInstanceObject
    If p Is Nothing Then Return Nothing
    If Not p.IsValid Then Return Nothing

    Dim idx_def As Integer = PlaneBlockIndex(iDoc)
    If idx_def < 0 Then Return Nothing
    Dim idef As IRhinoInstanceDefinition = iDoc.m_instance_definition_table(idx_def)
    If idef Is Nothing Then Return Nothing

    Dim xform As New OnXform
    ' The change of basis between p and world XY becomes the instance transform, moving the grid
    ' built around the world origin onto p.
    xform.ChangeBasis(p, OnPlane.World_xy)

    Dim rhino_object As New MRhinoInstanceObject
    rhino_object.SetInstanceDefinition(idef)
    rhino_object.SetInstanceTransform(xform)
    If Not obj_att Is Nothing Then rhino_object.ModifyAttributes(obj_att)
    If iDoc.AddObject(rhino_object) Then Return rhino_object
    Return Nothing
  End Function

  ''' <summary>
  ''' Bakes each volatile plane. BakePlane's result is ignored, so a plane that fails is skipped
  ''' without notice.
  ''' </summary>
  Public Overrides Sub BakeGeometry(ByVal iDoc As MRhinoDoc, Optional ByVal obj_att As IRhinoObjectAttributes = Nothing)
    If m_VolatileData.Count = 0 Then Exit Sub
    If obj_att Is Nothing Then obj_att = EH_ActiveObject.BakeGeometryDefaultAttributes()

    For Each plane_value As Types.EH_Plane In m_VolatileData
      BakePlane(iDoc, plane_value, obj_att)
    Next

  End Sub

#End Region

#Region "XML documentation"
  Protected Friend Overrides Function HtmlHelp_Source() As String
    Dim html As New GUI.HTML.EH_HtmlFormatter(Me)
    html.Title = "Plane parameter"
    html.Description = "Represents a list of Plane primitives. Planes are defined by an origin point and three axis vectors. They represent local coordinate-systems which are often used in transformation operations. <BR> " & vbCrLf & _
                       "Plane parameters are capable of storing persistent data. You can set the persistent records through the parameter menu."
    html.ContactURI = "author@plugin.example"
    html.AddRemark("Planes are previewed as small C-plane grid systems. The extent of these grids is always 1.0 in each direction, which could mean that the preview is far too small or way too big for your purposes. At present, there is no way to adjust the size of the preview widgets.", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
    html.AddRemark("Planes can instantiate themselves from a number of different data types. Anything that can be represented by a point can also be represented by a plane." & _
                    "When confronted with point data (p), a new plane parallel to the World XY plane is created with the origin at (p). Planes can also be instantiated from planar curves and surfaces.", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
    html.AddRemark("If confronted with uncastable data, the parameter will contain an error message for each failed conversion", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
    Return html.HtmlFormat()
  End Function
#End Region

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{4F8984C4-7C7A-4d69-B0A2-183CBB330D20}")
    End Get
  End Property

  ''' <summary>
  ''' Projects the 8 box corners onto P as (u,v) parameters, takes their min and max, and pads each
  ''' extent by 1.0. For example, corners with u in [0,4] and v in [-2,2] give a surface spanning u
  ''' [-1,5] and v [-3,3]. It returns Nothing for an invalid plane or box.
  ''' </summary>
  Public Shared Function PlaneThroughBox(ByVal P As IOnPlane, ByVal B As IOnBoundingBox) As OnPlaneSurface
    If Not P.IsValid Then Return Nothing
    If Not B.IsValid Then Return Nothing

    Dim u(0 To 7) As Double 'parameters of corners of B
    Dim v(0 To 7) As Double
    P.ClosestPointTo(B.Corner(0, 0, 0), u(0), v(0))
    P.ClosestPointTo(B.Corner(1, 0, 0), u(1), v(1))
    P.ClosestPointTo(B.Corner(1, 1, 0), u(2), v(2))
    P.ClosestPointTo(B.Corner(0, 1, 0), u(3), v(3))
    P.ClosestPointTo(B.Corner(0, 0, 1), u(4), v(4))
    P.ClosestPointTo(B.Corner(1, 0, 1), u(5), v(5))
    P.ClosestPointTo(B.Corner(1, 1, 1), u(6), v(6))
    P.ClosestPointTo(B.Corner(0, 1, 1), u(7), v(7))
    ' In .NET, Double.MinValue is the most negative double, so it is a correct seed for the
    ' running maximums.
    Dim uu() As Double = {Double.MaxValue, Double.MinValue}
    Dim vv() As Double = {Double.MaxValue, Double.MinValue}
    Dim i As Integer
    For i = 0 To 7
      uu(0) = Math.Min(uu(0), u(i))
      uu(1) = Math.Max(uu(1), u(i))
      vv(0) = Math.Min(vv(0), v(i))
      vv(1) = Math.Max(vv(1), v(i))
    Next
    Dim Q As New OnPlaneSurface(P)
    Q.SetExtents(0, New OnInterval(uu(0) - 1.0, uu(1) + 1.0), True)
    Q.SetExtents(1, New OnInterval(vv(0) - 1.0, vv(1) + 1.0), True)
    Return Q
  End Function
End Class
End Namespace
