Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Linq
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

Namespace SurfaceComponents
Public Class Component_Cylinder
  Inherits EH_Component

#Region "Component Essentials"

  ''' <summary>
  ''' The Guid of this component. It must remain constant when new
  ''' releases of the plugin are created.
  ''' </summary>
  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{0373008A-80EE-45be-887D-AB5A244AFC29}")
      '0373008A-80EE-45be-887D-AB5A244AFC29
    End Get
  End Property

  ''' <summary>
  ''' Return the 24x24 pixels icon to display in the toolbar.
  ''' </summary>
  Public Overrides ReadOnly Property Icon_24x24() As Bitmap
    Get
      Return My.Resources.Default_24x24_Cylinder
    End Get
  End Property

#End Region

#Region "Constructor"

  ''' <summary>
  ''' Calls the base class's constructor with the component's name, tag,
  ''' description, category and subcategory.
  ''' </summary>
  Public Sub New()
    MyBase.New _
    ( _
      "Cylinder", _
      "Cyl", _
      "Create a cylindrical surface.", _
      "Surface", _
      "Primitive" _
    )
  End Sub

#End Region

#Region "Registration"

  ''' <summary>
  ''' Registers all the input parameters required by this component. Order does
  ''' matter here.
  ''' </summary>
  ''' <param name="pManager"></param>
  Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
    ' The base plane has no default value here, unlike the radius (0.5) and length (1.0).
    pManager.Register_PlaneParam("Base", "B", "Base plane", False)
    pManager.Register_DoubleParam("Radius", "R", "Cylinder radius", 0.5, False)
    pManager.Register_DoubleParam("Length", "L", "Cylinder height", 1.0, False)
  End Sub

  ''' <summary>
  ''' Registers all the output parameters for this component.
  ''' </summary>
  ''' <param name="pManager"></param>
  Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
    pManager.Register_SurfaceParam("Cylinder", "C", "Resulting cylinder")
  End Sub

#End Region

#Region "Evaluation"

  ''' <summary>
  ''' This is the method that actually does the work.
  ''' </summary>
  ''' <param name="iData">Gives you access to the input data that you requested in the
  ''' RegisterInputParams method.</param>
  Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.EH_Component.EH_IndexList)

    ' Declare a variable for each input parameter.
    Dim rPlane As EH_Plane = Nothing
    Dim rRadius As EH_Number = Nothing
    Dim rLength As EH_Number = Nothing

    ' Obtain the data for each input parameter.
    If Not iData.GetData(0, rPlane) Then Exit Sub
    If Not iData.GetData(1, rRadius) Then Exit Sub
    If Not iData.GetData(2, rLength) Then Exit Sub
    ' Validity is checked only after all three reads succeed; any invalid input leaves the output
    ' unset for this solve.
    If Not rPlane.IsValid Then Exit Sub
    If Not rRadius.IsValid Then Exit Sub
    If Not rLength.IsValid Then Exit Sub

    ' A zero or negative radius is raised to a tiny positive floor, so OnCircle always gets a
    ' radius above zero.
    Dim dRadius As Double = Math.Max(rRadius.Value, 4.94E-322)
    Dim dLength As Double = rLength.Value
    ' Only the magnitude is tested: a negative length keeps its sign and passes through unchanged,
    ' and only a near-zero length is replaced.
    If Math.Abs(dLength) < 4.94E-322 Then
      dLength = 4.94E-322
    End If
    ' The circle lies in the base plane, centred on its origin, and the cylinder is built from
    ' that circle with dLength as its height.
    Dim circCircle As New OnCircle(rPlane, dRadius)
    Dim cylCylinder As New OnCylinder(circCircle, dLength)

    ' Set the value into the 0th output parameter.
    iData.SetData(0, cylCylinder.RevSurfaceForm)
  End Sub

#End Region
End Class
End Namespace
