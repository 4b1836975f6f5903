' Queues bucket meshers and runs their meshing once, either on a named background thread or on the
' caller's thread, then empties the queue and asks Rhino's active document for a deferred redraw.
' EH_ThreadMesherServer holds one shared engine. Its AddBucket creates an engine when none exists,
' StartMeshing hands the queue to that engine, and RequestAbort flags the engine and drops it so
' the next AddBucket builds a fresh one. The call order is AddBucket while the engine is
' Accessible, then Start. From Start until the loop ends, Accessible is False. The abort flag is
' read only between buckets, so a bucket that has already begun meshing is not interrupted by it.
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Threading
Imports System.Collections.Generic
Imports RMA.OpenNURBS

Namespace Display
  Public Class EH_ThreadMesher
#Region "members"
    ''' <summary>
    ''' Buckets queued for the next run. Start_Regular clears this list when it finishes, so the
    ''' same engine instance can take a new batch afterwards.
    ''' </summary>
    Protected m_BucketPile As New List(Of IEH_BucketMesher)

    'thread properties
    Protected m_AbortRequested As Boolean = False
    ''' <summary>
    ''' Set to False by Start and back to True at the end of Start_Regular. AddBucket asserts on it
    ''' and Start refuses to run while it is False, so the list is not changed during a run.
    ''' </summary>
    Protected m_Accessible As Boolean = True
#End Region

#Region "methods"
    ReadOnly Property Accessible() As Boolean
      Get
        Return m_Accessible
      End Get
    End Property

    Public Sub AddBucket(ByVal Bucket As IEH_BucketMesher)
      ASSERT_Util.ASSERT(m_Accessible, "Cannot add Bucket when ThreadMesher has already begun.")
      m_BucketPile.Add(Bucket)
    End Sub

    ''' <summary>
    ''' Built on the first MeshParams call and held in a shared field, so every later call on any
    ''' engine returns this same instance.
    ''' </summary>
    Private Shared au As OnMeshParameters 'cache

    Public Shared Function MeshParams() As IOnMeshParameters
      If (Not au Is Nothing) Then Return au

      au = New OnMeshParameters
      au.m_bComputeCurvature = False
      au.m_bCustomSettings = True
      au.m_bJaggedSeams = True
      au.m_bRefine = False
      au.m_bSimplePlanes = False
      au.m_grid_min_count = 100
      au.m_grid_max_count = 1000
      Return au
    End Function

    ''' <summary>
    ''' With bUseThreads the queue is processed on a background thread, which does not keep the
    ''' process alive, and Start returns at once. Otherwise every bucket is processed before Start
    ''' returns.
    ''' </summary>
    Public Sub Start(ByVal bUseThreads As Boolean)
      If Not Accessible Then
        ASSERT_Util.ASSERT(Accessible, "Meshing cannot start if the mesher engine is not accessible")
        Exit Sub
      End If
      m_Accessible = False

      If bUseThreads Then
        Dim work_thread As Thread = New Thread(New ThreadStart(AddressOf Start_Threaded))
        work_thread.IsBackground = True
        work_thread.Name = "Grasshopper:MeshingMasterThread"
        work_thread.Start()
      Else
        Start_Regular()
      End If
    End Sub

    Private Sub Start_Threaded()
      Start_Regular()
    End Sub

    ''' <summary>
    ''' Starts only buckets whose MeshingState is still null and passes each one this engine. The
    ''' abort check runs before each bucket, so a request stops the loop at the next bucket
    ''' boundary.
    ''' </summary>
    Private Sub Start_Regular()
      For Each bucket As IEH_BucketMesher In m_BucketPile
        If m_AbortRequested Then Exit For
        If (bucket.MeshingState = EH_BucketMesherState.null) Then bucket.BeginMeshing(Me)
      Next

      m_BucketPile.Clear()
      m_Accessible = True

      ' Clears the abort flag so a later Start on this instance is not stopped at its first
      ' bucket.
      m_AbortRequested = False

      RMA.Rhino.RhUtil.RhinoApp().ActiveDoc().DeferredRedraw()
    End Sub

    Public Sub RequestAbort()
      m_AbortRequested = True
    End Sub

#End Region

  End Class


  Public NotInheritable Class EH_ThreadMesherServer
#Region "members"
    ''' <summary>
    ''' The current engine. It is Nothing until the first AddBucket or BeginNewRecord, and again
    ''' after RequestAbort.
    ''' </summary>
    Private Shared m_engine As EH_ThreadMesher
    Private Shared m_usethreading As Boolean = False
#End Region

#Region "constructors and destructors"
    Private Sub New()
      'private constructor on singleton class prevents instancing
    End Sub
#End Region

#Region "methods"
    Public Shared Property UseThreading() As Boolean
      Get
        Return m_usethreading
      End Get
      Set(ByVal value As Boolean)
        m_usethreading = value
      End Set
    End Property

    ''' <summary>
    ''' Any previous engine is flagged to abort and dropped. A thread still running it holds its own
    ''' reference and stops at its next bucket check, while new buckets go to the fresh engine.
    ''' </summary>
    Public Shared Sub BeginNewRecord()
      If (Not m_engine Is Nothing) Then
        m_engine.RequestAbort()
        m_engine = Nothing
      End If
      m_engine = New EH_ThreadMesher
    End Sub

    Public Shared Sub AddBucket(ByVal bucket As IEH_BucketMesher)
      If m_engine Is Nothing Then BeginNewRecord()

      If Not m_engine.Accessible Then
        'in this case, something is requesting an engine for meshing but 
        'the engine is still busy meshing...  Ideally this should never happen.. but 
        'anyway.  Ask the engine to abort and start a new engine.
        RequestAbort()
        BeginNewRecord()
      End If

      m_engine.AddBucket(bucket)
    End Sub
    ''' <summary>
    ''' Does nothing when there is no engine or the engine is already running. UseThreading is read
    ''' at this moment, so changing it later does not affect a run in progress.
    ''' </summary>
    Public Shared Sub StartMeshing()
      If (m_engine Is Nothing) Then Return
      If Not m_engine.Accessible Then Return

      m_engine.Start(m_usethreading)
    End Sub
    ''' <summary>
    ''' Dropping the reference makes the next AddBucket create a new engine, rather than queue onto
    ''' one that is stopping.
    ''' </summary>
    Public Shared Sub RequestAbort()
      If (m_engine Is Nothing) Then Return
      m_engine.RequestAbort()
      m_engine = Nothing
    End Sub
#End Region

  End Class
End Namespace
