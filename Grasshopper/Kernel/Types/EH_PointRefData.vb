' Stores how a point is attached to a curve or surface and turns that stored reference back into a
' location. A curve point keeps one number in m_RefParam(0), which is either a normalized domain
' ratio or an arc length measured from the start or the end. A surface point keeps a normalized u
' and v in both slots. The Set functions convert a raw curve or surface parameter into this form
' according to m_RefType, which must be set first. The Ev functions reverse that conversion
' against the given curve or surface.
Imports RMA
Imports RMA.OpenNURBS

Namespace Kernel.Types

Public Class EH_PointRefData

#Region "Members"

  ''' <summary>
  ''' Identifier and index of the referenced geometry; m_RefType selects how m_RefParam is read.
  ''' </summary>
  Public m_RefID As Guid = Guid.Empty
  Public m_RefIndex As Integer = -1
  ''' <summary>
  ''' Slot 0 holds the curve value or surface u, and slot 1 holds surface v.
  ''' </summary>
  Public m_RefParam() As Double = {0, 0}
  Public m_RefType As EH_PointRefType = EH_PointRefType.unset

#End Region

#Region "Constructor"

  Public Sub New()
  End Sub

  Public Sub New(ByVal iOther As EH_PointRefData)

    m_RefID = iOther.m_RefID
    m_RefIndex = iOther.m_RefIndex
    ' Elements are copied into this instance's own array, so the two objects do not share
    ' parameters.
    m_RefParam(0) = iOther.m_RefParam(0)
    m_RefParam(1) = iOther.m_RefParam(1)
    m_RefType = iOther.m_RefType

  End Sub

#End Region

#Region "Methods"

#Region "Curve setters"
  ''' <summary>
  ''' Dispatches on m_RefType; for any other type no case returns, and the function yields False.
  ''' </summary>
  Public Function SetCurveParam(ByVal c As IOnCurve, ByVal t As Double) As Boolean

    Select Case m_RefType
      Case EH_PointRefType.curve_ratio
        Return SetCurveRatioParam(c, t)
      Case EH_PointRefType.curve_dist_start
        Return SetCurveDistFromStartParam(c, t)
      Case EH_PointRefType.curve_dist_end
        Return SetCurveDistFromEndParam(c, t)
    End Select

  End Function

  Protected Function SetCurveRatioParam(ByVal c As IOnCurve, ByVal t As Double) As Boolean

    ' Maps t to 0..1 across the domain, so t = 3 on domain 2..6 gives 0.25.
    m_RefParam(0) = c.Domain().NormalizedParameterAt(t)
    Return True

  End Function

  Protected Function SetCurveDistFromStartParam(ByVal c As IOnCurve, ByVal t As Double) As Boolean

    Dim nLen As Double

    ' Length of the part from the domain start up to t; if the length cannot be computed, the
    ' function returns False and the stored value is left unchanged.
    If c.GetLength(nLen, 1e-8, New OnInterval(c.Domain().Min(), t)) = False Then Return False
    If nLen = 0 Then
      m_RefParam(0) = 0
      Return True
    End If

    m_RefParam(0) = nLen

    Return True

  End Function

  Protected Function SetCurveDistFromEndParam(ByVal c As IOnCurve, ByVal t As Double) As Boolean

    Dim nLen As Double

    ' Length of the part from t up to the domain end.
    If c.GetLength(nLen, 1e-8, New OnInterval(t, c.Domain().Max())) = False Then Return False
    If nLen = 0 Then
      m_RefParam(0) = 0
      Return True
    End If

    m_RefParam(0) = nLen

    Return True

  End Function
#End Region

#Region "Surface setters"
  Public Function SetSurfaceParam(ByVal srf As IOnSurface, ByVal u As Double, ByVal v As Double) As Boolean

    ' Each direction is normalized against its own domain.
    m_RefParam(0) = srf.Domain(0).NormalizedParameterAt(u)
    m_RefParam(1) = srf.Domain(1).NormalizedParameterAt(v)
    Return True

  End Function
#End Region

#Region " Point Evaluation "
  Public Function EvCurveParam(ByVal c As IOnCurve) As Double

    Select Case m_RefType

      Case EH_PointRefType.curve_ratio

        ' Turns the ratio back into a parameter, so 0.25 on domain 2..6 gives 3.
        Return c.Domain.ParameterAt(m_RefParam(0))

      Case EH_PointRefType.curve_dist_start

        Dim nDist As Double = m_RefParam(0)

        ' Distances at or below zero snap to the start, and distances at or beyond the full length
        ' snap to the end.
        If nDist <= 0 Then Return c.Domain.Min()

        Dim nLen As Double = 0.0

        If c.GetLength(nLen) = False Then Return Double.NaN
        If nLen = 0.0 Then Return c.Domain.Min()

        ' The distance becomes a fraction of the total length, so 2.5 on length 10 gives 0.25,
        ' which GetNormalizedArcLengthPoint converts to a parameter.
        nDist = nDist / nLen

        If nDist >= 1.0 Then Return c.Domain.Max()

        Dim nVal As Double = 0.0

        If c.GetNormalizedArcLengthPoint(nDist, nVal) = False Then Return Double.NaN

        Return nVal

      Case EH_PointRefType.curve_dist_end

        Dim nDist As Double = m_RefParam(0)

        If nDist <= 0 Then Return c.Domain.Max()

        Dim nLen As Double = 0.0

        If c.GetLength(nLen) = False Then Return Double.NaN
        If nLen = 0.0 Then Return c.Domain.Max()

        nDist = nDist / nLen

        If nDist >= 1.0 Then Return c.Domain.Min()

        Dim nVal As Double = 0.0

        ' The distance is measured from the end, so a fraction of 0.25 is looked up at 0.75 of the
        ' length.
        If c.GetNormalizedArcLengthPoint(1.0 - nDist, nVal) = False Then Return Double.NaN

        Return nVal

      Case Else

        ' NaN marks a failure or a non-curve type, and EvCurve turns it into Nothing.
        Return Double.NaN

    End Select

  End Function

  Public Function EvCurve(ByVal c As IOnCurve) As On3dPoint

    Dim nVal As Double = EvCurveParam(c)

    If Double.IsNaN(nVal) = True Then
      Return Nothing
    Else
      Return c.PointAt(nVal)
    End If

  End Function

  Public Function EvSurface(ByVal s As IOnSurface) As On3dPoint


    ' Only srf_param is evaluated; every other type returns Nothing.
    Select Case m_RefType

      Case EH_PointRefType.srf_param

        Dim uDom As OnInterval = s.Domain(0)
        Dim vDom As OnInterval = s.Domain(1)
        Return s.PointAt(uDom.ParameterAt(m_RefParam(0)), vDom.ParameterAt(m_RefParam(1)))

    End Select

    Return Nothing

  End Function


#End Region

#End Region

End Class

End Namespace
