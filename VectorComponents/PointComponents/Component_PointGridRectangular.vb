' Generates a rectangular grid centred on the base plane origin: a lattice of points, a closed
' square outline for each cell and a plane at each cell centre. The X and Y counts are taken as
' absolute values and count steps on each side of the origin. The grid therefore spans -count to
' +count in plane coordinates, scaled by the grid size. Outlines and centre planes are produced in
' the same loop, so the two outputs stay in matching order.
Option Explicit On
Option Strict On

'Rhino Related
Imports RMA.OpenNURBS

'Grasshopper Related
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

'Other standard imports
Imports System
Imports System.Linq
Imports System.Data

Namespace PointComponents
Public Class Component_PointGridRectangular
    Inherits EH_Component
    Public Sub New()
        MyBase.New("Grid Rectangular", "RecGrid", "Generate a rectangular grid.", "Vector", "Point")
    End Sub

    'Input and Output
    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
        pManager.Register_PlaneParam("Base plane", "P", "Base plane of point grid", New OnPlane(OnPlane.World_xy), False)
        pManager.Register_IntegerParam("X count", "X", "Number of steps along the plane X direction", 5, False)
        pManager.Register_IntegerParam("Y count", "Y", "Number of steps along the plane Y direction", 5, False)
        pManager.Register_DoubleParam("Grid Size", "S", "Distance between points", 1.0, False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
        pManager.Register_PointParam("Grid", "G", "Resulting point grid")
        pManager.Register_CurveParam("Cells", "C", "Grid cell outlines")
        pManager.Register_PlaneParam("Centers", "M", "Grid cell centers")
        ' Cell centre planes are output but hidden from the preview.
        pManager.Param(2).PreviewGeometry = False
    End Sub

    'SolveInstance
    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.EH_Component.EH_IndexList)
        Dim inPlane As EH_Plane = Nothing
        Dim inXc As EH_Integer = Nothing
        Dim inYc As EH_Integer = Nothing
        Dim inSize As EH_Number = Nothing

        If (Not DA.GetData(0, inPlane)) Then Return
        If (Not DA.GetData(1, inXc)) Then Return
        If (Not DA.GetData(2, inYc)) Then Return
        If (Not DA.GetData(3, inSize)) Then Return

        If (Not inPlane.IsValid) Then Return
        If (Not inXc.IsValid) Then Return
        If (Not inYc.IsValid) Then Return
        If (Not inSize.IsValid) Then Return

        ' With the default counts of 5, points run from -5 to 5 on each axis, giving 11 by 11 =
        ' 121 points.
        Dim xc As Integer = Math.Abs(CInt(inXc))
        Dim yc As Integer = Math.Abs(CInt(inYc))

        ' Grid points
        Dim i, j As Integer
        Dim u, v As Double
        ' j varies fastest, so for each plane-x step every plane-y step is emitted before x
        ' advances.
        For i = -xc To xc
            For j = -yc To yc
                u = i * inSize.Value
                v = j * inSize.Value
                DA.SetData(0, inPlane.PointAt(u, v))
            Next
        Next

        Dim a, b As Integer
        Dim pol As OnPolyline
        Dim pl As OnPlane
        ' Cells stop one step short of the last point on each axis, giving 2·count cells per axis
        ' (10 by 10 = 100 for the defaults). A count of 0 yields a single point and no cells.
        For a = -xc To xc - 1
            For b = -yc To yc - 1

                pol = New OnPolyline
                pol.Append(inPlane.PointAt((a + 0) * inSize.Value, (b + 0) * inSize.Value))
                pol.Append(inPlane.PointAt((a + 1) * inSize.Value, (b + 0) * inSize.Value))
                pol.Append(inPlane.PointAt((a + 1) * inSize.Value, (b + 1) * inSize.Value))
                pol.Append(inPlane.PointAt((a + 0) * inSize.Value, (b + 1) * inSize.Value))
                ' Repeating the first corner closes the outline, so it has five vertices for four
                ' sides.
                pol.Append(pol.First)
                DA.SetData(1, pol)

                ' The centre plane keeps the base plane's orientation and only moves its origin to
                ' the cell middle. For the cell with a = b = 0, that middle is at (0.5, 0.5)·size.
                pl = New OnPlane(inPlane)
                pl.origin = inPlane.PointAt((a + 0.5) * inSize.Value, (b + 0.5) * inSize.Value)
                DA.SetData(2, pl)

            Next
        Next

    End Sub

    'Icon
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_RectangularGrid
        End Get
    End Property

    'ComponentGuid
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{99F1E47C-978D-468f-BB3D-A3DF44552A8E}")
        End Get
    End Property
End Class
End Namespace
