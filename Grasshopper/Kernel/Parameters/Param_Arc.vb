' Defines a Grasshopper parameter that holds circular arcs, lets the user pick them in Rhino, and
' previews and bakes them. Interactive picking runs through the shared GetArc helper, which is
' called once for a single value or repeatedly for a list. Preview geometry is cached in one curve
' bucket that BakePreview creates and hands to the display conduit. Solution_Blank and
' ClearPreviewGeometry drop that cache, so the next preview rebuilds it from current data.
Imports RMA.OpenNURBS
Imports Grasshopper.Kernel
Imports Grasshopper.Display
Imports Grasshopper.Plugin
Imports RMA.Rhino
Imports Grasshopper.GUI.HTML

Namespace Kernel.Parameters
Public Class Param_Arc
  Inherits EH_PersistentParam(Of Types.EH_Arc)

#Region " Private members "
  Protected m_ArcBucket As EH_CurveBucket
#End Region

#Region " Constructor "
  Public Sub New()
    MyBase.New(New EH_InstanceDescription("Circular Arc", "Arc", "Represents a list of 3D Arcs", "Params", "Geometry"))
  End Sub

  Protected Overrides Function InstantiateT() As Types.EH_Arc
    Return New Types.EH_Arc
  End Function

  ''' <summary>
  ''' When the caller already has an instance, the picked arc is written into it; otherwise the
  ''' ByRef value is replaced with a new wrapper. Enter without a pick passes through as nothing,
  ''' and every other outcome becomes cancel.
  ''' </summary>
  Protected Overrides Function Prompt_Singular(ByRef value As Types.EH_Arc) As RMA.Rhino.IRhinoCommand.result
    Dim pickArc As OnArc = Nothing

    Select Case GetArc(pickArc)

      Case IRhinoCommand.result.success
        If value IsNot Nothing Then
          value.Set(pickArc)
        Else
          value = New Types.EH_Arc(pickArc)
        End If
        Return IRhinoCommand.result.success

      Case IRhinoCommand.result.[nothing]
        Return IRhinoCommand.result.[nothing]

      Case Else
        Return IRhinoCommand.result.cancel

    End Select
  End Function
  Protected Overrides Function Prompt_Plural(ByVal values As List(Of Types.EH_Arc)) As RMA.Rhino.IRhinoCommand.result
    Dim eReturn As IRhinoCommand.result, arcList As New List(Of Types.EH_Arc)
    Dim pickArc As OnArc, tempConduit As EH_Conduit

    tempConduit = EH_InstanceServer.ActiveConduit

    ' Picking continues until GetArc returns anything but success, whether the user pressed Enter
    ' or cancelled, so arcs already picked are kept either way. Each pick is also added to the
    ' active conduit as a temporary curve and the view is redrawn, so earlier picks stay visible.
    Do
      pickArc = Nothing
      eReturn = GetArc(pickArc)
      If eReturn <> IRhinoCommand.result.success Then Exit Do

      arcList.Add(New Types.EH_Arc(pickArc))

      If tempConduit IsNot Nothing Then
        tempConduit.AddTempCurve(New OnArcCurve(pickArc))
        RhUtil.RhinoApp.ActiveDoc.Regen()
      End If
    Loop

    ' Only an empty pick list counts as cancel; otherwise the picks are appended to the caller's
    ' list rather than replacing it.
    If arcList.Count = 0 Then Return IRhinoCommand.result.cancel

    values.AddRange(arcList)
    Return IRhinoCommand.result.success
  End Function
#End Region

#Region " Static Utility "
  Public Shared Function GetArc(ByRef iPickSegment As OnArc) As RMA.Rhino.IRhinoCommand.result
    ' A fresh OnArc is created when the caller passes none, so the getter has an object to fill
    ' and the ByRef argument carries the result back.
    If iPickSegment Is Nothing Then iPickSegment = New OnArc

    Dim arc_args As New MArgsRhinoGetArc
    arc_args.SetAllowDeformable(False)
    arc_args.SetAcceptNumber(False)
    Return RhUtil.RhinoGetArc(arc_args, iPickSegment)
  End Function
#End Region

#Region " Solution management "
  Protected Friend Overrides Sub Solution_Blank()
    MyBase.Solution_Blank()

    ' Reset caches
    If m_ArcBucket IsNot Nothing Then m_ArcBucket = Nothing
  End Sub

  Public Overrides Sub ClearPreviewGeometry( _
      ByVal iConduit As EH_Conduit)

    ' The bucket is removed from the conduit and marked expired before the reference is dropped,
    ' which makes the next BakePreview build a new bucket.
    If m_ArcBucket IsNot Nothing Then
      If iConduit IsNot Nothing Then iConduit.RemoveBucket(m_ArcBucket)
      m_ArcBucket.Expired = True
      m_ArcBucket = Nothing
    End If
  End Sub
  Public Overrides Sub BakeGeometry(ByVal iDoc As MRhinoDoc, Optional ByVal obj_att As IRhinoObjectAttributes = Nothing)
    ' An empty data set bakes nothing; when no attributes are passed, the default bake attributes
    ' are used.
    If Me.m_VolatileData.Count = 0 Then Exit Sub
    If obj_att Is Nothing Then obj_att = EH_ActiveObject.BakeGeometryDefaultAttributes

    For Each arc As Types.EH_Arc In Me.m_VolatileData
      If arc Is Nothing Then Continue For
      ' Zero-radius arcs are skipped. A negative radius is made positive on the stored arc itself
      ' before baking, so the volatile item changes too.
      If arc.radius = 0 Then Continue For
      If arc.radius < 0 Then arc.radius = Math.Abs(arc.radius)
      arc.AddToDocument(iDoc, obj_att)
    Next
  End Sub
  Public Overrides Sub BakePreview(ByVal iConduit As EH_Conduit)
    If iConduit Is Nothing Then Exit Sub

    ' Rebuild arc cache
    If Me.VolatileDataCount = 0 Then
      m_ArcBucket = Nothing ' Clear cache if no data is present
      Exit Sub
    End If

    Dim arcData As New List(Of OnCurve)
    For Each arc As Types.EH_Arc In Me.m_VolatileData
      If arc Is Nothing Then Continue For
      arcData.Add(New OnArcCurve(arc))
    Next

    ' A bucket is built only when none is cached, so later calls republish the same bucket until
    ' Solution_Blank or ClearPreviewGeometry clears it.
    If m_ArcBucket Is Nothing Then m_ArcBucket = New EH_CurveBucket(Me, arcData)

    ' Publish to conduit
    If m_ArcBucket Is Nothing Then Exit Sub
    iConduit.AddBucket(m_ArcBucket)
  End Sub
#End Region

#Region " GUI "
  Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Default_24x24_ArcParameter
    End Get
  End Property
  Public Overrides ReadOnly Property PreviewCapable() As Boolean
    Get
      Return True
    End Get
  End Property
#End Region

#Region " Local Help "
  Protected Friend Overrides Function HtmlHelp_Source() As String
    Dim html As New EH_HtmlFormatter(Me)

    html.Title = "Arc parameter"
    html.Description = "Represents a list of Circular Arc primitives. Arcs are stored as parametric (non-nurbs) curves internally and can thus not be linked to arc-like curve objects in the Rhino model since arcs in Rhino are not guaranteed to remain arcs; both linear transforms and morphs might turn them into elliptical arcs or nurbs curves. <BR> <BR> " & Chr(13) & Chr(10) & _
                       "Arc parameters are capable of storing persistent data. You can set the persistent records through the parameter menu."
    html.ContactURI = "support@parametric-tools.example"
    html.AddRemark("Arcs can instantiate themselves from other parametric circles and arcs and from arc-like curves. Although Arc parameters do not accept Rhino object references, they are able to recognize arc-like nurbs curves when they are offered as input. This means you can sometimes feed arcs and circles through components that accept and output curve geometry and still end up with valid arcs on the other end.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)
    html.AddRemark("If confronted with uncastable data, the parameter will contain an error message for each failed conversion", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)

    Return html.HtmlFormat
  End Function

#End Region

#Region " IO "
  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{04D3EACE-DEAA-475e-9E69-8F804D687998}")
    End Get
  End Property
#End Region

End Class
End Namespace
