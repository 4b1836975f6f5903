' Assembles a vector from three numeric inputs and outputs both the vector and its length. All
' three numbers must be read and valid, and the first failure returns before either output is set.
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

Namespace VectorComponents
Public Class Component_Vector
    Inherits EH_Component
    Public Sub New()
        MyBase.New("Vector XYZ", "Vec", "Create a vector from {xyz} components.", "Vector", "Vector")
    End Sub

    'Input and Output
    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
        ' X, Y and Z are inputs 0, 1 and 2, matching the GetData indices in SolveInstance.
        pManager.Register_DoubleParam("X component", "X", "Vector {x} component", False)
        pManager.Register_DoubleParam("Y component", "Y", "Vector {y} component", False)
        pManager.Register_DoubleParam("Z component", "Z", "Vector {z} component", False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
        pManager.Register_VectorParam("Vector", "V", "Vector construct")
        pManager.Register_DoubleParam("Length", "L", "Vector length")
    End Sub

    'SolveInstance
    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.EH_Component.EH_IndexList)
        Dim inX As EH_Number = Nothing
        Dim inY As EH_Number = Nothing
        Dim inZ As EH_Number = Nothing

        If (Not DA.GetData(0, inX)) Then Return
        If (Not DA.GetData(1, inY)) Then Return
        If (Not DA.GetData(2, inZ)) Then Return

        If (Not inX.IsValid) Then Return
        If (Not inY.IsValid) Then Return
        If (Not inZ.IsValid) Then Return

        ' One object feeds both outputs, so the length reported always belongs to the vector on
        ' output 0.
        Dim Vector As New EH_Vector(inX.Value, inY.Value, inZ.Value)
        DA.SetData(0, Vector)
        ' The length is the Euclidean norm √(x²+y²+z²), so components (3, 4, 12) give 13.
        DA.SetData(1, Vector.Length())
    End Sub

    'Icon
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_VectorFromXYZ
        End Get
    End Property

    'ComponentGuid
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{56B92EAB-D121-43f7-94D3-6CD8F0DDEAD8}")
        End Get
    End Property
End Class
End Namespace
