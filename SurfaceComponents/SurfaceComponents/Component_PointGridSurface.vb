' Builds one NURBS surface from a flat list of points that is read as a grid. The caller gives the
' point count in the U direction, and the V count is derived from the total. The degree in each
' direction is at most 3 and drops for short rows. Depending on the Interpolate flag, the points
' either lie on the surface or act as its control points.
Imports Grasshopper.Kernel
Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace SurfaceComponents

  Public Class Component_PointGridSurface : Inherits EH_Component

    Sub New()
      MyBase.New("Surface From Points", "SrfGrid", "Create a nurbs surface from a grid of points.", "Surface", "Freeform")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
      pManager.Register_PointParam("Points", "P", "Grid of points", True)
      pManager.Register_IntegerParam("U Count", "U", "Number of points in {u} direction", False)
      pManager.Register_BooleanParam("Interpolate", "I", "Interpolate samples", False, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
      pManager.Register_SurfaceParam("Surface", "S", "Resulting surface")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

      Dim points As New List(Of Types.EH_Point)
      Dim uCount As Types.EH_Integer = Nothing
      Dim interpolate As Types.EH_Boolean = Nothing

      If Not iData.GetData(1, uCount) Then Return
      If Not iData.GetData(2, interpolate) Then Return
      If Not uCount.IsValid Then Return

      ' At least two points per row are needed, because the degree is the count minus one and must
      ' be at least 1.
      If uCount.Value < 2 Then
        AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Invalid UCount value. Count must be larger than 1.")
        Return
      End If

      If Not iData.GetDataList(0, points) Then Return
      ' The V count comes from dividing the total by U, and the multiply-back check below rejects
      ' totals that U does not divide. For example, 12 points with U=4 give V=3 and pass, while 10
      ' points with U=3 give 3, and 9≠10 is rejected.
      Dim V As Integer = Convert.ToInt32(points.Count / uCount.Value)
      If (V * uCount.Value) <> points.Count Then
        AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "The UCount value is not valid for this amount of points.")
        Return
      End If

      ' Despite its name, hOrder holds the point counts in U and V, not orders.
      Dim hOrder() As Integer = New Integer() {uCount, V}
      ' These values are degrees, capped at 3. A count of 2 gives degree 1, 3 gives 2, and 5 or
      ' more gives 3.
      Dim vOrder() As Integer = New Integer() {Math.Min(3, uCount.Value - 1), Math.Min(3, V - 1)}
      ' Neither direction is closed. These flags are only passed to the interpolating call.
      Dim bClosed() As Boolean = New Boolean() {False, False}

      'Transfer the points into a 3d pointlist.
      Dim pointList As New On3dPointArray(points.Count)
      For i As Integer = 0 To points.Count - 1
        ' A single invalid point aborts the whole fit, because dropping it would break the U×V
        ' grid layout.
        If Not points(i).IsValid Then
          AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "A point in the grid failed to load. Fitting operation aborted")
          Return
        End If
        pointList.Append(points(i).Point)
      Next

      'Construct the surface.
      Dim surface As OnNurbsSurface
      ' When Interpolate is true, the surface passes through the points. Otherwise the points are
      ' used directly as control points and the surface generally does not pass through them.
      If interpolate.Value Then
        surface = RhUtil.RhinoSrfPtGrid(hOrder, vOrder, bClosed, pointList)
      Else
        surface = RhUtil.RhinoSrfControlPtGrid(hOrder, vOrder, pointList)
      End If
      If surface Is Nothing Then
        AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Surface could not be fitted")
        Return
      End If
      iData.SetData(0, New Types.EH_Surface(surface))

    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{4B04A1E1-CDDF-405d-A7DB-335AAA940541}")
      End Get
    End Property

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.Default_24x24_SrfPtGrid
      End Get
    End Property

  End Class

End Namespace
