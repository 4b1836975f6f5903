' Builds a plane at a curve parameter whose x-axis is the curve tangent flattened onto the world
' XY plane, so the frame lies horizontal whatever the curve's slope. SolveInstance stops without
' output on missing or invalid input, then derives both axes from the tangent and places the plane
' at the curve point.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

Namespace DivisionComponents
Public Class Component_CurveFrameHorizontal
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Horizontal Frame", "Frame", _
          "Get a horizontally aligned frame along a curve at a specified parameter.", _
          "Curve", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
        pManager.Register_CurveParam("Curve", "C", "Curve to evaluate", False)
        pManager.Register_DoubleParam("Parameter", "t", "Parameter on curve domain to evaluate", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
        pManager.Register_PlaneParam("Frame", "F", "Horizontal curve frame at {t}")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
        Dim inCurve As IOnCurve
        Dim outPlane As OnPlane

        Dim ghCurve As EH_Curve = Nothing
        Dim ghNumber As EH_Number = Nothing

        If Not iData.GetData(Of EH_Curve)(0, ghCurve) Then : Exit Sub : End If
        If Not iData.GetData(Of EH_Number)(1, ghNumber) Then : Exit Sub : End If
        If Not ghCurve.IsValid Then : Exit Sub : End If
        If Not ghNumber.IsValid Then : Exit Sub : End If

        inCurve = ghCurve.Curve
        Dim t As Double = ghNumber.Value

        'get frame tangent and left-vectors
        Dim ft As On3dVector = inCurve.TangentAt(t)
        ' Dropping z projects the tangent onto XY; a tangent of (1,1,1) becomes (1,1,0), unitized
        ' to about (0.707,0.707,0).
        ft.z = 0
        ft.Unitize()
        ' A vertical tangent flattens to a zero vector, which gives no direction, so world X is
        ' used instead.
        If ft.IsTiny() Then ft.Set(1, 0, 0)

        ' Z cross (a,b,0) gives (-b,a,0), the horizontal perpendicular to the left of the tangent;
        ' with both axes horizontal the plane normal comes out as world Z.
        Dim fv As On3dVector = OnUtil.ON_CrossProduct(New On3dVector(0, 0, 1), ft)

        'construct plane
        outPlane = New OnPlane(inCurve.PointAt(t), ft, fv)
        iData.SetData(0, outPlane)
    End Sub

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_CurveHorizontalFrame
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{C048AD76-FFCD-43b1-A007-4DD1B2373326}")
        End Get
    End Property
End Class
End Namespace
