' Computes the cross product of two vectors, optionally unitized, together with its length.
' SolveInstance reads A, B and the Unitize flag in registration order. It quits without output if
' any of them is missing or invalid. It then writes the vector to output 0 and its length to
' output 1.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS

Namespace VectorComponents
Public Class Component_VectorCrossProduct
    Inherits EH_Component


    Public Sub New()
        MyBase.New("Cross Product", "XProd", _
                    "Compute vector cross product.", _
                    "Vector", "Vector")
    End Sub

#Region " Params "

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_VectorParam("Vector A", "A", "First vector", False)
        pManager.Register_VectorParam("Vector B", "B", "Second vector", False)
        pManager.Register_BooleanParam("Unitize", "U", _
                                       "Unitize output", _
                                       False, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_VectorParam("Vector", "V", "Cross product vector")
        pManager.Register_DoubleParam("Length", "L", "Vector length")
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
        Dim c As On3dVector = OnUtil.ON_CrossProduct(a, b)
        ' With Unitize on, the example above becomes (0,0,1). The Unitize return value is not
        ' checked.
        If CBool(u) Then
            c.Unitize()
        End If

        ' Push data to Grasshopper.
        iData.SetData(0, c)
        ' Length is taken after the optional unitize step, so it reads 6 for the example with
        ' Unitize off and 1 with it on.
        iData.SetData(1, c.Length())

    End Sub

#End Region

#Region " Menu Icons "

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_VectorCrossProduct
        End Get
    End Property

#End Region

#Region " Unique ID "

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{2A5CFB31-028A-4b34-B4E1-9B20AE15312E}")
        End Get
    End Property

#End Region

End Class
End Namespace
