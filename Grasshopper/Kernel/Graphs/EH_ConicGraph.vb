' Defines a graph drawn as a single-span rational quadratic curve from (0,0) to (1,1), shaped by
' one grip at (Cx, Cy). UpdateEquation copies the grip into Cx and Cy and drops the cached curve.
' Curve then refits lazily through FitConic, which picks a weight for MakeConic. Drawing and
' ValueAt both read that cached curve, and only Cx and Cy are saved.
Imports Grasshopper.Kernel
Imports System.Windows.Forms
Imports System.Drawing
Imports Grasshopper.GUI.HTML

Namespace Kernel.Graphs

  Public Class EH_ConicGraph
    Inherits EH_AbstractGraph

#Region "Members"

    ''' <summary>
    ''' Grip position in the unit square; Cx = Cy gives the straight identity graph.
    ''' </summary>
    Public Cx As Double
    Public Cy As Double

    Protected m_crv As RMA.OpenNURBS.OnNurbsCurve

#End Region

#Region "Constructors"

    Public Sub New()
      MyBase.New("Conic", "Conic curve evaluator")

      Cx = 0.5
      Cy = 0.5

    End Sub

    Protected Overrides Function CreateDerivedDuplicate() As EH_AbstractGraph

      Dim dup As New EH_ConicGraph
      dup.Cx = Cx
      dup.Cy = Cy
      Return dup

    End Function

#End Region

#Region "Interface and Core"

    Protected Overrides Sub CreateGrips()
      ClearGrips()

      AddGrip(New EH_GraphGrip(Cx, Cy))

    End Sub

    ''' <summary>
    ''' Disposes the native curve and clears the reference so the next Curve call refits.
    ''' </summary>
    Protected Sub DestroyCurve()

      If m_crv IsNot Nothing Then
        m_crv.Dispose()
        m_crv = Nothing
      End If

    End Sub

    Protected Function Curve() As RMA.OpenNURBS.OnNurbsCurve

      If m_crv Is Nothing Then
        m_crv = FitConic(New RMA.OpenNURBS.On3dPoint(Cx, Cy, 0))
      End If

      Return m_crv

    End Function
    Protected Function FitConic(ByVal S As RMA.OpenNURBS.IOn3dPoint) As RMA.OpenNURBS.OnNurbsCurve

      Dim c_curv As RMA.OpenNURBS.OnNurbsCurve = Nothing

      Dim m As Double = S.x
      Dim n As Double = S.y
      If m = n Then
        'do nothing (positively infinite w)

      Else

        ' Points below the diagonal are reflected through (0.5, 0.5) for the fit. The curve is
        ' symmetric about x + y = 1, so mirroring it across y = x at the end puts it back on the
        ' grip's side.
        If (m > n) Then
          m = 1.0 - m
          n = 1.0 - n
        End If


        ' A grip on or past an edge gets a huge weight, pulling the curve almost into the corner
        ' (0, 1).
        If m <= 0.0 OrElse m >= 1.0 OrElse n <= 0.0 OrElse n >= 1.0 Then

          c_curv = MakeConic(1000000.0)

        Else

          Dim F As Double = 1.0 - n
          Dim G As Double = n - m
          Dim H As Double = m

          Dim p0 As Double = _
             2.0 * H / G

          Dim p1 As Double = _
             F - H

          Dim r0 As Double = _
             -H - Math.Sqrt(F * H)

          Dim r1 As Double = _
             -H + Math.Sqrt(F * H)

          Dim w0 As Double = _
             2.0 * H / G


          ' Example: m = 0.25 and n = 0.75 give F = 0.25, G = 0.5 and H = 0.25, so p1 = 0 and the
          ' weight is 0.5 / 0.5 = 1, the parabolic case.
          If p1 = 0.0 Then
            'parabola

            c_curv = MakeConic(G / (2.0 * H))

          Else
            'ellipse or hyperbola

            Dim p As Double = _
               p0 * (p1 / r0) - w0

            Dim q As Double = _
               p0 * (p1 / r1) - w0

            ' If neither value is non-negative, c_curv stays Nothing and the straight line below
            ' is returned.
            If p >= 0.0 Then

              c_curv = MakeConic(1.0 / p)

            ElseIf q >= 0.0 Then

              c_curv = MakeConic(1.0 / q)

            End If
          End If
        End If

      End If

      If c_curv Is Nothing Then
        Dim line As New RMA.OpenNURBS.OnLineCurve(New RMA.OpenNURBS.On3dPoint(0, 0, 0), New RMA.OpenNURBS.On3dPoint(1, 1, 0))
        Return line.NurbsCurve()
      End If

      If S.x > S.y Then
        Dim xf As New RMA.OpenNURBS.OnXform
        xf.Mirror(New RMA.OpenNURBS.On3dPoint(0, 0, 0), New RMA.OpenNURBS.On3dVector(-1, 1, 0))
        c_curv.Transform(xf)
      End If

      Return c_curv

    End Function
    Protected Function MakeConic(ByVal w As Double) As RMA.OpenNURBS.OnNurbsCurve

      Const d As Integer = 3
      Const order As Integer = 3
      Const cv_count As Integer = 3

      ' Order 3 rational curve with three CVs and knots 0, 0, 1, 1, giving one clamped span on [0,
      ' 1]. The middle CV is homogeneous, so it always sits at (0, 1) and w is its weight.
      Dim curv As New RMA.OpenNURBS.OnNurbsCurve(d, True, order, cv_count)
      curv.SetCV(0, New RMA.OpenNURBS.On4dPoint(0.0, 0.0, 0.0, 1.0))
      curv.SetCV(1, New RMA.OpenNURBS.On4dPoint(0.0, w, 0.0, w))
      curv.SetCV(2, New RMA.OpenNURBS.On4dPoint(1.0, 1.0, 0.0, 1.0))
      curv.SetKnot(0, 0.0)
      curv.SetKnot(1, 0.0)
      curv.SetKnot(2, 1.0)
      curv.SetKnot(3, 1.0)
      Return curv

    End Function

    Public Overrides Function GDI_GraphPath(reg As RectangleF) As PointF()

      Return OnCurveToPointFArray(Curve(), reg)

    End Function

    Public Overrides Function ValueAt(t As Double) As Double

      If t <= 0 Then Return 0
      If t >= 1 Then Return 1

      Const tol As Double = 1.0E-6

      If Cx = Cy Then Return t
      ' Grips within 1e-6 of an edge return a constant 0 or 1 instead of evaluating the curve.
      If (Cy < tol) OrElse (Cx > 1.0 - tol) Then Return 0
      If (Cx < tol) OrElse (Cy > 1.0 - tol) Then Return 1

      Return IntersectionEvaluate(Curve(), t)

    End Function

    Protected Overrides Sub UpdateEquation()

      ' Discarded first so the next evaluation refits with the grip position read below.
      DestroyCurve()

      Cx = Grips(0).X
      Cy = Grips(0).Y

    End Sub

    Public Overrides ReadOnly Property IsValid As Boolean
      Get

        If Cx = Cy Then Return True

        Const tol As Double = 1.0E-6

        ' Unless it lies on the diagonal, a grip within 1e-6 of any edge of the unit square is
        ' invalid.
        If Cy < tol OrElse Cx > 1 - tol Then Return False
        If Cx < tol OrElse Cy > 1 - tol Then Return False

        Return True
      End Get
    End Property
    Public Overrides ReadOnly Property GraphTypeID As Guid
      Get
        Return New Guid("{C6FB0727-30DA-47ff-AC6A-692624676835}")
      End Get
    End Property
    Public Overrides ReadOnly Property Icon_16x16 As System.Drawing.Image
      Get
        Return My.Resources.Graph_Conic_16x16
      End Get
    End Property
#End Region

#Region "IO"

    Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean

      writer.SetDouble("Cx", Cx)
      writer.SetDouble("Cy", Cy)
      Return True

    End Function
    Public Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
      ' Grips are rebuilt after reading so the single grip matches the loaded Cx and Cy.
      ClearGrips()

      Cx = reader.GetDouble("Cx")
      Cy = reader.GetDouble("Cy")

      CreateGrips()
      Return True

    End Function
#End Region

  End Class

End Namespace
