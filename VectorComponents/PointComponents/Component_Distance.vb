' Measures the straight-line distance between two input points and writes it as a single number.
' Both points must be read and valid before anything is computed. If either check fails, the
' method returns early and the Distance output gets no value.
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
Imports System.Data

Namespace PointComponents
Public Class Component_Distance
    Inherits EH_Component
    Public Sub New()
        MyBase.New("Distance", "Dist", "Compute Euclidian distance between two point coordinates.", "Vector", "Point")
    End Sub

    'Input and Output
    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
        ' A is input 0 and B is input 1. Distance is symmetric, so swapping the two wires gives
        ' the same result.
        pManager.Register_PointParam("Point A", "A", "First point", False)
        pManager.Register_PointParam("Point B", "B", "Second point", False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
        pManager.Register_DoubleParam("Distance", "D", "Distance between A and B")
    End Sub

    'SolveInstance
    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.EH_Component.EH_IndexList)
        Dim inA As EH_Point = Nothing
        Dim inB As EH_Point = Nothing
        If (Not DA.GetData(0, inA)) Then Return
        If (Not DA.GetData(1, inB)) Then Return

        If (Not inA.IsValid) Then Return
        If (Not inB.IsValid) Then Return

        ' DistanceTo gives the Euclidean length of B minus A, so A at (0, 0, 0) and B at (3, 4, 0)
        ' yield 5.
        DA.SetData(0, inA.Point.DistanceTo(inB.Point))
    End Sub

    'Icon
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_Distance
        End Get
    End Property

    'ComponentGuid
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{93B8E93D-F932-402c-B435-84BE04D87666}")
        End Get
    End Property
End Class
End Namespace
