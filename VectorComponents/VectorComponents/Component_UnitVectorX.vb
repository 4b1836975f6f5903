' Emits a vector along the world x axis whose x component equals the Factor input, so it has unit
' length only when the factor is 1 or -1. One number input and one vector output are registered at
' index 0. SolveInstance reads the factor, quits without output on missing or invalid data, and
' writes the vector.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS

Namespace VectorComponents
Public Class Component_UnitVectorX
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Unit X", "X", _
                   "Unit vector parallel to the world {x} axis.", _
                   "Vector", "Constants")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_DoubleParam("Factor", "F", _
                                      "Unit multiplication", 1.0, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_VectorParam("Unit vector", "V", _
                                      "World {x} vector")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

        Dim factor As EH_Number = Nothing

        If Not iData.GetData(0, factor) Then Return
        If Not factor.IsValid Then Return

        ' A factor of 1.0, the value given at registration, yields (1,0,0). A factor of 2.5 yields
        ' (2.5,0,0), and a negative factor points the vector along -x.
        Dim unit As New EH_Vector(factor.Value, 0.0, 0.0)
        iData.SetData(0, unit)

    End Sub


    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_UnitVectorX
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{79F9FBB3-8F1D-4d9a-88A9-F7961B1012CD}")
        End Get
    End Property
End Class
End Namespace
