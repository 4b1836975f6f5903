Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types

Imports RMA.Geometry
Imports RMA.OpenNURBS
Imports RMA.Display
Imports RMA.Rhino

Namespace SurfaceComponents

''' <summary>
''' Builds a rectangular plane surface that spans a box, grown on every side by the Inflate amount.
''' </summary>
Public Class Component_PlaneThroughBox
  Inherits Grasshopper.Kernel.EH_Component

  Public Sub New()
    MyBase.New("Box Plane", "PxB", "Fit a rectangular surface through a Box.", "Surface", "Primitive")
  End Sub

  Protected Overrides Sub RegisterInputParams(pManager As EH_Component.EH_InputParamManager)
    pManager.Register_PlaneParam("Plane", "P", "Section plane", False)
    pManager.Register_BoxParam("Box", "B", "Box to intersect", False)
    pManager.Register_DoubleParam("Inflate", "I", "Box inflation value", 1, False)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As EH_Component.EH_OutputParamManager)
    pManager.Register_SurfaceParam("Surfaces", "S", "Resulting planar surface")
  End Sub

  Protected Overrides Sub SolveInstance(iData As EH_Component.EH_IndexList)
    Dim geoDouble As EH_Number = Nothing
    Dim geoPlane As EH_Plane = Nothing
    Dim geoBox As EH_Box = Nothing
    If iData.GetData(0, geoPlane) = False Then Exit Sub
    If iData.GetData(1, geoBox) = False Then Exit Sub
    If iData.GetData(2, geoDouble) = False Then Exit Sub

    If geoPlane.IsValid = False Then Exit Sub
    If geoBox.IsValid = False Then Exit Sub
    If geoDouble.IsValid = False Then Exit Sub

    'negative inflation is not allowed
    Dim inflate As Double = geoDouble.Value
    ' Negative inflation is clamped to zero. For example, -2 becomes 0 and the box is left
    ' unchanged.
    inflate = Math.Max(inflate, 0.0)

    'decompose the Box geometry under the plane surface orientation

    'create a transformation for the box round-trip and local copy of plane
    Dim xf As New OnXform()
    ' The box and the plane are moved by xf, the surface is built there, and the surface is moved
    ' back by xfInst. The bounding box is therefore taken in that frame instead of around the box
    ' in world axes.
    xf.ChangeBasis(OnPlane.World_xy, geoBox.Plane)

    Dim xfInst As New OnXform(xf)
    xfInst.Invert()

    'diplicate the original Box and xform into input Plane world coordinates
    Dim tmpBox As EH_Box = geoBox.DuplicateBoxGeometry()
    tmpBox.Transform(xf)

    Dim tmpPlane As New OnPlane(geoPlane)
    tmpPlane.Transform(xf)

    'get the bounding box and inflated to allow the plane surface to be inside (or grazing) Box
    Dim bbox As OnBoundingBox = tmpBox.Boundingbox
    ' Inflation is added on every side. A box 10 units wide with inflate 1 becomes 12 wide along
    ' each axis.
    bbox.m_min.x -= inflate     '- inflate the box (resulting boundary plane will radiate from box side)
    bbox.m_min.y -= inflate
    bbox.m_min.z -= inflate
    bbox.m_max.x += inflate
    bbox.m_max.y += inflate
    bbox.m_max.z += inflate

    'build rectangular surface through Box
    Dim srfpt As OnPlaneSurface = Param_Plane.PlaneThroughBox(tmpPlane, bbox)
    ' If no fit is found, a 2×2 square centred on the plane origin is used instead, so the
    ' component always outputs a surface.
    If srfpt Is Nothing Then
      'if the boundingbox.fit failed, then simply return a 2x2 square on the plane.
      srfpt = New OnPlaneSurface(tmpPlane)
      srfpt.SetExtents(0, New OnInterval(-1, 1))
      srfpt.SetExtents(1, New OnInterval(-1, 1))
    End If

    'now put the surface back into original box coordinate space
    srfpt.Transform(xfInst)

    ' The surface is written only after xfInst has moved it back into the input's original space.
    iData.SetData(0, New EH_Surface(srfpt))
  End Sub

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New System.Guid("{F565FD67-5A98-4b48-9EA9-2E184A9EF0E6}")
    End Get
  End Property

  Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Default_24x24_PlaneThroughBox
    End Get
  End Property
End Class

End Namespace
