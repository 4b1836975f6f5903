' Removes trim curves from a surface input. For a trimmed input, the object returned by
' DuplicateSurfaceGeometry is untrimmed and output; if untrimming fails, an error is reported and
' nothing is output. An untrimmed input is passed through as given.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.Rhino
Imports RMA.OpenNURBS

Namespace SurfaceComponents
  Public Class Component_Untrim
    Inherits EH_Component

    Public Sub New()
      MyBase.New("Untrim", "Untrim", "Remove all trim curves from a surface.", "Surface", "Util")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
      pManager.Register_SurfaceParam("Surface", "S", "Base surface", False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
      pManager.Register_SurfaceParam("Surface", "S", "Untrimmed surface")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
      Dim sfSrf As EH_Surface = Nothing
      If Not iData.GetData(Of EH_Surface)(0, sfSrf) Then Return
      If Not sfSrf.IsValid Then Return

      If sfSrf.Trimmed Then
        ' Untrim is called on the object returned by DuplicateSurfaceGeometry, not on the input
        ' reference itself.
        Dim sfUntrim As EH_Surface = sfSrf.DuplicateSurfaceGeometry()
        If Not sfUntrim.Untrim() Then
          AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Untrimming failed")
          Return
        End If
        iData.SetData(0, sfUntrim)
      Else
        ' A surface without trims needs no work and is output as received.
        iData.SetData(0, sfSrf)
      End If

    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{FA92858A-A180-4545-AD4D-0DC644B3A2A8}")
      End Get
    End Property
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_UnTrim
      End Get
    End Property
  End Class
End Namespace
