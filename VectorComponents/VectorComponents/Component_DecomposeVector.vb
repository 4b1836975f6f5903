' Splits one input vector into its x, y and z components and writes each as a number on outputs 0
' to 2. A missing or invalid vector leaves all three outputs empty, because the checks return
' before any output is set.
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
Public Class Component_DecomposeVector
    Inherits EH_Component
    Public Sub New()
        MyBase.New("Decompose", "vComp", "Decompose a vector into its component parts.", "Vector", "Vector")
    End Sub

    'Input and Output
    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
        pManager.Register_VectorParam("Vector", "V", "Input vector", False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
        pManager.Register_DoubleParam("X component", "X", "Vector {x} component")
        pManager.Register_DoubleParam("Y component", "Y", "Vector {y} component")
        pManager.Register_DoubleParam("Z component", "Z", "Vector {z} component")
    End Sub

    'SolveInstance
    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.EH_Component.EH_IndexList)
        Dim inV As EH_Vector = Nothing
        If (Not DA.GetData(0, inV)) Then Return
        If (Not inV.IsValid) Then Return

        ' Output order follows the registration of X, Y and Z. A vector (1, 0, -2) gives 1, 0 and
        ' -2.
        DA.SetData(0, New EH_Number(inV.x))
        DA.SetData(1, New EH_Number(inV.y))
        DA.SetData(2, New EH_Number(inV.z))
    End Sub

    'Icon
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_VectorComponents
        End Get
    End Property

    'ComponentGuid
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{A50FCD4A-CF42-4c3f-8616-022761E6CC93}")
        End Get
    End Property
End Class
End Namespace
