' Computes the dot product of two vectors, optionally after scaling both to unit length, in which
' case the result is the cosine of the angle between them. SolveInstance reads A, B and the
' Unitize flag in registration order. It stops without output if any of them is missing or
' invalid, and otherwise writes a single number to output 0.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS

Namespace VectorComponents
Public Class Component_VectorDotProduct
    Inherits EH_Component


    Public Sub New()
        MyBase.New("Dot Product", "DProd", _
                    "Compute vector dot product.", _
                    "Vector", "Vector")
    End Sub

#Region " Params "

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_VectorParam("Vector A", "A", "First vector", False)
        pManager.Register_VectorParam("Vector B", "B", "Second vector", False)
        pManager.Register_BooleanParam("Unitize", "U", _
                                       "Unitize input", _
                                       False, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_DoubleParam("Dot product", "D", "Vector dot product")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

        Dim a As EH_Vector = Nothing
        Dim b As EH_Vector = Nothing
        Dim u As EH_Boolean = Nothing

        ' Collect data from Grasshopper.
        If Not iData.GetData(0, a) Then Return
        If Not iData.GetData(1, b) Then Return
        If Not iData.GetData(2, u) Then Return

        ' Sanity check.
        If Not a.IsValid Then Return
        If Not b.IsValid Then Return
        If Not u.IsValid Then Return

        ' Perform actual algorithm.
        If CBool(u) Then
            ' Unitize is applied to the values returned by DuplicateVector, not to the objects
            ' read through GetData. Its return values are ignored.
            a = a.DuplicateVector()
            b = b.DuplicateVector()
            a.Unitize()
            b.Unitize()
        End If

        ' Push data to Grasshopper.
        iData.SetData(0, (a * b))

    End Sub

#End Region

#Region " Menu Icons "

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_VectorDotProduct
        End Get
    End Property

#End Region

#Region " Unique ID "

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{43B9EA8F-F772-40f2-9880-011A9C3CBBB0}")
        End Get
    End Property

#End Region

End Class
End Namespace
