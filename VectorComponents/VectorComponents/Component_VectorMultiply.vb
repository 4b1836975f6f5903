' Scales a vector by a number and outputs the scaled vector together with its length. Both inputs
' must be read and valid, or nothing is output.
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
Public Class Component_VectorMultiply
    Inherits EH_Component
    Public Sub New()
        MyBase.New("Multiply", "Mul", "Prform vector-scalar multiplication.", "Vector", "Vector")
    End Sub

    'Input and Output
    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
        pManager.Register_VectorParam("Vector", "V", "Base vector", False)
        ' The factor defaults to 1.0, which passes the vector through unchanged.
        pManager.Register_DoubleParam("Factor", "F", "Multiplication factor", 1.0, False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
        pManager.Register_VectorParam("Vector", "V", "Multiplied vector")
        pManager.Register_DoubleParam("Length", "L", "Vector length")

    End Sub

    'SolveInstance
    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.EH_Component.EH_IndexList)
        Dim inV As EH_Vector = Nothing
        Dim inF As EH_Number = Nothing
        If (Not DA.GetData(0, inV)) Then Return
        If (Not DA.GetData(1, inF)) Then Return

        If (Not inV.IsValid) Then Return
        If (Not inF.IsValid) Then Return

        ' CDbl turns the number input into a Double for the product. (1, 2, 2) times 3 gives (3,
        ' 6, 6) with length 9, and a factor of -3 gives (-3, -6, -6), also with length 9, since
        ' length ignores direction.
        Dim Vector As On3dVector = inV * CDbl(inF)
        DA.SetData(0, Vector)
        DA.SetData(1, Vector.Length())
    End Sub

    'Icon
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_VectorMultiply
        End Get
    End Property

    'ComponentGuid
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{63FFF845-7C61-4dfb-BA12-44D481B4BF0F}")
        End Get
    End Property
End Class
End Namespace
