Imports System.Drawing
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace Display

  ''' <summary>
  ''' The preview conduit of one definition. Objects bake their preview geometry into it as
  ''' buckets; the host draws the buckets (wires, then faces) while the conduit is enabled.
  ''' Temporary geometry (picks in progress) is kept beside the buckets.
  ''' </summary>
  Public Class EH_Conduit
    Implements IEH_ConduitClippingBox
    Implements IDisposable

#Region "Members"
    ''' <summary>
    ''' Set in the constructor and cleared by Dispose; only its PreviewMode is read, and only once,
    ''' at construction.
    ''' </summary>
    Protected m_definition As EH_Definition
    Protected m_mode As EH_ConduitMode
    Protected m_enabled As Boolean
    ''' <summary>
    ''' Holds each bucket at most once, in the order added; AddBucket rejects Nothing and
    ''' duplicates.
    ''' </summary>
    Protected m_buckets As New List(Of IEH_ConduitBucket)
    ''' <summary>
    ''' Mixed geometry kept apart from the buckets; lines and vectors are both stored as OnLine, so
    ''' the list itself cannot tell them apart.
    ''' </summary>
    Protected m_temp As New List(Of Object)
    ''' <summary>
    ''' The union of the boxes the buckets grew; it is Nothing until the first GrowClippingBox and
    ''' again after ResetClippingBox.
    ''' </summary>
    Protected m_box As OnBoundingBox
    Protected m_pipeline As Object
    Protected m_use_ogl As Boolean

    ''' <summary>
    ''' Set by SetupAttributes and kept until the next call; Nothing until the first call.
    ''' </summary>
    Protected m_wire As OnColor
    Protected m_material As MDisplayPipelineMaterial

    ''' <summary>
    ''' Per-instance defaults: green (80, 200, 30) for selected and red (150, 0, 0) for unselected,
    ''' for both wires and shaded materials.
    ''' </summary>
    Public default_SelectedWireColour As New OnColor(Color.FromArgb(80, 200, 30))
    Public default_UnselectedWireColour As New OnColor(Color.FromArgb(150, 0, 0))
    Public default_SelectedMaterial As MDisplayPipelineMaterial = New MDisplayPipelineMaterial(New EH_OGLShader(Color.FromArgb(80, 200, 30)))
    Public default_UnselectedMaterial As MDisplayPipelineMaterial = New MDisplayPipelineMaterial(New EH_OGLShader(Color.FromArgb(150, 0, 0)))

    ''' <summary>
    ''' Shared by all conduits and separate from the instance defaults above, so changing them
    ''' leaves those defaults as they are.
    ''' </summary>
    Public Shared PreviewWireColour As Color = Color.FromArgb(150, 0, 0)
    Public Shared UnselectedWireColour As Color = Color.FromArgb(150, 0, 0)
#End Region

#Region "Constructor"
    ''' <summary>
    ''' A new conduit takes the definition's preview mode and registers with the host at once.
    ''' </summary>
    Public Sub New(ByVal definition As EH_Definition)
      m_definition = definition
      m_mode = definition.PreviewMode
      ' Reads the OpenGL setting before Enable, so it is in place once the conduit is enabled.
      ReEvaluateStickySettings()
      Enable()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      ' Each step only clears state, so a second Dispose call changes nothing more.
      Disable()
      ClearBuckets()
      ClearTemporaryGeometry()
      m_definition = Nothing
    End Sub
#End Region

#Region "Properties"
    Public Property Mode() As EH_ConduitMode
      Get
        Return m_mode
      End Get
      Set(ByVal value As EH_ConduitMode)
        ' Only stores the mode; the buckets, the enabled state and the definition's PreviewMode
        ' are left as they are.
        m_mode = value
      End Set
    End Property

    Public ReadOnly Property IsEnabled() As Boolean
      Get
        Return m_enabled
      End Get
    End Property

    ''' <summary>
    ''' The host's display pipeline while the host draws this conduit; Nothing otherwise.
    ''' </summary>
    Public ReadOnly Property Pipeline() As Object
      Get
        Return m_pipeline
      End Get
    End Property

    Public ReadOnly Property CurrentWireColour() As OnColor
      Get
        Return m_wire
      End Get
    End Property
    Public ReadOnly Property CurrentMaterial() As MDisplayPipelineMaterial
      Get
        Return m_material
      End Get
    End Property
#End Region

#Region "Registration"
    ''' <summary>
    ''' Registers the conduit with the host so its buckets are drawn.
    ''' </summary>
    Public Sub Enable()
      m_enabled = True
    End Sub
    Public Sub Disable()
      m_enabled = False
    End Sub

    ''' <summary>
    ''' Re-reads the settings that stick to the conduit (OpenGL extensions).
    ''' </summary>
    Public Sub ReEvaluateStickySettings()
      ' Without a settings server the previous value stays, which is False for a new conduit.
      If Plugin.EH_InstanceServer.SettingsServer Is Nothing Then Return
      m_use_ogl = Plugin.EH_InstanceServer.SettingsServer.GetValue("UseOpenGLExtensions", False)
    End Sub
#End Region

#Region "Buckets"
    Public Sub AddBucket(ByVal bucket As IEH_ConduitBucket)
      If bucket Is Nothing Then Return
      If m_buckets.Contains(bucket) Then Return
      m_buckets.Add(bucket)
      ' A newly added bucket grows the clipping box at once through Grow, which is given this
      ' conduit as its IEH_ConduitClippingBox.
      bucket.Grow(Me)
    End Sub
    Public Sub RemoveBucket(ByVal bucket As IEH_ConduitBucket)
      ' Removing a bucket, or all of them in ClearBuckets, does not shrink the clipping box; only
      ' ResetClippingBox discards it. Removing a bucket that is not present does nothing.
      m_buckets.Remove(bucket)
    End Sub
    Public Sub ClearBuckets()
      m_buckets.Clear()
    End Sub
#End Region

#Region "Clipping box"
    Public ReadOnly Property CurrentBox() As OnBoundingBox Implements IEH_ConduitClippingBox.CurrentBox
      Get
        Return m_box
      End Get
    End Property
    ''' <summary>
    ''' Nothing is ignored. The first box starts a new OnBoundingBox built from it, so later unions
    ''' change that copy and not the caller's box; each later box is merged into it in place.
    ''' Example: (0,0,0)-(1,1,1) then (2,0,0)-(3,1,1) gives (0,0,0)-(3,1,1).
    ''' </summary>
    Public Sub GrowClippingBox(ByVal box As OnBoundingBox) Implements IEH_ConduitClippingBox.GrowClippingBox
      If box Is Nothing Then Return
      If m_box Is Nothing Then
        m_box = New OnBoundingBox(box)
      Else
        m_box.Union(box)
      End If
    End Sub
    Public Sub ResetClippingBox()
      m_box = Nothing
    End Sub
#End Region

#Region "Temporary geometry"
    Public Sub AddTempCurve(ByVal crv As Object)
      m_temp.Add(crv)
    End Sub
    Public Sub AddTempPoint(ByVal pt As On3dPoint)
      m_temp.Add(pt)
    End Sub
    Public Sub AddTempLine(ByVal ln As OnLine)
      m_temp.Add(ln)
    End Sub
    Public Sub AddTempVector(ByVal ln As OnLine)
      m_temp.Add(ln)
    End Sub
    Public Sub AddTempPlane(ByVal pl As EH_Plane)
      m_temp.Add(pl)
    End Sub
    Public Sub ClearTemporaryGeometry()
      ' Clears only temporary geometry; the buckets and the clipping box stay.
      m_temp.Clear()
    End Sub
#End Region

#Region "Drawing (during a host draw; the host stand-in draws nothing)"
    ''' <summary>
    ''' The two overloads set the wire colour and the shaded material separately; each leaves the
    ''' other as it was.
    ''' </summary>
    Public Sub SetupAttributes(ByVal col As OnColor)
      m_wire = col
    End Sub
    Public Sub SetupAttributes(ByVal mat As MDisplayPipelineMaterial)
      m_material = mat
    End Sub

    Public Sub DrawPoint(ByVal pt As IOn3dPoint)
    End Sub
    Public Sub DrawPoints(ByVal pts As List(Of On3dPoint))
    End Sub
    Public Sub DrawLine(ByVal A As On3dPoint, ByVal B As On3dPoint)
    End Sub
    Public Sub DrawCircle(ByVal C As EH_Circle)
    End Sub
    Public Sub DrawCurve(ByVal crv As IOnCurve)
    End Sub
    Public Sub DrawPlane(ByVal pl As IOnPlane)
    End Sub
    Public Sub DrawBRep(ByVal brep As IOnBrep, ByVal density As Integer)
    End Sub
    Public Sub DrawMesh(ByVal mesh As IOnMesh)
    End Sub
    Public Sub DrawMeshShaded(ByVal mesh As OnMesh)
    End Sub
    Public Sub DrawMeshWires(ByVal mesh As OnMesh)
    End Sub
    Public Shared Sub DrawArrowHead(ByVal vp As MRhinoViewport, ByVal pt As On3dPoint, ByVal dir As On3dVector, ByVal col As Object)
    End Sub
#End Region

  End Class

End Namespace
