' Splits one input point into its three coordinates and writes each as a number on outputs X, Y
' and Z, in that order. If the point can't be read or is not valid, the component returns before
' any output is set, so all three outputs stay empty together.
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
Public Class Component_DecomposePoint
    Inherits EH_Component
    Public Sub New()
        MyBase.New("Decompose", "pComp", "Decompose a point into its component parts.", "Vector", "Point")
    End Sub

    'Input and Output
    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
        ' The point is the only input, so index 0 in SolveInstance refers to it.
        pManager.Register_PointParam("Point", "P", "Input point", False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
        pManager.Register_DoubleParam("X component", "X", "Point {x} component")
        pManager.Register_DoubleParam("Y component", "Y", "Point {y} component")
        pManager.Register_DoubleParam("Z component", "Z", "Point {z} component")
    End Sub

    'SolveInstance
    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.EH_Component.EH_IndexList)
        Dim inP As EH_Point = Nothing
        If (Not DA.GetData(0, inP)) Then Return
        If (Not inP.IsValid) Then Return

        ' Output indices 0, 1 and 2 follow the registration order X, Y, Z. A point at (2, -1, 5)
        ' sends 2, -1 and 5 to them.
        DA.SetData(0, New EH_Number(inP.Point.x))
        DA.SetData(1, New EH_Number(inP.Point.y))
        DA.SetData(2, New EH_Number(inP.Point.z))
    End Sub

    'Icon
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_PointComponents
        End Get
    End Property

    'ComponentGuid
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{9ABAE6B7-FA1D-448c-9209-4A8155345841}")
        End Get
    End Property
End Class
End Namespace
