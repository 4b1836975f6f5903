' Builds a box from two corner points, aligned to a chosen plane instead of the world axes. Both
' points are mapped into the plane's frame, and a bounding box between them is formed there. That
' box is then mapped back into world space, so its edges follow the plane's axes. With the default
' world XY plane, the result is a world-aligned box.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

Namespace SurfaceComponents
Public Class Component_Box2Points
    Inherits EH_Component


#Region "Component Essentials"

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{2A43EF96-8F87-4892-8B94-237A47E8D3CF}")
            '2A43EF96-8F87-4892-8B94-237A47E8D3CF
        End Get
    End Property

    Public Overrides ReadOnly Property Icon_24x24() As Bitmap
        Get
            Return My.Resources.Default_24x24_Box2Pt
        End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New()
        MyBase.New _
        ( _
          "Box 2Pt", _
          "Box", _
          "Create a box defined by two points.", _
          "Surface", _
          "Primitive" _
        )
    End Sub

#End Region

#Region "Registration"

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
        pManager.Register_PointParam("Point A", "A", "First corner", False)
        pManager.Register_PointParam("Point B", "B", "Second corner", False)
        ' The base plane defaults to world XY, so leaving it unconnected gives the same box as a
        ' world-aligned two-point box.
        pManager.Register_PlaneParam("Plane", "P", "Base plane", New OnPlane(OnPlane.World_xy), False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
        pManager.Register_BoxParam("Box", "B", "Resulting box")
    End Sub

#End Region
#Region "Evaluation"

    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.EH_Component.EH_IndexList)
        Dim em As EH_Point = Nothing
        Dim en As EH_Point = Nothing
        Dim ep As EH_Plane = Nothing

        ' Obtain the data for each input parameter.
        If Not iData.GetData(0, em) Then Exit Sub
        If Not iData.GetData(1, en) Then Exit Sub
        If Not iData.GetData(2, ep) Then Exit Sub
        ' Any invalid plane or point ends the solve without output. The three values are read
        ' before any of them is checked.
        If Not ep.IsValid Then Exit Sub
        If Not em.IsValid Then Exit Sub
        If Not en.IsValid Then Exit Sub


        Dim xf0 As New OnXform
        Dim xf1 As New OnXform

        ' The two ChangeBasis calls use swapped arguments, so xf1 undoes xf0. xf0 carries the
        ' points into the plane's frame, and xf1 carries the finished box back out.
        xf0.ChangeBasis(OnPlane.World_xy, ep)
        xf1.ChangeBasis(ep, OnPlane.World_xy)

        Dim pa As New On3dPoint(em.Point)
        Dim pb As New On3dPoint(en.Point)

        ' Both corners must go through the same xf0 so they share one frame before the box is
        ' formed between them.
        pa.Transform(xf0)
        pb.Transform(xf0)

        Dim oBox As New EH_Box(New OnBoundingBox(pa, pb))
        ' The box is built in the plane's frame and then transformed as a whole. This places it
        ' back in world space with its edges following the plane's axes.
        oBox.Transform(xf1)

        iData.SetData(0, oBox)

    End Sub
#End Region
End Class
End Namespace
