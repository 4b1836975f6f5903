' Creates a rectangular plane surface on an input plane, sized by two intervals measured in that
' plane's X and Y directions. All three inputs must load and be valid, and both intervals must
' have non-zero length.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types

Imports RMA.Geometry
Imports RMA.OpenNURBS
Imports RMA.Display
Imports RMA.Rhino

Namespace SurfaceComponents

Public Class Component_PlaneSurface
  Inherits Grasshopper.Kernel.EH_Component

  Public Sub New()
    MyBase.New("Plane Srf", "Plane", "Create a plane surface", "Surface", "Primitive")
  End Sub

  Protected Overrides Sub RegisterInputParams(pManager As EH_Component.EH_InputParamManager)
    pManager.Register_PlaneParam("Plane", "P", "Surface base plane", False)
    pManager.Register_IntervalParam("X Size", "X", "Dimensions in X direction", False)
    pManager.Register_IntervalParam("Y Size", "Y", "Dimensions in Y direction", False)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As EH_Component.EH_OutputParamManager)
    pManager.Register_SurfaceParam("Plane", "P", "Resulting plane surface")
  End Sub

  Protected Overrides Sub SolveInstance(iData As EH_Component.EH_IndexList)
    Dim geoPlane As EH_Plane = Nothing
    Dim geoXInt As EH_Interval = Nothing
    Dim geoYInt As EH_Interval = Nothing

    If iData.GetData(0, geoPlane) = False Then Exit Sub
    If iData.GetData(1, geoXInt) = False Then Exit Sub
    If iData.GetData(2, geoYInt) = False Then Exit Sub

    If geoPlane.IsValid = False Then Exit Sub
    If geoXInt.IsValid = False Then Exit Sub
    If geoYInt.IsValid = False Then Exit Sub

    'validate domains
    If (Math.Abs(geoXInt.Length()) < 1.0E-12) OrElse (Math.Abs(geoYInt.Length()) < 1.0E-12) Then
      Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Remark, "Plane surface cannot be constructed with zero dimensions")
      Exit Sub
    End If

    Dim plane As New OnPlaneSurface(geoPlane)
    ' Extent direction 0 is the plane's X axis and direction 1 is its Y axis, both in plane
    ' coordinates. For example, X (-1,1) spans two units centred on the plane origin.
    plane.SetExtents(0, geoXInt)
    plane.SetExtents(1, geoYInt)
    iData.SetData(0, plane)
  End Sub

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New System.Guid("{439A55A5-2F9E-4f66-9DE2-32F24FEC2EF5}")
    End Get
  End Property

  Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Default_24x24_PlaneSurface
    End Get
  End Property

End Class

End Namespace
