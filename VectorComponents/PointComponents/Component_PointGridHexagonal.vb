' Builds a hexagonal tiling around a base plane and emits each cell's six corners, its closed
' outline and a centre plane. One EH_Hexagon instance is placed again for every cell, and
' AddHexagonToOutputParams pushes its current state into all three outputs at once, so cells come
' out in placement order. Each ring also uses a larger guide hexagon, whose sampled edge points
' become that ring's cell centres.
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
Imports System.Collections.Generic
Imports System.Data

Namespace PointComponents
Public Class Component_PointGridHexagonal
    Inherits EH_Component
    Public Sub New()
        MyBase.New("Grid Hexagonal", "HexGrid", "Generate a hexagonal grid of points.", "Vector", "Point")
    End Sub

    'Input and Output
    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
        pManager.Register_PlaneParam("Base plane", "P", "Base plane of point grid", New OnPlane(OnPlane.World_xy), False)
        pManager.Register_IntegerParam("Radius", "R", "Radius (in grid cells) of the grid.", 3, False)
        pManager.Register_DoubleParam("Grid Size", "S", "Distance between points", 1.0, False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
        pManager.Register_PointParam("Grid", "G", "Resulting point grid")
        pManager.Register_CurveParam("Cells", "C", "Cell outlines of the grid")
        pManager.Register_PlaneParam("Centers", "M", "Center plane for each cell")
        ' Centre planes are output but hidden from the viewport preview.
        Me.OutputParams(2).PreviewGeometry = False
    End Sub

    'SolveInstance
    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.EH_Component.EH_IndexList)
        Dim inPlane As EH_Plane = Nothing
        Dim inRadius As EH_Integer = Nothing
        Dim inSize As EH_Number = Nothing

        If (Not DA.GetData(0, inPlane)) Then Return
        If (Not DA.GetData(1, inRadius)) Then Return
        If (Not DA.GetData(2, inSize)) Then Return

        If (Not inPlane.IsValid) Then Return
        If (Not inRadius.IsValid) Then Return
        If (Not inSize.IsValid) Then Return

        ' A radius of 0 produces nothing, and a negative radius is treated like its absolute
        ' value.
        If (inRadius.Value = 0) Then Return
        Dim Radius As Integer = Math.Abs(inRadius.Value)

        'First Hexagon
        Dim hx As New EH_Hexagon
        ' Ring 1 is the single cell centred on the plane origin, with a circumradius equal to the
        ' grid size.
        hx.HorizontalHexagon(inPlane, New On2dPoint(0, 0), CDbl(inSize))
        AddHexagonToOutputParams(hx)

        ' All other rings...
        If (Radius > 1) Then
            For i As Integer = 2 To Radius
                ' Second: we call this routine to approximate the position
                ' of the next row of cells
                Dim spacing As Double = 3 * (i - 1) * inSize.Value
                Dim hxx As New EH_Hexagon
                hxx.VerticalHexagon(inPlane, New On2dPoint(0, 0), spacing * Math.Tan(Math.PI / 6))

                ' Dividing each guide edge into i-1 segments gives 6(i-1) centres. Ring 2 uses the
                ' 6 guide corners, and ring 3 adds the edge midpoints, which lie 3·size out, for
                ' 12 cells.
                Dim pts As List(Of On3dPoint) = hxx.Divide(i - 1)
                For Each pt As On3dPoint In pts
                    Dim x, y As Double
                    ' ClosestPointTo returns the sample's plane coordinates, which
                    ' HorizontalHexagon needs as a 2D centre.
                    inPlane.ClosestPointTo(pt, x, y)
                    hx.HorizontalHexagon(inPlane, New On2dPoint(x, y), inSize.Value)
                    AddHexagonToOutputParams(hx)
                Next
            Next
        End If

    End Sub
    ''' <summary>
    ''' Corners are added once per cell, so a corner shared by neighbouring cells appears once for
    ''' each cell that touches it.
    ''' </summary>
    Protected Sub AddHexagonToOutputParams(ByVal hex As EH_Hexagon)
        Dim ci As Integer
        For ci = 0 To 5
            Me.m_OutputParams(0).AddVolatileData(hex.Corner(ci))
        Next
        Me.m_OutputParams(1).AddVolatileData(hex.Hexagon)
        Me.m_OutputParams(2).AddVolatileData(hex.BasePlane)
    End Sub

    'Icon
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_HexagonalGrid
        End Get
    End Property

    'ComponentGuid
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{8CE6A747-6D36-4bd4-8AF0-9A1081DF417D}")
        End Get
    End Property
End Class
End Namespace
