' Reduces polylines by combining Douglas-Peucker style simplification with neighbour-averaging
' smoothing, and draws polylines into GDI+ paths. An instance keeps a source polyline and a list
' of segment polylines. CreateSegments must fill that list before the indexer is read, or indexes
' above zero give an empty result. The indexer simplifies each segment, smooths it repeatedly and
' joins the results. The shared methods work without an instance; ReducePolyline smooths a copy
' once and then simplifies it.
Option Explicit On
Option Infer Off
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Drawing

Imports RMA.OpenNURBS

Namespace Kernel.Specialized

  Public Class EH_PolylineReductor
    Protected m_Original As OnPolyline
    Protected m_Segments As List(Of OnPolyline)

    Public Sub New(ByVal nPolyline As OnPolyline)
      m_Segments = New List(Of OnPolyline)
      m_Original = nPolyline
    End Sub

    ''' <summary>
    ''' Clears both references, so any later call that touches the segment list throws a
    ''' NullReferenceException.
    ''' </summary>
    Public Sub Dispose()
      m_Original = Nothing
      m_Segments.Clear()
      m_Segments = Nothing
    End Sub

    ''' <summary>
    ''' Appends a copy of the whole original as one segment. Each further call adds another copy,
    ''' and the indexer would then join that many repeats.
    ''' </summary>
    Public Sub CreateSegments(ByVal iAngleThreshold As Double)
      m_Segments.Add(New OnPolyline(m_Original))
    End Sub

    ''' <summary>
    ''' End vertices have only one neighbour, so they return 0.
    ''' </summary>
    Private Function SegmentWeight(ByVal vertex_index As Integer) As Double
      If (vertex_index = 0) Then Return (0)
      If (vertex_index = (m_Original.Count() - 1)) Then Return (0)
      Return (SegmentWeight(m_Original(vertex_index - 1), m_Original(vertex_index), m_Original(vertex_index + 1)))
    End Function

    ''' <summary>
    ''' Both arms are unitized, so E is the chord between two points on the unit circle and
    ''' 2*asin(E/2) is the angle between BA and BC. A right angle gives E=√2 and π/2. A straight run
    ''' gives π. A zero-length arm returns 0.
    ''' </summary>
    Private Function SegmentWeight(ByVal A As IOn3dPoint, ByVal B As IOn3dPoint, ByVal C As IOn3dPoint) As Double
      Dim VAB As On3dVector = New On3dVector(A.x - B.x, A.y - B.y, A.z - B.z)
      Dim VCB As On3dVector = New On3dVector(C.x - B.x, C.y - B.y, C.z - B.z)
      If (Not VAB.Unitize()) Then Return (0)
      If (Not VCB.Unitize()) Then Return (0)
      Dim E As Double = (VAB.x - VCB.x) ^ 2 + (VAB.y - VCB.y) ^ 2 + (VAB.z - VCB.z) ^ 2
      E = Math.Sqrt(E)
      Dim X As Double = 2 * Math.Asin(0.5 * E)
      Return (X)
    End Function

    Public ReadOnly Property OriginalPolyline() As OnPolyline
      Get
        Return (m_Original)
      End Get
    End Property

    ''' <summary>
    ''' Index 0 returns the stored original itself, not a copy. For index n the tolerance is n*0.1
    ''' and there are min(n,20) smoothing passes, so index 3 gives 0.3 and 3 passes.
    ''' </summary>
    Default Public ReadOnly Property ReducedPolyline(ByVal Red_Set_Index As Integer) As OnPolyline
      Get
        If (Red_Set_Index < 0) Then Return (Nothing)
        If (Red_Set_Index = 0) Then Return (m_Original)

        Dim Tol As Double = Red_Set_Index * 0.1
        Dim msLevels As Integer = Math.Min(Convert.ToInt32(1.0 * Red_Set_Index), 20)
        Dim Ciclos As Integer = 1

        Dim res As New OnPolyline()
        Dim ref As OnPolyline = Nothing
        For Each L As OnPolyline In Me.m_Segments
          ref = SimplifyPolyline(L, Tol)
          For i As Integer = 1 To msLevels Step Ciclos
            SmoothPolyline(ref)
          Next
          For k As Integer = 0 To ref.Count() - 1
            res.Append(ref(k))
          Next
        Next
        res.Clean()
        Return (res)
      End Get
    End Property

#Region "Static methods"

    Public Shared Function ReducePolyline(ByVal P As IOnPolyline, ByVal Tolerance As Double) As OnPolyline
      Dim smooth As New OnPolyline(P)

      SmoothPolyline(smooth, 1)
      Return (SimplifyPolyline(smooth, Tolerance))
    End Function

    ''' <summary>
    ''' Works in place, left to right. Each point averages its neighbour C(i-1), which has already
    ''' been updated, so the passes compound. Endpoints never move. With BaseWeight 1, fact is 1/3.
    ''' </summary>
    Public Shared Sub SmoothPolyline(ByVal C As OnPolyline, Optional ByVal BaseWeight As Integer = 1)
      If (C.Count() < 3) Then Return

      Dim fact As Double = 1 / (2 + BaseWeight)
      For i As Integer = 1 To C.Count() - 2
        C(i).x = fact * (C(i - 1).x + BaseWeight * C(i).x + C(i + 1).x)
        C(i).y = fact * (C(i - 1).y + BaseWeight * C(i).y + C(i + 1).y)
        C(i).z = fact * (C(i - 1).z + BaseWeight * C(i).z + C(i + 1).z)
      Next
    End Sub

    ''' <summary>
    ''' Inputs with fewer than six points come back as unchanged copies. The first and last points
    ''' are always kept.
    ''' </summary>
    Public Shared Function SimplifyPolyline(ByVal P As IOnPolyline, ByVal tolerance As Double) As OnPolyline
      Dim vertex_limit As Integer = (P.Count() - 1)
      If (vertex_limit < 5) Then Return (New OnPolyline(P))

      Dim vertex_preserve() As Boolean = New Boolean(vertex_limit) {}
      vertex_preserve(0) = True
      vertex_preserve(vertex_limit) = True
      For i As Integer = 1 To P.Count() - 2
        vertex_preserve(i) = False
      Next
      DP_Recursion(P, vertex_preserve, tolerance, 0, vertex_limit)

      Dim polyline As New OnPolyline()
      polyline.SetCapacity(vertex_limit + 1)
      For i As Integer = 0 To vertex_preserve.GetUpperBound(0)
        If (vertex_preserve(i)) Then
          polyline.Append(P(i))
        End If
      Next
      polyline.Shrink()
      Return (polyline)
    End Function

    ''' <summary>
    ''' Marks the interior point farthest from chord A–B and splits there, recursing on each side. A
    ''' point exactly at the tolerance is dropped because the test is strict.
    ''' </summary>
    Private Shared Sub DP_Recursion(ByVal P As IOnPolyline, ByVal vertex_tag() As Boolean, ByVal tolerance As Double, ByVal A As Integer, ByVal B As Integer)
      If (B <= A + 1) Then Return
      Dim segment As OnLine = New OnLine(P(A), P(B))
      Dim current_dist As Double
      Dim max_dist As Double = 0.0
      Dim max_vertex_id As Integer = A

      For i As Integer = A + 1 To B - 1
        current_dist = segment.DistanceTo(P(i))
        If (current_dist > max_dist) Then
          max_dist = current_dist
          max_vertex_id = i
        End If
      Next

      If (max_dist > tolerance) Then
        vertex_tag(max_vertex_id) = True
        DP_Recursion(P, vertex_tag, tolerance, A, max_vertex_id)
        DP_Recursion(P, vertex_tag, tolerance, max_vertex_id, B)
      End If
    End Sub

    ''' <summary>
    ''' Uses only x and y. A point is skipped when it lies within 0.5 of its preceding input point,
    ''' not the last point that was kept. StartFigure keeps this figure from joining earlier ones.
    ''' </summary>
    Public Shared Sub AppendCurveToPath(ByVal P As Drawing2D.GraphicsPath, ByVal C As IOnPolyline)
      If (C.Count() < 2) Then Return

      Dim X As Single = Convert.ToSingle(C(0).x)
      Dim Y As Single = Convert.ToSingle(C(0).y)
      Dim pt As IOn3dPoint

      Dim d As Double
      Dim P_List As List(Of PointF) = New List(Of PointF)()
      P_List.Add(New PointF(X, Y))
      For i As Integer = 1 To C.Count() - 1
        pt = C(i)
        d = pt.DistanceTo(C(i - 1))
        If (d < 0.5) Then Continue For
        X = Convert.ToSingle(pt.x)
        Y = Convert.ToSingle(pt.y)
        P_List.Add(New PointF(X, Y))
      Next
      If (P_List.Count < 2) Then Return
      P.StartFigure()
      P.AddLines(P_List.ToArray())
    End Sub

#End Region

  End Class

End Namespace
