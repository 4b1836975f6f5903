Imports RMA.OpenNURBS
Imports Grasshopper.Kernel

Namespace Display

  ''' <summary>
  ''' How a definition previews its geometry in the host viewports.
  ''' </summary>
  Public Enum EH_ConduitMode
    disabled = 0
    wireframe = 1
    shaded = 2
  End Enum

  ''' <summary>
  ''' The drawing pass a bucket is asked to draw: curves and points, or shaded faces.
  ''' </summary>
  Public Enum EH_ConduitChannel
    wires = 0
    faces = 1
  End Enum

  ''' <summary>
  ''' Meshing progress of a bucket that meshes its breps on the mesher thread.
  ''' </summary>
  Public Enum EH_BucketMesherState
    null = 0
    inprogress = 1
    completed = 2
  End Enum

  ''' <summary>
  ''' The clipping box that buckets grow so the viewport does not clip their geometry.
  ''' </summary>
  Public Interface IEH_ConduitClippingBox
    ReadOnly Property CurrentBox() As OnBoundingBox
    Sub GrowClippingBox(ByVal box As OnBoundingBox)
  End Interface

  ''' <summary>
  ''' A group of preview geometry that one object bakes into the conduit.
  ''' </summary>
  Public Interface IEH_ConduitBucket
    Property Expired() As Boolean
    ReadOnly Property Owner() As IEH_ActiveObject
    Sub Draw(ByVal Conduit As EH_Conduit, ByVal Channel As EH_ConduitChannel)
    Sub Grow(ByVal Conduit As IEH_ConduitClippingBox)
  End Interface

  ''' <summary>
  ''' A bucket whose breps are meshed by EH_ThreadMesher.
  ''' </summary>
  Public Interface IEH_BucketMesher
    ReadOnly Property MeshingState() As EH_BucketMesherState
    Sub BeginMeshing(ByVal engine As EH_ThreadMesher)
  End Interface

End Namespace
