' Outputs the opposite of the input vector, which is the same as multiplying each component by -1.
' A missing or invalid vector leaves the output empty.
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
Public Class Component_VectorReverse
    Inherits EH_Component
    Public Sub New()
        MyBase.New("Reverse", "Rev", "Reverse a vector (multiply by -1).", "Vector", "Vector")
    End Sub

    'Input and Output
    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
        pManager.Register_VectorParam("Vector", "V", "Base vector", False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
        pManager.Register_VectorParam("Vector", "V", "Reversed vector")
    End Sub

    'SolveInstance
    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.EH_Component.EH_IndexList)
        Dim inV As EH_Vector = Nothing
        If (Not DA.GetData(0, inV)) Then Return
        If (Not inV.IsValid) Then Return

        ' Reverse is called on the object returned by DuplicateVector, not on inV itself.
        Dim Vector As EH_Vector = inV.DuplicateVector()
        ' Each component changes sign, so (1, -2, 3) becomes (-1, 2, -3), and the length is
        ' unchanged.
        Vector.Reverse()
        DA.SetData(0, Vector)
    End Sub

    'Icon
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_VectorReverse
        End Get
    End Property

    'ComponentGuid
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{D5788074-D75D-4021-B1A3-0BF992928584}")
        End Get
    End Property
End Class
End Namespace
