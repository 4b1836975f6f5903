' Emits a vector along the world z axis whose z component equals the Factor input, so its length
' is the factor's absolute value. Number input 0 feeds vector output 0. SolveInstance stops
' without output if the factor is missing or invalid and otherwise builds the vector directly from
' it.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS

Namespace VectorComponents
Public Class Component_UnitVectorZ
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Unit Z", "Z", _
                   "Unit vector parallel to the world {z} axis.", _
                   "Vector", "Constants")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_DoubleParam("Factor", "F", _
                                      "Unit multiplication", 1.0, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_VectorParam("Unit vector", "V", _
                                      "World {z} vector")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

        Dim factor As EH_Number = Nothing

        If Not iData.GetData(0, factor) Then Return
        If Not factor.IsValid Then Return

        ' Only the z slot carries the factor. Example: a factor of 1.0, as given at registration,
        ' gives (0,0,1). A factor of 0.5 gives (0,0,0.5).
        Dim unit As New EH_Vector(0.0, 0.0, factor.Value)
        iData.SetData(0, unit)

    End Sub


    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_UnitVectorZ
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{9103C240-A6A9-4223-9B42-DBD19BF38E2B}")
        End Get
    End Property
End Class
End Namespace
