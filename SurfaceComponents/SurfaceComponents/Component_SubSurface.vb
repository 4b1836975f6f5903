' Cuts an isoparametric piece out of a surface. The requested 2D domain is ordered and clamped to
' the surface's own u and v domains. If either width falls below 1e-8, a warning is issued and
' nothing is output. The surface is then split four times, keeping the part above the lower u cut
' and below the upper u cut, and then the same in v.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.Rhino
Imports RMA.OpenNURBS

Namespace SurfaceComponents
  Public Class Component_SubSurface
    Inherits EH_Component

    Public Sub New()
      MyBase.New("Isotrim", "SubSrf", "Extract an isoparametric subset of a surface.", "Surface", "Util")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
      pManager.Register_SurfaceParam("Surface", "S", "Base surface", False)
      pManager.Register_2DIntervalParam("Domain", "D", "Domain of subset", False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
      pManager.Register_SurfaceParam("Surface", "S", "Subset of base surface")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
      Dim sfSrf As EH_Surface = Nothing
      Dim ivDoamin As EH_Interval2D = Nothing
      If Not iData.GetData(Of EH_Surface)(0, sfSrf) Then Return
      If Not iData.GetData(Of EH_Interval2D)(1, ivDoamin) Then Return

      If Not sfSrf.IsValid Then Return
      If Not ivDoamin.IsValid Then Return

      ' The width checks below take U0 <= U1 and V0 <= V1; a reversed pair would give a negative
      ' width and be reported as zero-length.
      ivDoamin = ivDoamin.DuplicateInterval()
      ivDoamin.MakeIncreasing(0)
      ivDoamin.MakeIncreasing(1)

      Dim onSrf As OnSurface = sfSrf.Surface
      Dim dMinU As Double = onSrf.Domain(0).Min()
      Dim dMaxU As Double = onSrf.Domain(0).Max()
      Dim dMinV As Double = onSrf.Domain(1).Min()
      Dim dMaxV As Double = onSrf.Domain(1).Max()

      Dim dU As Double = ivDoamin.U0
      Dim dU1 As Double = ivDoamin.U1
      Dim dV As Double = ivDoamin.V0
      Dim dV1 As Double = ivDoamin.V1

      ' Clamping pulls out-of-range cuts onto the surface edge; for u in [0, 1], a request of
      ' [1.5, 2] becomes [1, 1] and then fails the width check.
      Limit(dU, dMinU, dMaxU)
      Limit(dU1, dMinU, dMaxU)
      Limit(dV, dMinV, dMaxV)
      Limit(dV1, dMinV, dMaxV)

      Dim dPrecision As Double = 1.0E-08

      If (dU1 - dU) < dPrecision Then
        AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Subsurface is invalid due to zero-length dimensions of the cutting domain")
        Return
      End If
      If (dV1 - dV) < dPrecision Then
        AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Subsurface is invalid due to zero-length dimensions of the cutting domain")
        Return
      End If

      If dU > dMaxU + dPrecision Then Return
      If dU1 < dMinU - dPrecision Then Return
      If dV > dMaxV + dPrecision Then Return
      If dV1 < dMinV - dPrecision Then Return

      Dim split1 As OnSurface = Nothing
      Dim split2 As OnSurface = Nothing
      ' Splitting at the lower u value keeps the upper piece, and the next split at the upper u
      ' value keeps the lower piece; for u in [0, 10] and a request of [2, 5], this leaves [2, 5].
      ' If Split returns False or the piece is Nothing, the current surface is kept.
      If onSrf.Split(0, dU, split1, split2) AndAlso split2 IsNot Nothing Then onSrf = split2
      ' The out arguments are reset before each split so a piece from the previous call is not
      ' taken as a new result.
      split1 = Nothing
      split2 = Nothing
      If onSrf.Split(0, dU1, split1, split2) AndAlso split1 IsNot Nothing Then onSrf = split1
      split1 = Nothing
      split2 = Nothing
      If onSrf.Split(1, dV, split1, split2) AndAlso split2 IsNot Nothing Then onSrf = split2
      split1 = Nothing
      split2 = Nothing
      If onSrf.Split(1, dV1, split1, split2) AndAlso split1 IsNot Nothing Then onSrf = split1

      If (onSrf IsNot Nothing) Then iData.SetData(0, onSrf)

    End Sub

    ''' <summary>
    ''' Clamps v in place to [min, max]; Max is applied last, so min wins when min exceeds max.
    ''' </summary>
    Protected Sub Limit(ByRef v As Double, ByVal min As Double, ByVal max As Double)
      v = Math.Min(v, max)
      v = Math.Max(v, min)
    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{6A9CCAAB-1B03-484e-BBDA-BE9C81584A66}")
      End Get
    End Property
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_SubSurface
      End Get
    End Property
  End Class
End Namespace
