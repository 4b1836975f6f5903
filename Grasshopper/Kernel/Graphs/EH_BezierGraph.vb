' Maps a parameter t between 0 and 1 to a value through a cubic Bezier curve defined by four
' control points, which are stored as eight coordinates. Curve builds that curve lazily and caches
' it, and GDI_GraphPath and ValueAt both use the cached curve. Four grips mirror the control
' points. CreateGrips seeds them from the coordinates, and UpdateEquation copies grip positions
' back and clears the cache so the curve is rebuilt. Read restores the coordinates and then
' recreates the grips.
Imports System.Drawing
Imports RMA.OpenNURBS

Namespace Kernel.Graphs
  Public Class EH_BezierGraph
    Inherits EH_AbstractGraph

#Region "Constructor"

    Public Sub New()
      MyBase.New("Bezier", "Bezier curve evaluator")
    End Sub

#End Region

#Region "Evaluation"

    ''' <summary>
    ''' Copies only the eight control coordinates; the cached curve is not shared, so the duplicate
    ''' builds its own on its first Curve call.
    ''' </summary>
    Protected Overrides Function CreateDerivedDuplicate() As EH_AbstractGraph
      Dim rc As New EH_BezierGraph
      rc.c0_x = c0_x
      rc.c0_y = c0_y
      rc.c1_x = c1_x
      rc.c1_y = c1_y
      rc.c2_x = c2_x
      rc.c2_y = c2_y
      rc.c3_x = c3_x
      rc.c3_y = c3_y

      Return rc
    End Function

    Public Overrides Sub ClearCaches()
      If (m_crv IsNot Nothing) Then
        m_crv.Dispose()
        m_crv = Nothing
      End If
    End Sub

#Region "geometric support"
    'Geometric objects
    Private m_crv As OnNurbsCurve

    ''' <summary>
    ''' A clamped uniform curve of order 4 with exactly four control points has a single span and so
    ''' is a cubic Bezier, lying in the z = 0 plane. The default points all sit on y = x, so a new
    ''' graph traces that diagonal.
    ''' </summary>
    Protected Function Curve() As OnNurbsCurve
      If (m_crv Is Nothing) Then
        Dim cp(3) As On3dPoint
        cp(0) = New On3dPoint(c0_x, c0_y, 0)
        cp(1) = New On3dPoint(c1_x, c1_y, 0)
        cp(2) = New On3dPoint(c2_x, c2_y, 0)
        cp(3) = New On3dPoint(c3_x, c3_y, 0)
        m_crv = New OnNurbsCurve
        m_crv.CreateClampedUniformNurbs(3, 4, cp)
      End If
      Return m_crv
    End Function

#End Region

    Public Overrides Function GDI_GraphPath(ByVal reg As System.Drawing.RectangleF) As PointF()
      Return EH_AbstractGraph.OnCurveToPointFArray(Me.Curve, reg)
    End Function

    Public Overrides Function ValueAt(ByVal t As Double) As Double
      ' Parameters outside the unit interval return the end control heights without touching the
      ' curve; for example, t = -0.5 gives c0_y and t = 1.2 gives c3_y.
      If (t <= 0.0) Then Return c0_y
      If (t >= 1.0) Then Return c3_y
      Return EH_AbstractGraph.IntersectionEvaluate(Me.Curve(), t)
    End Function

#End Region

#Region "Control Grips"

#Region "Grip createion and updating"

    Protected Overrides Sub CreateGrips()
      ' UpdateEquation reads Grips(0) to Grips(3) back into c0 to c3, so the grips must be added
      ' in this order. The two end grips carry a vertical constraint, and the inner two have none.
      ClearGrips()

      AddGrip(New EH_GraphGrip(c0_x, c0_y, EH_GripConstraint.vertical))
      AddGrip(New EH_GraphGrip(c1_x, c1_y))
      AddGrip(New EH_GraphGrip(c2_x, c2_y))
      AddGrip(New EH_GraphGrip(c3_x, c3_y, EH_GripConstraint.vertical))

    End Sub
    Protected Overrides Sub UpdateEquation()
      ClearCaches()

      c0_x = Grips(0).X
      c0_y = Grips(0).Y
      c1_x = Grips(1).X
      c1_y = Grips(1).Y
      c2_x = Grips(2).X
      c2_y = Grips(2).Y
      c3_x = Grips(3).X
      c3_y = Grips(3).Y

    End Sub
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        Return True
      End Get
    End Property

#End Region

#Region "Drawing"

    Public Overrides Function Draw_PreRenderGrip(ByVal g As System.Drawing.Graphics, ByVal cnt As EH_GraphContainer, ByVal index As Integer) As EH_GraphDrawInstruction
      ' Both handle lines, first to second grip and third to fourth, are drawn when index 0 comes
      ' through, so they appear once per pass. Every index returns none.
      If (index <> 0) Then Return EH_GraphDrawInstruction.none
      Dim guidp As Pen = EH_GraphContainer.Render_GuidePen()
      g.DrawLine(guidp, cnt.ToRegionBox(Grips(0).Point), cnt.ToRegionBox(Grips(1).Point))
      g.DrawLine(guidp, cnt.ToRegionBox(Grips(2).Point), cnt.ToRegionBox(Grips(3).Point))
      guidp.Dispose()

      Return EH_GraphDrawInstruction.none
    End Function

#End Region

#End Region

#Region "Primary properties"

    Private c0_x As Double = 0.0
    Private c0_y As Double = 0.0

    Private c1_x As Double = 0.25
    Private c1_y As Double = 0.25

    Private c2_x As Double = 0.75
    Private c2_y As Double = 0.75

    Private c3_x As Double = 1.0
    Private c3_y As Double = 1.0
#End Region

#Region "Archiving / GUI"

    Public Overrides ReadOnly Property GraphTypeID() As System.Guid
      Get
        Return New System.Guid("{7026A6D2-9B94-4314-B6D3-6850EFF942FE}")
      End Get
    End Property

    Public Overrides ReadOnly Property Icon_16x16() As System.Drawing.Image
      Get
        Return My.Resources.Graph_Bezier_16x16
      End Get
    End Property

    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      ' Each point is stored as an indexed pair under the keys cpx and cpy, and Read fetches the
      ' same keys at indices 0 to 3.
      writer.SetDouble("cpx", 0, c0_x)
      writer.SetDouble("cpy", 0, c0_y)

      writer.SetDouble("cpx", 1, c1_x)
      writer.SetDouble("cpy", 1, c1_y)

      writer.SetDouble("cpx", 2, c2_x)
      writer.SetDouble("cpy", 2, c2_y)

      writer.SetDouble("cpx", 3, c3_x)
      writer.SetDouble("cpy", 3, c3_y)

      Return True
    End Function

    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      ClearGrips()
      c0_x = reader.GetDouble("cpx", 0)
      c0_y = reader.GetDouble("cpy", 0)

      c1_x = reader.GetDouble("cpx", 1)
      c1_y = reader.GetDouble("cpy", 1)

      c2_x = reader.GetDouble("cpx", 2)
      c2_y = reader.GetDouble("cpy", 2)

      c3_x = reader.GetDouble("cpx", 3)
      c3_y = reader.GetDouble("cpy", 3)
      CreateGrips()

      Return True
    End Function

#End Region

  End Class

End Namespace
