' Holds the six corner points of a regular hexagon laid out on a plane, and derives from them an
' outline, edges, a centre plane and evenly spaced samples. A placement method sets the corners,
' and the other members read whatever corners are current, so their results change each time the
' hexagon is placed again. Shared angle tables reduce each placement to one plane lookup per
' corner.
Option Explicit On
Option Strict On

#Region " Rhino Related "
Imports RMA.OpenNURBS
#End Region


Namespace PointComponents
Public Class EH_Hexagon
#Region " Shared Members "
    ''' <summary>
    ''' Unit-circle values at 0°, 60°, …, 300°, which put corner 0 of a horizontal hexagon on the
    ''' plane's x axis.
    ''' </summary>
    Protected Shared cos_pi() As Double = {Math.Cos(0), Math.Cos(2 * Math.PI / 6), Math.Cos(2 * Math.PI * 2 / 6), Math.Cos(2 * Math.PI * 3 / 6), Math.Cos(2 * Math.PI * 4 / 6), Math.Cos(2 * Math.PI * 5 / 6)}
    Protected Shared sin_pi() As Double = {Math.Sin(0), Math.Sin(2 * Math.PI / 6), Math.Sin(2 * Math.PI * 2 / 6), Math.Sin(2 * Math.PI * 3 / 6), Math.Sin(2 * Math.PI * 4 / 6), Math.Sin(2 * Math.PI * 5 / 6)}
    ''' <summary>
    ''' Unit-circle values at 90°, 150°, …, 390° (the last equals 30°). They give the same hexagon
    ''' turned by 30°, with corner 0 on the plane's y axis.
    ''' </summary>
    Protected Shared cos_pi_05() As Double = {Math.Cos(2 * Math.PI * 3 / 12), Math.Cos(2 * Math.PI * 5 / 12), Math.Cos(2 * Math.PI * 7 / 12), Math.Cos(2 * Math.PI * 9 / 12), Math.Cos(2 * Math.PI * 11 / 12), Math.Cos(2 * Math.PI * 13 / 12)}
    Protected Shared sin_pi_05() As Double = {Math.Sin(2 * Math.PI * 3 / 12), Math.Sin(2 * Math.PI * 5 / 12), Math.Sin(2 * Math.PI * 7 / 12), Math.Sin(2 * Math.PI * 9 / 12), Math.Sin(2 * Math.PI * 11 / 12), Math.Sin(2 * Math.PI * 13 / 12)}
#End Region

#Region " Private Members "
    Protected m_C() As On3dPoint
#End Region

#Region " Constructors "
    Public Sub New()
        ' An upper bound of 5 gives six slots, filled with origin points so the hexagon can be
        ' read before it is placed.
        ReDim m_C(5)
        Dim i As Integer
        For i = 0 To m_C.Length - 1
            m_C(i) = New On3dPoint(0, 0, 0)
        Next
    End Sub
#End Region

#Region " Public Methods "
    Public Sub HorizontalHexagon(ByVal pBase As IOnPlane, ByVal pCenter As IOn2dPoint, ByVal dRadius As Double)
        Dim i As Integer
        For i = 0 To 5
            ' Corner i lands at centre + radius·(cos, sin) in plane coordinates, so dRadius is the
            ' circumradius.
            m_C(i) = pBase.PointAt(pCenter.x + dRadius * cos_pi(i), pCenter.y + dRadius * sin_pi(i))
        Next
    End Sub
    Public Sub VerticalHexagon(ByVal pBase As IOnPlane, ByVal pCenter As IOn2dPoint, ByVal dRadius As Double)
        Dim i As Integer
        For i = 0 To 5
            m_C(i) = pBase.PointAt(pCenter.x + dRadius * cos_pi_05(i), pCenter.y + dRadius * sin_pi_05(i))
        Next
    End Sub

    Default Public Property Corner(ByVal index As Integer) As On3dPoint
        Get
            Return m_C(index)
        End Get
        Set(ByVal Value As On3dPoint)
            m_C(index) = Value
        End Set
    End Property
    Public ReadOnly Property Edge(ByVal index As Integer) As OnLine
        Get
            ' Edge 5 wraps round to corner 0. Valid indices are 0 to 5.
            If (index = 5) Then
                Return New OnLine(m_C(5), m_C(0))
            Else
                Return New OnLine(m_C(index), m_C(index + 1))
            End If
        End Get
    End Property

    Public Function Hexagon() As OnPolyline
        Dim pl As New OnPolyline
        pl.SetCapacity(7)
        Dim i As Integer
        For i = 0 To 5
            pl.Append(m_C(i))
        Next
        pl.Append(pl.First)
        Return pl
    End Function
    Public Function BasePlane() As OnPlane
        ' Corners 0 and 3 are opposite, so their midpoint is the centre. For a horizontal hexagon,
        ' the midpoint of corners 1 and 2 lies in the plane's y direction, so the result is the
        ' base orientation moved to the centre.
        Dim pt0 As On3dPoint = Interpolate(0, 3, 0.5)
        Dim pt1 As On3dPoint = Interpolate(1, 2, 0.5)
        Return New OnPlane(pt0, m_C(0), pt1)
    End Function


    Public Function Divide(ByVal SegmentCount As Integer) As System.Collections.Generic.List(Of On3dPoint)
        Dim pts As New System.Collections.Generic.List(Of On3dPoint)(6 * (SegmentCount - 1))
        Dim SegmentLength As Double = 1 / SegmentCount
        Dim indexNext, i As Integer
        For i = 0 To 5
            indexNext = (i + 1) Mod 6
            Dim f As Double
            ' The bound stops half a step short of 1, so rounding can't add f = 1, which would
            ' repeat the next edge's start. Each edge therefore gives SegmentCount points:
            ' SegmentCount 2 gives f = 0 and 0.5, for 12 points in total.
            For f = 0.0 To 1.0 - 0.5 * SegmentLength Step SegmentLength
                pts.Add(Interpolate(i, indexNext, f))
            Next
        Next
        Return pts
    End Function
#End Region

#Region " Protected Methods "
    Protected Function Interpolate(ByVal i0 As Integer, ByVal i1 As Integer, ByVal f As Double) As On3dPoint
        ' This is linear interpolation: f = 0 gives corner i0 and f = 1 gives corner i1.
        Return New On3dPoint(m_C(i0).x + f * (m_C(i1).x - m_C(i0).x), _
                             m_C(i0).y + f * (m_C(i1).y - m_C(i0).y), _
                             m_C(i0).z + f * (m_C(i1).z - m_C(i0).z))
    End Function
#End Region
End Class
End Namespace
