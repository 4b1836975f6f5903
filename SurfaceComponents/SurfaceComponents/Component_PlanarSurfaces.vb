' Turns a list of edge curves into planar brep patches. Invalid curves are skipped with a remark,
' and the remaining curves are passed together to Rhino's planar brep routine. Every returned
' patch is written to the single surface output.
Imports System
Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.Geometry
Imports RMA.OpenNURBS
Imports RMA.Display
Imports RMA.Rhino

Namespace SurfaceComponents

Public Class Component_PlanarSurfaces
  Inherits Grasshopper.Kernel.EH_Component

  Public Sub New()
    MyBase.New("Planar Srf", "Planar", "Create planar surfaces from a collection of edge curves.", "Surface", "Freeform")
  End Sub

  Protected Overrides Sub RegisterInputParams(pManager As EH_Component.EH_InputParamManager)
    pManager.Register_CurveParam("Edges", "E", "Edge curves", True)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As EH_Component.EH_OutputParamManager)
    pManager.Register_SurfaceParam("Surfaces", "S", "Resulting planar surfaces")
  End Sub

  Protected Overrides Sub SolveInstance(iData As EH_Component.EH_IndexList)
    Dim geoEdges As New List(Of EH_Curve)

    ' The input is registered as a list, so all edge curves arrive at once. This lets curves that
    ' bound one region, including inner holes, be combined into a single patch.
    If iData.GetDataList(0, geoEdges) = False Then Return

    If (geoEdges Is Nothing) Then Return
    If (geoEdges.Count() = 0) Then Return

    'collect the incoming curve geometry.  If we have geometry, only add the valid pieces.
    Dim crvs As New List(Of OnCurve)
    ' Each invalid curve is reported separately, but it does not stop the solve while at least one
    ' valid curve remains.
    For Each geoGoo As EH_Curve In geoEdges
      If geoGoo.IsValid Then
        crvs.Add(geoGoo.Curve)
      Else
        Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Remark, "Curve geometry failed to load and will be ignored")
      End If
    Next

    'if no curves could be reconstructed, then we cannot make patches
    If crvs.Count = 0 Then
      Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Remark, "All curves failed to load")
      Exit Sub
    End If

    Dim patches() As OnBrep = Nothing
    ' The patches array is filled through the ByRef argument. A False return is reported as an
    ' error, unlike the input problems, which are only remarks.
    If Not RhUtil.RhinoMakePlanarBreps(crvs.ToArray(), patches) Then
      Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Planar surface routine failed")
      Exit Sub
    End If

    'patches can be Nothing, 0, 1 or many, return whatever is available
    If (patches Is Nothing) Then
      Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Remark, "Planar surface routine returned no results")
      Exit Sub
    End If

    ' Each brep in the array goes to output 0 in turn. An empty array outputs nothing without a
    ' message.
    For Each srf As OnBrep In patches
      iData.SetData(0, New EH_Surface(srf))
    Next

  End Sub

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New System.Guid("{D51E9B65-AA4E-4fd6-976C-CEF35D421D05}")
    End Get
  End Property

  Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Default_24x24_PlanarSrf
    End Get
  End Property
End Class

End Namespace
