' Edits how a curve-referenced point is placed, using a type list, a slider and a numeric field.
' LoadPoint stores the point and sets up the controls from its reference type. Changing the list
' only reconfigures the controls; SetDataToPoint writes the chosen type and the slider value back
' to the point. The slider and the numeric field mirror each other through their change handlers,
' and the numeric field's bounds clamp what the slider passes on.
Imports System.Math

Imports RMA.OpenNURBS

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace GUI
Public Class EH_PointCurveParamEditor

#Region "Members"

  ''' <summary>
  ''' Point being edited; LoadPoint must set it before SetDataToPoint or a list change runs.
  ''' </summary>
  Protected m_pt As EH_Point

#End Region

#Region "Methods"

  Public Sub LoadPoint(ByVal pt As EH_Point)

    ASSERT(Not pt Is Nothing, "SetPoint cannot be called with a null reference")

    m_pt = pt

    ' The three curve reference types fall through the empty cases, and only other types reach the
    ' assert.
    Select Case pt.ReferenceType()
      Case EH_PointRefType.curve_ratio
      Case EH_PointRefType.curve_dist_start
      Case EH_PointRefType.curve_dist_end
      Case Else
        ASSERT(False, "EH_PointCurveParamEditor::SetPoint can only be called for points that reference curves or edges")
    End Select

    LoadPointReferenceSettings(pt.ReferenceType())

  End Sub

  ''' <summary>
  ''' Indexes 0, 1 and 2 of lstType map to ratio, distance from start and distance from end. The
  ''' type changes only when the point references an edge or a curve, yet parameter 0 is written in
  ''' every case.
  ''' </summary>
  Public Sub SetDataToPoint()

    Select Case lstType.SelectedIndex
      Case 0 'Curve Ratio
        If m_pt.ReferencesEdge() Then m_pt.ReferenceType(EH_PointRefType.curve_ratio)
        If m_pt.ReferencesCurve() Then m_pt.ReferenceType(EH_PointRefType.curve_ratio)
      Case 1 'Dist From Start
        If m_pt.ReferencesEdge() Then m_pt.ReferenceType(EH_PointRefType.curve_dist_start)
        If m_pt.ReferencesCurve() Then m_pt.ReferenceType(EH_PointRefType.curve_dist_start)
      Case 2 'Dist From End
        If m_pt.ReferencesEdge() Then m_pt.ReferenceType(EH_PointRefType.curve_dist_end)
        If m_pt.ReferencesCurve() Then m_pt.ReferenceType(EH_PointRefType.curve_dist_end)
    End Select

    ' The value written comes from the slider, not from the numeric field.
    m_pt.ReferenceParam(0, Me.sldValue.Value)

  End Sub

  ''' <summary>
  ''' Sets the label, slider format and ranges for a reference type, then fills both controls from
  ''' parameter 0 clamped to that range.
  ''' </summary>
  Private Sub LoadPointReferenceSettings(ByVal refType As EH_PointRefType)

    ' Widening the numeric bounds first lets the later Value assignments succeed before the
    ' narrower bounds are applied.
    numValue.Minimum = Decimal.MinValue
    numValue.Maximum = Decimal.MaxValue

    Select Case refType

      ' Ratio mode needs no curve: the value is clamped to 0..1, so 1.3 shows as 1, and the method
      ' returns early.
      Case EH_PointRefType.curve_ratio
        lstType.SelectedIndex = 0
        lblValue.Text = "Ratio"
        sldValue.DisplayFormat = "{0}"

        Dim nVal As Double
        nVal = m_pt.ReferenceParam(0)
        nVal = Min(nVal, 1.0)
        nVal = Max(nVal, 0.0)
        sldValue.Value = nVal
        numValue.Value = nVal

        sldValue.Min = 0.0
        sldValue.Max = 1.0
        numValue.Minimum = 0.0
        numValue.Maximum = 1.0

        sldValue.Refresh()
        Return

      Case EH_PointRefType.curve_dist_start
        lstType.SelectedIndex = 1
        lblValue.Text = "Distance"
        ' Distances are shown with the current Rhino unit symbol appended.
        sldValue.DisplayFormat = ("{0}" + EH_DataConverter.RhinoUnitSymbol())

      Case EH_PointRefType.curve_dist_end
        lstType.SelectedIndex = 2
        lblValue.Text = "Distance"
        sldValue.DisplayFormat = ("{0}" + EH_DataConverter.RhinoUnitSymbol())

      Case Else
        ASSERT(False, "EH_PointCurveParamEditor::SetPoint can only be called for points that reference curves or edges")

    End Select

    'get the curve - disable the slider and numeric field if there is no curve
    Dim cRef As IOnCurve
    cRef = m_pt.ReferenceCurve()

    ' Distance modes need the curve length; with no curve both controls are disabled and keep
    ' their previous values and ranges.
    If cRef Is Nothing Then
      sldValue.Enabled = False
      numValue.Enabled = False
    Else

      sldValue.Enabled = True
      numValue.Enabled = True

      Dim nLen As Double = Nothing
      Dim nVal As Double

      nVal = m_pt.ReferenceParam(0)

      cRef.GetLength(nLen)

      ' Clamps the stored distance to 0..curve length, so 12 on a curve of length 10 shows as 10.
      nVal = Max(nVal, 0.0)
      nVal = Min(nVal, nLen)

      sldValue.Value = nVal
      numValue.Value = nVal

      sldValue.Min = 0.0
      sldValue.Max = nLen
      numValue.Minimum = 0.0
      numValue.Maximum = nLen

      sldValue.Refresh()

    End If

  End Sub

  Private Sub sldValue_ValueChanged(ByVal sender As EH_Slider, ByVal nValue As Double, ByVal bIntermediate As Boolean) Handles sldValue.ValueChanged

    ' Converts to Decimal so the value can be clamped to the numeric field's bounds, which
    ' LoadPointReferenceSettings sets to match the slider's.
    Dim nNewValue As Decimal
    nNewValue = nValue
    nNewValue = Max(nNewValue, numValue.Minimum)
    nNewValue = Min(nNewValue, numValue.Maximum)
    numValue.Value = nNewValue
    numValue.Refresh()

  End Sub

  Private Sub numValue_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles numValue.ValueChanged

    sldValue.Value = CType(numValue.Value, Double)
    sldValue.Refresh()

  End Sub

  Private Sub lstType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstType.SelectedIndexChanged

    ' The settings follow the chosen type; the point itself changes only in SetDataToPoint.
    Select Case lstType.SelectedIndex
      Case 0 'Curve Ratio
        LoadPointReferenceSettings(EH_PointRefType.curve_ratio)
      Case 1 'Dist From Start
        LoadPointReferenceSettings(EH_PointRefType.curve_dist_start)
      Case 2 'Dist From End
        LoadPointReferenceSettings(EH_PointRefType.curve_dist_end)
    End Select

  End Sub

#End Region

End Class
End Namespace
