' Mesh geometry parameter whose values come from upstream data or from meshes referenced in the
' Rhino model. Both prompts pick meshes through EH_Mesh.GetMesh: the singular one needs exactly
' one mesh, the plural one appends every picked mesh to the caller's list. For preview,
' CreatePreviewBucket gathers the meshes held by the current volatile data into an EH_MeshBucket.
' The remaining members give the icon, HTML help and a fixed Guid.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms

Imports RMA.Rhino
Imports RMA.OpenNURBS

Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Components
Imports Grasshopper.Display
Imports Grasshopper.GUI.HTML

Namespace Kernel.Parameters
  Public Class Param_Mesh
    Inherits EH_PersistentGeometryParam(Of EH_Mesh)

#Region " Constructors "

    Public Sub New()
      MyBase.New(New EH_InstanceDescription("Mesh", "Mesh", "Represents a list of 3D Polygon Meshes", "Params", "Geometry"), False)
    End Sub

#End Region

#Region " Properties "
    Protected Overrides Function InstantiateT() As EH_Mesh
      Return New EH_Mesh
    End Function
    Protected Overrides Function Prompt_Singular(ByRef value As EH_Mesh) As IRhinoCommand.result

      ' Nothing from GetMesh gives cancel; a list of any count other than one gives failure
      ' instead; in both cases value is left untouched.
      Dim myObjects As List(Of EH_Mesh) = EH_Mesh.GetMesh("Mesh object to reference", False, False)
      If myObjects Is Nothing Then Return IRhinoCommand.result.cancel
      If myObjects.Count = 1 Then
        value = myObjects(0)
        Return IRhinoCommand.result.success
      End If
      Return IRhinoCommand.result.failure

    End Function
    Protected Overrides Function Prompt_Plural(ByVal value As List(Of EH_Mesh)) As IRhinoCommand.result

      ' An empty pick is treated like Nothing, cancelling with the caller's list unchanged;
      ' otherwise every picked mesh is appended.
      Dim myObjects As List(Of EH_Mesh) = EH_Mesh.GetMesh("Mesh objects to reference", True, True)
      If myObjects Is Nothing Then Return IRhinoCommand.result.cancel
      If myObjects.Count = 0 Then Return IRhinoCommand.result.cancel
      value.AddRange(myObjects)
      Return IRhinoCommand.result.success

    End Function
#End Region

#Region " Preview "

    Public Overrides ReadOnly Property PreviewCapable() As Boolean
      Get
        Return True
      End Get
    End Property
    Protected Overrides Function CreatePreviewBucket() As IEH_ConduitBucket
      Dim attList As New List(Of OnMesh)
      ' Items without an underlying mesh are skipped, so the bucket can hold fewer meshes than the
      ' data has items, e.g. four items with one empty give three meshes.
      For Each refObject As EH_Mesh In m_VolatileData
        If Not refObject.Mesh Is Nothing Then
          attList.Add(refObject.Mesh)
        End If
      Next
      Return New EH_MeshBucket(Me, attList)
    End Function
#End Region

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_MeshParameter
      End Get
    End Property


#Region "Help"
    ''' <inheritdoc />
    ''' <remarks>In Html.</remarks>
    Protected Friend Overrides Function HtmlHelp_Source() As String
      Dim pFormat As New EH_HtmlFormatter(Me)
      pFormat.Title = "Mesh parameter"
      pFormat.Description = "Represents a list of <a/ href=""http://en.wikipedia.org/wiki/Polygon_mesh"" target=""_blank"">Mesh geometry</a>. " & _
      "Meshes in Rhino consist solely of triangles and quads. " & _
      "Meshes always contain a vertex array, a normal array (one for each vertex) and a face array. " & _
      "Meshes can optionally contain vertex texture coordinates and colours as well."
      pFormat.ContactURI = "contact@mail.example"

      pFormat.AddRemark("Mesh data can either be inherited from other components inside the Grasshopper Network, or they can be referenced objects in the Rhino model. If you reference an existing Mesh, this Grasshopper Network becomes dependent to your current Rhino model.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)
      pFormat.AddRemark("Meshes are drawn like other objects, unless they have False-Color data set.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)

      pFormat.AddRemark("Mesh geometry can instantiate itself from other Meshes and Boxes. Other surface types are not yet auto-meshable.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)


      pFormat.AddRemark("If confronted with uncastable data, the parameter will contain an error message for each failed conversion", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)

      Return pFormat.HtmlFormat
    End Function
#End Region

#Region " Component Guid "

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        ' A new Guid with the same fixed value is returned on each call, so every instance reports
        ' the same identifier.
        Return New Guid("{1E936DF3-0EEA-4246-8549-514CB8862B7A}")
      End Get
    End Property

#End Region

  End Class
End Namespace
