' Reads one vector and outputs its length as a single number. A missing or invalid vector leaves
' the output empty.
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
Public Class Component_VectorLength
    Inherits EH_Component
    Public Sub New()
        MyBase.New("Vector Length", "VLen", "Compute the length (amplitude) of a vector.", "Vector", "Vector")
    End Sub

    'Input and Output
    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
        pManager.Register_VectorParam("Vector", "V", "Vector to measure", False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
        pManager.Register_DoubleParam("Length", "L", "Vector length")
    End Sub

    'SolveInstance
    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.EH_Component.EH_IndexList)
        Dim iV As EH_Vector = Nothing
        If (Not DA.GetData(0, iV)) Then Return
        ' The validity test runs before Length, so an invalid vector is never measured.
        If (Not iV.IsValid) Then Return
        ' Length is √(x²+y²+z²) and is never negative: (-2, 3, 6) gives 7.
        DA.SetData(0, iV.Length())
    End Sub

    'Icon
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_VectorLength
        End Get
    End Property

    'ComponentGuid
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{675E31BF-1775-48d7-BB8D-76B77786DD53}")
        End Get
    End Property
End Class
End Namespace
