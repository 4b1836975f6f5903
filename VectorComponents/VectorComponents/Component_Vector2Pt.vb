' Builds the vector from point A to point B, optionally scaled to unit length, and reports its
' length. All three inputs must be read and valid before anything is written.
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

Namespace VectorComponents
Public Class Component_Vector2Pt
    Inherits EH_Component
    Public Sub New()
        MyBase.New("Vector 2Pt", "Vec2Pt", "Create a vector between two points.", "Vector", "Vector")
    End Sub

    'Input and Output
    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
        pManager.Register_PointParam("Point A", "A", "Base point", False)
        pManager.Register_PointParam("Point B", "B", "Tip point", False)
        ' Unitize defaults to False, so the raw difference is output unless it is switched on.
        pManager.Register_BooleanParam("Unitize", "U", "Unitize output", False, False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
        pManager.Register_VectorParam("Vector", "V", "Vector")
        pManager.Register_DoubleParam("Length", "L", "Vector length")
    End Sub

    'SolveInstance
    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.EH_Component.EH_IndexList)
        Dim inA As EH_Point = Nothing
        Dim inB As EH_Point = Nothing
        Dim inU As EH_Boolean = Nothing
        If (Not DA.GetData(0, inA)) Then Return
        If (Not DA.GetData(1, inB)) Then Return
        If (Not DA.GetData(2, inU)) Then Return
        If (Not inA.IsValid) Then Return
        If (Not inB.IsValid) Then Return
        If (Not inU.IsValid) Then Return

        Dim Vector As On3dVector
        ' Subtracting A from B makes the vector point from A towards B. A is cast to IOn3dPoint
        ' for the subtraction, and the result is stored as an On3dVector.
        Vector = inB.Point - CType(inA.Point, IOn3dPoint)
        If (CBool(inU)) Then Vector.Unitize()
        DA.SetData(0, Vector)
        ' Length is taken after the optional unitize. With A = (1, 1, 0) and B = (4, 5, 0), the
        ' vector (3, 4, 0) gives 5, or (0.6, 0.8, 0) with length 1 when U is true.
        DA.SetData(1, Vector.Length())
    End Sub

    'Icon
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_Vector2Pt
        End Get
    End Property

    'ComponentGuid
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{934EDE4A-924A-4973-BB05-0DC4B36FAE75}")
        End Get
    End Property
End Class
End Namespace
