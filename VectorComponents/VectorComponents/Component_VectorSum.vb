' Adds two vectors and reports the sum and its length, optionally unitizing the sum first.
' SolveInstance reads A, B and the Unitize flag in registration order. It returns without output
' if any of them is missing or invalid. It then writes the vector to output 0 and its length to
' output 1.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS

Namespace VectorComponents
Public Class Component_VectorSum
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Summation", "Sum", _
                    "Perform vector-vector summation.", _
                    "Vector", "Vector")

    End Sub

#Region "Params"

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_VectorParam("Vector A", "A", "First vector", False)
        pManager.Register_VectorParam("Vector B", "B", "Second vector", False)
        pManager.Register_BooleanParam("Unitize", "U", _
                                       "Unitize output", _
                                       False, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_VectorParam("Vector", "V", "Sum vector")
        pManager.Register_DoubleParam("Length", "L", "Sum vector length")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

        Dim a As EH_Vector = Nothing
        Dim b As EH_Vector = Nothing
        Dim u As EH_Boolean = Nothing

        ' Collect data from Grasshopper.
        If Not iData.GetData(0, a) Then Return
        If Not iData.GetData(1, b) Then Return
        If Not iData.GetData(2, u) Then Return

        ' Sanity check
        If Not a.IsValid Then Return
        If Not b.IsValid Then Return
        If Not u.IsValid Then Return

        ' Perform the actual algorithm.
        Dim c As On3dVector = a + b
        ' With Unitize on, the example sum becomes about (0.707,0.707,0) and the length output
        ' reads 1, because Length is taken after this step. The Unitize return value is not
        ' checked.
        If u.Value Then
            c.Unitize()
        End If

        ' Push data to Grasshopper.
        iData.SetData(0, c)
        iData.SetData(1, c.Length())
    End Sub

#End Region

#Region "Menu Icons"

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_VectorAddition
        End Get
    End Property

#End Region

#Region "Unique ID"
    ''' <summary>
    ''' The identifier is a constant, so every instance of this class reports the same value.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{FB012EF9-4734-4049-84A0-B92B85BB09DA}")
        End Get
    End Property
#End Region

End Class

End Namespace
