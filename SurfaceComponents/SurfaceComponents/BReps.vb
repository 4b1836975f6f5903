' Two Grasshopper components that take a single BRep apart. The explode component copies each
' face, edge and vertex into three separate outputs. The wireframe component wraps the BRep in a
' temporary Rhino object so that it can set an isocurve density and ask Rhino for the resulting
' wire curves. In both components, any piece that fails to copy raises a warning and is skipped,
' so the remaining output is still produced.
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports Grasshopper.Kernel

Namespace SurfaceComponents

  Public Class Component_BRepExplode : Inherits EH_Component

    Sub New()
      MyBase.New("BRep Components", "Explode", "Decompose a BRep into its component parts.", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
      pManager.Register_BRepParam("BRep", "B", "Base BRep", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
      pManager.Register_SurfaceParam("Faces", "F", "Faces of BRep")
      pManager.Register_CurveParam("Edges", "E", "Edges of BRep")
      pManager.Register_PointParam("Vertices", "V", "Vertices of BRep")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

      Dim brepEH As Types.EH_Brep = Nothing
      If Not iData.GetData(0, brepEH) Then Return
      If Not brepEH.IsValid Then Return
      Dim brep As OnBrep = brepEH.BRep

      'Get the BRep faces.
      For i As Integer = 0 To brep.m_F.Count - 1
        ' Each face is copied out as a new single-face BRep, so the output surfaces are separate
        ' from the input BRep. SetData is called once per successfully duplicated face.
        Dim face As OnBrep = brep.DuplicateFace(i, False)
        If face Is Nothing Then
          AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "BRep face could not be duplicated")
        Else
          iData.SetData(0, face)
        End If
      Next

      'Get the BRep edges.
      For i As Integer = 0 To brep.m_E.Count - 1
        ' The edge curve is duplicated rather than passed by reference, so later changes to the
        ' output cannot touch the input BRep's edge list.
        Dim edge As OnCurve = brep.m_E(i).DuplicateCurve
        If edge Is Nothing Then
          AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "BRep edge could not be duplicated")
        Else
          iData.SetData(1, edge)
        End If
      Next

      'Get the BRep vertices.
      For i As Integer = 0 To brep.m_V.Count - 1
        ' The vertex is duplicated only so that its Point can be read. Only the location reaches
        ' the output, not the topology.
        Dim vertex As OnBrepVertex = brep.m_V(i).Duplicate
        If vertex Is Nothing Then
          AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "BRep vertex could not be duplicated")
        Else
          iData.SetData(2, vertex.Point)
        End If
      Next

    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{8D372BDC-9800-45e9-8A26-6E33C5253E21}")
      End Get
    End Property

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.Default_24x24_BRepExplode
      End Get
    End Property

  End Class

  Public Class Component_BRepWireframe : Inherits EH_Component

    Sub New()
      MyBase.New("BRep Wireframe", "Wires", "Extract the wireframe curves of a BRep object.", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
      pManager.Register_BRepParam("BRep", "B", "Base BRep", False)
      ' The default density is -1, which is the lower bound kept by the clamp in SolveInstance.
      pManager.Register_IntegerParam("Density", "D", "Wireframe isocurve density", -1, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
      pManager.Register_CurveParam("Wireframe", "W", "Wireframe curves")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

      Dim breps As Types.EH_Brep = Nothing
      Dim wireDensity As Types.EH_Integer = Nothing
      If Not iData.GetData(0, breps) Then Return
      If Not iData.GetData(1, wireDensity) Then Return
      If Not breps.IsValid Then Return
      If Not wireDensity.IsValid Then Return

      'Save the wire density.
      Dim density As Integer = wireDensity.Value
      ' The density is clamped to the range -1..99. For example, an input of 150 becomes 99 and an
      ' input of -5 becomes -1.
      density = Math.Max(density, -1)
      density = Math.Min(density, 99)
      Dim brep As OnBrep = breps.BRep

      'Create a temporary BRep object and modify its wire density.
      Dim brepObj As New MRhinoBrepObject
      brepObj.SetBrep(brep)
      ' The attributes are copied, edited and written back with ModifyAttributes. Changing the
      ' copy alone would leave the object's wire density unchanged.
      Dim objAttribs As New MRhinoObjectAttributes(brepObj.Attributes)
      objAttribs.m_wire_density = density
      brepObj.ModifyAttributes(objAttribs)

      'Compute the wireframe curves.
      Dim wireCurves() As OnCurve = Nothing
      ' A zero return means that no curves came back. The component warns and produces no output,
      ' instead of iterating over an array that may be Nothing.
      If brepObj.GetWireframeCurves(wireCurves) = 0 Then
        AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "No wireframe curves could be extracted from the object")
        Return
      End If

      'Add the curves to the output collection.
      For i As Integer = 0 To wireCurves.Length - 1
        ' Each curve is duplicated before output, and one that fails to copy is skipped with a
        ' warning.
        Dim wireCurve As OnCurve = wireCurves(i).DuplicateCurve
        If wireCurve Is Nothing Then
          AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "BRep wire could not be duplicated")
        Else
          iData.SetData(0, wireCurve)
        End If
      Next

    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{AC750E41-2450-4f98-9658-98FEF97B01B2}")
      End Get
    End Property

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.Default_24x24_BRepWireframe
      End Get
    End Property

  End Class

End Namespace
