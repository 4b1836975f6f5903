' Builds a surface output from three required corner points and an optional fourth. A valid fourth
' corner yields a ruled surface between two edge lines. Otherwise a single-face brep is made
' through the first three corners. Missing or invalid required corners end the solve without
' output.
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.Geometry
Imports RMA.OpenNURBS
Imports RMA.Display
Imports RMA.Rhino

Namespace SurfaceComponents

Public Class Component_Corners
  Inherits Grasshopper.Kernel.EH_Component

  Public Sub New()
    MyBase.New("4Point Surface", "Srf4Pt", "Create a surface connecting three or four corner points.", "Surface", "Freeform")
  End Sub

  Protected Overrides Sub RegisterInputParams(pManager As EH_Component.EH_InputParamManager)
    pManager.Register_PointParam("Corner A", "A", "First corner", False)
    pManager.Register_PointParam("Corner B", "B", "Second corner", False)
    pManager.Register_PointParam("Corner C", "C", "Third corner", False)
    pManager.Register_PointParam("Corner D", "D", "Optional fourth corner", False)
    ' Input index 3 is Corner D. Marking it optional lets the component solve with only three
    ' wired corners.
    Me.InputParams.Item(3).OptionalParameter = True
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As EH_Component.EH_OutputParamManager)
    pManager.Register_SurfaceParam("Surface", "S", "Resulting surface")
  End Sub

  Protected Overrides Sub SolveInstance(iData As EH_Component.EH_IndexList)
    Dim geoCornerA As EH_Point = Nothing
    Dim geoCornerB As EH_Point = Nothing
    Dim geoCornerC As EH_Point = Nothing
    Dim geoCornerD As EH_Point = Nothing '- make optional

    If iData.GetData(0, geoCornerA) = False Then Exit Sub
    If iData.GetData(1, geoCornerB) = False Then Exit Sub
    If iData.GetData(2, geoCornerC) = False Then Exit Sub
    ' The result is ignored, so a missing D leaves geoCornerD as Nothing, which later selects the
    ' three-point branch.
    iData.GetData(3, geoCornerD)

    If geoCornerA.IsValid = False Then Exit Sub 'locate valid pt geometry
    If geoCornerB.IsValid = False Then Exit Sub
    If geoCornerC.IsValid = False Then Exit Sub


    ' If D is present but invalid, a remark is added and control falls through to the three-point
    ' brep instead of stopping.
    If geoCornerD IsNot Nothing Then 'optional input here
      If geoCornerD.IsValid = False Then
        Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Remark, "Corner D could not be reconstructed and will be ignored")
      Else
        'we construct a ruled surface between curve 1 (A->B) and curve 2 (D->C)
        'to make normal (in lieu of normal surface results, then existing Rhino 
        'ones--ideally we should mimic existing output).
        Dim cA As New OnLineCurve(geoCornerA.Point, geoCornerB.Point)
        ' The second line runs D->C, in the same direction as A->B, so the rulings join A to D and
        ' B to C. Reversing it would pair A with C and give a twisted surface.
        Dim cB As New OnLineCurve(geoCornerD.Point, geoCornerC.Point)

        Dim srf As New OnNurbsSurface()
        ' A zero return from CreateRuledSurface means construction failed, and nothing is output.
        If srf.CreateRuledSurface(cA, cB) > 0 Then
          iData.SetData(0, New EH_Surface(srf))
        End If
        ' The exit happens whether or not the ruled surface succeeded, so a valid D never falls
        ' back to the three-point brep.
        Exit Sub
      End If
    End If

    'if we make it here, then try to return the 1-face brep
    Dim corners(2) As On3dPoint
    corners(0) = geoCornerA.Point
    corners(1) = geoCornerB.Point
    corners(2) = geoCornerC.Point
    ' Only the three corners A, B and C are passed, and a Nothing result produces no output.
    Dim newBrep As OnBrep = RhUtil.RhinoCreate1FaceBrepFromPoints(corners)
    If (newBrep IsNot Nothing) Then
      iData.SetData(0, New EH_Surface(newBrep))
    End If

  End Sub

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      ' Fixed identity of this component type, kept constant so saved definitions keep resolving
      ' to it.
      Return New System.Guid("{C77A8B3B-C569-4d81-9B59-1C27299A1C45}")
    End Get
  End Property


  Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Default_24x24_SrfCorners
    End Get
  End Property
End Class

End Namespace
