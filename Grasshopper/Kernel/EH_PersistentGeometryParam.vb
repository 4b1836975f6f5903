' Base for parameters that hold geometry, adding reference tracking, load checks, baking and a
' cached preview on top of the stored-value parameter. When the parameter has no sources,
' referenced stored items are registered by their ID. After volatile data is collected, items
' whose LoadGeometry fails are dropped with a warning. The preview bucket built by the subclass is
' reused across redraws until a blank, an expiry or a clear marks it stale.
Option Strict On
Option Explicit On
Option Infer Off

Imports RMA.Rhino
Imports Grasshopper.Display
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Attributes
Imports Grasshopper.Plugin
Imports Grasshopper.GUI

Namespace Kernel
  Public MustInherit Class EH_PersistentGeometryParam(Of T As {IEH_GeometricGoo})
    Inherits EH_PersistentParam(Of T)

#Region "members"
    ''' <summary>
    ''' Preview bucket cached between BakePreview calls; setting Expired makes the next BakePreview
    ''' build a new one.
    ''' </summary>
    Private m_Bucket As IEH_ConduitBucket
#End Region

#Region "constructor"
    Protected Sub New(ByVal nTag As EH_InstanceDescription, Optional ByVal bIsListParam As Boolean = False)
      MyBase.New(nTag, bIsListParam)
    End Sub
#End Region

    Public Overrides Sub RegisterRemoteUUIDs(ByVal iList As EH_UUID_Lut)
      ' With sources attached the stored values are not this parameter's data, so their references
      ' are not registered.
      If SourceCount > 0 Then Return
      For Each tIGeo As IEH_GeometricGoo In m_PersistentData
        If tIGeo.IsReferencedGeometry Then
          iList.RegisterGuid(tIGeo.ReferenceID, Me)
        End If
      Next
    End Sub

#Region "solution"
    Protected Sub EraseGeometryCaches()
      For Each tIGeo As IEH_GeometricGoo In m_PersistentData
        tIGeo.ClearCaches()
      Next
    End Sub
    Protected Friend Overrides Sub Solution_Blank()
      MyBase.Solution_Blank()
      EraseGeometryCaches()
      If m_Bucket IsNot Nothing Then
        m_Bucket.Expired = True
      End If
    End Sub

    Protected Overrides Sub OnVolatileDataCollected()
      Dim tRemLst As New List(Of T)
      For Each tIGeo As T In m_VolatileData
        If tIGeo.LoadGeometry Then Continue For

        If tIGeo.IsReferencedGeometry Then
          MyBase.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, String.Format("{0} with ID {{{1}}} failed to load", TypeName, tIGeo.ReferenceID))
        Else
          MyBase.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Object failed to load")
        End If
        tRemLst.Add(tIGeo)
      Next

      ' Failed items are gathered first and removed here, because removing from m_VolatileData
      ' inside its own For Each would throw.
      For Each tIGeo As T In tRemLst
        m_VolatileData.Remove(tIGeo)
      Next
    End Sub
#End Region

#Region "display"
    Public NotOverridable Overrides Sub BakeGeometry(ByVal iDoc As MRhinoDoc, _
                                                     Optional ByVal obj_att As IRhinoObjectAttributes = Nothing)
      If m_VolatileData.Count = 0 Then Return
      If obj_att Is Nothing Then obj_att = EH_ActiveObject.BakeGeometryDefaultAttributes

      For Each tIGeo As IEH_GeometricGoo In m_VolatileData
        Call tIGeo.AddToDocument(iDoc, obj_att)
      Next
    End Sub

    Protected MustOverride Function CreatePreviewBucket() As IEH_ConduitBucket
    Public NotOverridable Overrides Sub BakePreview(ByVal iConduit As EH_Conduit)
      If iConduit Is Nothing Then Return
      ' With nothing to show, the cached bucket is dropped, so the next non-empty draw builds a
      ' fresh one.
      If VolatileData Is Nothing OrElse VolatileDataCount = 0 Then
        If m_Bucket IsNot Nothing Then
          m_Bucket = Nothing
        End If
        Exit Sub
      End If

      ' An expired bucket is replaced rather than reused; if the subclass returns Nothing, nothing
      ' is added to the conduit.
      If m_Bucket Is Nothing Then
        m_Bucket = CreatePreviewBucket()
      ElseIf m_Bucket.Expired Then
        m_Bucket = Nothing
        m_Bucket = CreatePreviewBucket()
      End If

      If m_Bucket Is Nothing Then
        Exit Sub
      Else
        iConduit.AddBucket(m_Bucket)
      End If
    End Sub
    Public Overrides Sub ClearPreviewGeometry(ByVal iConduit As EH_Conduit)
      If m_Bucket Is Nothing Then Return
      If iConduit IsNot Nothing Then iConduit.RemoveBucket(m_Bucket)
      m_Bucket.Expired = True
      m_Bucket = Nothing
    End Sub
    Public Overrides Sub OnSolutionExpired(ByVal bAutoRecompute As Boolean)
      ' This only flags the bucket; BakePreview rebuilds it on its next call.
      If m_Bucket IsNot Nothing Then
        m_Bucket.Expired = True
      End If
      MyBase.OnSolutionExpired(bAutoRecompute)
    End Sub
#End Region

  End Class
End Namespace
