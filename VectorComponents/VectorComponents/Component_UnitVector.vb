' Produces a unit-length copy of one input vector. The constructor supplies the names and the
' Vector/Vector category. The two Register methods declare one vector input and one vector output,
' both at index 0. SolveInstance reads, checks, unitizes and writes that vector on each solve.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS

Namespace VectorComponents
Public Class Component_UnitVector
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Unit Vector", "Unit", _
                   "Unitize vector.", _
                   "Vector", "Vector")
    End Sub

#Region " Params "

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_VectorParam("Vector", "V", "Base vector", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_VectorParam("Vector", "V", "Unit vector")
    End Sub

    ''' <summary>
    ''' Returns early with output 0 unset when no vector arrives or it is not valid.
    ''' </summary>
    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

        Dim u As EH_Vector = Nothing

        ' Collect data from Grasshopper.
        If Not iData.GetData(0, u) Then Return

        ' Sanity check.
        If Not u.IsValid Then Return

        ' Perform actual algorithm.
        Dim uUnit As EH_Vector = u.DuplicateVector()
        ' Unitize runs on the duplicate rather than on the retrieved u, and its return value is
        ' not checked. Example: (3,4,0) becomes (0.6,0.8,0).
        uUnit.Unitize()

        ' Push data to Grasshopper.
        iData.SetData(0, uUnit)

    End Sub

 
#End Region

#Region " Menu Icons "

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_VectorUnitize
        End Get
    End Property

#End Region

#Region " Unique ID "

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{D2DA1306-259A-4994-85A4-672D8A4C7805}")
        End Get
    End Property

#End Region

End Class
End Namespace
