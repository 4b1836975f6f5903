' Six Grasshopper components that each output one plane: one from an origin and two axis
' directions, one from an origin and a normal, one through three points, and three world-aligned
' planes (XY, XZ, YZ) moved to a chosen origin. Every class follows the same flow. It registers
' its inputs, some with default values, and a single plane output. SolveInstance then reads the
' inputs by index, stops early on missing or invalid data, builds an EH_Plane and writes it to
' output 0. The index passed to GetData must match the order in which RegisterInputParams
' registered that input.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports System

Imports RMA.OpenNURBS

Namespace PlaneComponents

  ''' <summary>
  ''' Builds a plane from an origin point plus X and Y axis vectors taken from its three inputs.
  ''' </summary>
  Public Class Component_Plane
    Inherits Grasshopper.Kernel.EH_Component

    Public Sub New()
      ' The final two strings group this component with the other plane builders under
      ' "Vector"/"Plane". The three world-plane classes use "Constants" instead.
      MyBase.New("Plane", "Pl", "Create a plane from {x} and {y} axes.", "Vector", "Plane")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
      ' With all three defaults in place (origin 0,0,0, X 1,0,0, Y 0,1,0), the output is the world
      ' XY plane.
      pManager.Register_PointParam("Origin", "O", "Origin of plane", New On3dPoint(0.0, 0.0, 0.0))
      pManager.Register_VectorParam("X-Axis", "X", "X-Axis direction of plane", New On3dVector(1.0, 0.0, 0.0))
      pManager.Register_VectorParam("Y-Axis", "Y", "Y-Axis direction of plane", New On3dVector(0.0, 1.0, 0.0))
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
      pManager.Register_PlaneParam("Plane", "Pl", "Plane definition")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
      Dim oPlane As EH_Plane
      Dim iOrigin As EH_Point = Nothing
      Dim iXAxis As EH_Vector = Nothing
      Dim iYAxis As EH_Vector = Nothing

      ' Indices 0, 1 and 2 follow the registration order Origin, X-Axis, Y-Axis. If any read
      ' fails, the method returns before SetData, so this iteration produces no plane.
      If iData.GetData(0, iOrigin) = False Then Return
      If iData.GetData(1, iXAxis) = False Then Return
      If iData.GetData(2, iYAxis) = False Then Return

      ' A value that was read but is not valid is also dropped silently rather than passed to the
      ' plane constructor.
      If iOrigin.IsValid = False Then Return
      If iXAxis.IsValid = False Then Return
      If iYAxis.IsValid = False Then Return

      ' The origin is unwrapped through .Point, while the axis wrappers are passed as they are.
      ' Any adjustment of non-perpendicular axes happens inside EH_Plane.
      oPlane = New EH_Plane(iOrigin.Point, iXAxis, iYAxis)

      ' Output index 0 is the only output, the plane registered in RegisterOutputParams.
      iData.SetData(0, oPlane)
    End Sub

    Public Overloads Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.Default_24x24_PlaneXY 
      End Get
    End Property

    ''' <summary>
    ''' Each class returns its own hard-coded GUID. All six values in this namespace are distinct.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{BC3E379E-7206-4e7b-B63A-FF61F4B38A3E}")
      End Get
    End Property

  End Class

  ''' <summary>
  ''' Builds a plane from an origin and a single normal direction. The in-plane X and Y directions
  ''' are chosen by the two-argument EH_Plane constructor, not by this class.
  ''' </summary>
  Public Class Component_PlaneNormal
    Inherits Grasshopper.Kernel.EH_Component

    Public Sub New()
      MyBase.New("Plane Normal", "Pl", "Create a plane perpendicular to a vector.", "Vector", "Plane")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
      pManager.Register_PointParam("Origin", "O", "Origin of plane", New On3dPoint(0.0, 0.0, 0.0))
      ' The default normal points along world +Z.
      pManager.Register_VectorParam("Z-Axis", "Z", "Z-Axis direction of plane", New On3dVector(0.0, 0.0, 1.0))
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
      pManager.Register_PlaneParam("Plane", "P", "Plane definition")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
      Dim oPlane As EH_Plane
      Dim iOrigin As EH_Point = Nothing
      Dim iZAxis As EH_Vector = Nothing

      If iData.GetData(0, iOrigin) = False Then Return
      ' Index 1 is the Z-Axis input. There are only two inputs, so no index 2 is read here.
      If iData.GetData(1, iZAxis) = False Then Return

      If iOrigin.IsValid = False Then Return
      If iZAxis.IsValid = False Then Return

      ' The two-argument overload is used, with the normal as its second argument, unlike the
      ' three-argument axis form in Component_Plane.
      oPlane = New EH_Plane(iOrigin.Point, iZAxis)

      iData.SetData(0, oPlane)
    End Sub

    Public Overloads Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.Default_24x24_PlaneZ 
      End Get
    End Property

    Public Overloads Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{CFB6B17F-CA82-4f5d-B604-D4F69F569DE3}")
      End Get
    End Property

  End Class

  ''' <summary>
  ''' Builds a plane through three points: A is the origin, B sets the X direction and C sets the
  ''' orientation, as the input descriptions state.
  ''' </summary>
  Public Class Component_Plane3Pt
    Inherits Grasshopper.Kernel.EH_Component

    Public Sub New()
      MyBase.New("Plane 3Pt", "Pl 3Pt", "Create a plane through three points.", "Vector", "Plane")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
      ' No defaults are registered for these points, so GetData returns False for any input left
      ' without a value, and the component outputs nothing.
      pManager.Register_PointParam("Point A", "A", "Origin point")
      pManager.Register_PointParam("Point B", "B", "X-direction point")
      pManager.Register_PointParam("Point C", "C", "Orientation point")
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
      pManager.Register_PlaneParam("Plane", "Pl", "Plane definition")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
      Dim oPlane As EH_Plane
      Dim iA As EH_Point = Nothing
      Dim iB As EH_Point = Nothing
      Dim iC As EH_Point = Nothing

      If iData.GetData(0, iA) = False Then Return
      If iData.GetData(1, iB) = False Then Return
      If iData.GetData(2, iC) = False Then Return

      If iA.IsValid = False Then Return
      If iB.IsValid = False Then Return
      If iC.IsValid = False Then Return

      ' Points are passed in A, B, C order. Swapping B and C would change which direction becomes
      ' the X axis.
      oPlane = New EH_Plane(iA.Point, iB.Point, iC.Point)

      iData.SetData(0, oPlane)
    End Sub

    Public Overloads Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.Default_24x24_Plane3Pt 
      End Get
    End Property

    Public Overloads Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{C98A6015-7A2F-423c-BC66-BDC505249B45}")
      End Get
    End Property

  End Class

  ''' <summary>
  ''' Outputs a plane parallel to world XY through the given origin. Only the origin is an input;
  ''' the axes are fixed in code.
  ''' </summary>
  Public Class Component_XYPlane
    Inherits Grasshopper.Kernel.EH_Component

    Public Sub New()
      MyBase.New("XY Plane", "XY", "World XY plane.", "Vector", "Constants")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
      pManager.Register_PointParam("Origin", "O", "Origin of plane", New On3dPoint(0.0, 0.0, 0.0))
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
      pManager.Register_PlaneParam("Plane", "P", "World XY plane")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
      Dim oPlane As EH_Plane
      Dim iOrigin As EH_Point = Nothing

      If iData.GetData(0, iOrigin) = False Then Return
      If iOrigin.IsValid = False Then Return

      ' Unit X and Y axes are used. For example, origin (2, 3, 5) yields a horizontal plane lying
      ' at z = 5.
      oPlane = New EH_Plane(iOrigin.Point, New On3dVector(1.0, 0.0, 0.0), New On3dVector(0.0, 1.0, 0.0))
      iData.SetData(0, oPlane)
    End Sub

    Public Overloads Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.Default_24x24_WorldXYPlane 
      End Get
    End Property

    Public Overloads Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{17B7152B-D30D-4d50-B9EF-C9FE25576FC2}")
      End Get
    End Property

  End Class

  Public Class Component_XZPlane
    Inherits Grasshopper.Kernel.EH_Component

    Public Sub New()
      MyBase.New("XZ Plane", "XZ", "World XZ plane.", "Vector", "Constants")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
      pManager.Register_PointParam("Origin", "O", "Origin of plane", New On3dPoint(0.0, 0.0, 0.0))
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
      pManager.Register_PlaneParam("Plane", "P", "World XZ plane")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
      Dim oPlane As EH_Plane
      Dim iOrigin As EH_Point = Nothing

      ' Only index 0 exists, so a single failed read or invalid origin is the only way this
      ' returns without output.
      If iData.GetData(0, iOrigin) = False Then Return
      If iOrigin.IsValid = False Then Return

      ' Unit X and Z axes are used, so origin (2, 3, 5) yields a vertical plane lying at y = 3.
      oPlane = New EH_Plane(iOrigin.Point, New On3dVector(1.0, 0.0, 0.0), New On3dVector(0.0, 0.0, 1.0))
      iData.SetData(0, oPlane)
    End Sub

    Public Overloads Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.Default_24x24_WorldXZPlane 
      End Get
    End Property

    Public Overloads Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{8CC3A196-F6A0-49ea-9ED9-0CB343A3AE64}")
      End Get
    End Property

  End Class

  ''' <summary>
  ''' Outputs a plane parallel to world YZ through the given origin, following the same single-input
  ''' pattern as the XY and XZ classes.
  ''' </summary>
  Public Class Component_YZPlane
    Inherits Grasshopper.Kernel.EH_Component

    Public Sub New()
      MyBase.New("YZ Plane", "YZ", "World YZ plane.", "Vector", "Constants")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
      pManager.Register_PointParam("Origin", "O", "Origin of plane", New On3dPoint(0.0, 0.0, 0.0))
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
      pManager.Register_PlaneParam("Plane", "P", "World YZ plane")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
      Dim oPlane As EH_Plane
      Dim iOrigin As EH_Point = Nothing

      If iData.GetData(0, iOrigin) = False Then Return
      If iOrigin.IsValid = False Then Return

      ' Unit Y and Z axes are used, so origin (2, 3, 5) yields a vertical plane lying at x = 2.
      oPlane = New EH_Plane(iOrigin.Point, New On3dVector(0.0, 1.0, 0.0), New On3dVector(0.0, 0.0, 1.0))
      iData.SetData(0, oPlane)
    End Sub

    Public Overloads Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.Default_24x24_WorldYZPlane 
      End Get
    End Property

    ''' <summary>
    ''' Like every class here, the GUID is fixed and distinct from the other five components.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{FAD344BC-09B1-4855-A2E6-437EF5715FE3}")
      End Get
    End Property

  End Class

End Namespace
