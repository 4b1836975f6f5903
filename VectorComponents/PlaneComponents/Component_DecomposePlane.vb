' Splits a plane into its origin point and its three axis vectors, each on its own output. An
' invalid plane produces no outputs.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS
Imports RMA.OpenNURBS.OnUtil

Imports System.Drawing

Namespace PlaneComponents
Public Class Component_DecomposePlane
    Inherits EH_Component

    Sub New()
        MyBase.New( _
          "Plane Components", _
          "pComp", _
          "Decompose a plane into its component parts.", _
          "Vector", _
          "Plane" _
          )
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        ' The default is the world XY plane. With that default, the outputs are origin (0,0,0) and
        ' axes (1,0,0), (0,1,0) and (0,0,1).
        pManager.Register_PlaneParam("Plane", "P", "Plane to decompose", New OnPlane(OnPlane.World_xy), False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_PointParam("Origin", "O", "Origin point")
        pManager.Register_VectorParam("X-Axis", "X", "X-Axis vector")
        pManager.Register_VectorParam("Y-Axis", "Y", "Y-Axis vector")
        pManager.Register_VectorParam("Z-Axis", "Z", "Z-Axis vector")
    End Sub
    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim pl As EH_Plane = Nothing

        If Not iData.GetData(Of EH_Plane)(0, pl) Then Exit Sub
        ' An invalid plane leaves all four outputs unset instead of writing partial results.
        If Not pl.IsValid Then Exit Sub

        iData.SetData(0, pl.origin)
        ' The axes are written exactly as the plane stores them, with no re-normalising or
        ' re-orthogonalising.
        iData.SetData(1, pl.xaxis)
        iData.SetData(2, pl.yaxis)
        iData.SetData(3, pl.zaxis)
    End Sub
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_PlaneComponents
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{3CD2949B-4EA8-4ffb-A70C-5C380F9F46EA}")
        End Get
    End Property
End Class
End Namespace
