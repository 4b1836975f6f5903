Imports Grasshopper.Kernel.Types

Imports RMA.Rhino
Imports RMA.OpenNURBS

Namespace Kernel.Parameters
  ''' <summary>
  ''' Represents a list of one or more classical BRep values.
  ''' </summary>
  Public Class Param_BRep
    Inherits EH_PersistentGeometryParam(Of EH_Brep)

#Region "Constructors"
    Public Sub New()
      MyBase.New(New Kernel.EH_InstanceDescription("BRep", "BRep", "Represents a list of 3D Boundary Representations (polysurfaces)", "Params", "Geometry"), False)
    End Sub
#End Region

#Region "Instance Management"
    ''' <summary>
    ''' Returns a new EH_Brep on each call, so no two callers share one instance.
    ''' </summary>
    Protected Overrides Function InstantiateT() As EH_Brep
      Return New EH_Brep()
    End Function
#End Region

#Region "Prompting"
    ''' <summary>
    ''' This call and the one in Prompt_Plural differ only in the prompt text and the last argument,
    ''' which is False here and True there.
    ''' </summary>
    Protected Overrides Function Prompt_Singular(ByRef value As EH_Brep) As IRhinoCommand.result
      ' Nothing back means the pick was aborted. Exactly one BRep is success, and any other count
      ' is reported as failure.
      Dim rc As List(Of EH_Brep) = EH_Brep.GetBRep("BRep object to reference", False, False)
      If (rc Is Nothing) Then Return IRhinoCommand.result.cancel
      If (rc.Count = 1) Then
        value = rc(0)
        Return IRhinoCommand.result.success
      End If
      Return IRhinoCommand.result.failure
    End Function
    ''' <summary>
    ''' The result is appended to value rather than replacing it, so entries already in the list are
    ''' kept.
    ''' </summary>
    Protected Overrides Function Prompt_Plural(ByVal value As List(Of EH_Brep)) As IRhinoCommand.result
      Dim rc As List(Of EH_Brep) = EH_Brep.GetBRep("BRep objects to reference", False, True)
      ' A pick that returns nothing is reported as cancel and leaves value untouched.
      If (rc Is Nothing) Then Return IRhinoCommand.result.cancel
      ' An empty selection is treated as cancel so value is never extended by nothing.
      If (rc.Count = 0) Then Return IRhinoCommand.result.cancel
      value.AddRange(rc)
      Return IRhinoCommand.result.success
    End Function
#End Region

#Region "Preview"
    ''' <summary>
    ''' Returns True unconditionally; what is actually drawn comes from the bucket built in
    ''' CreatePreviewBucket.
    ''' </summary>
    Public Overrides ReadOnly Property PreviewCapable() As Boolean
      Get
        Return True
      End Get
    End Property

    ''' <summary>
    ''' The preview is built from volatile data only.
    ''' </summary>
    Protected Overrides Function CreatePreviewBucket() As Display.IEH_ConduitBucket
      ' Collects the OnBrep of each volatile entry. For example, three entries where one has no
      ' geometry yield a list of two.
      Dim allmeshes As New List(Of OnBrep)
      ' Entries without geometry are skipped so the bucket receives only real BReps.
      For Each b As EH_Brep In Me.m_VolatileData
        If Not (b.BRep Is Nothing) Then allmeshes.Add(b.BRep)
      Next
      ' The bucket receives this parameter together with the filtered list, so an empty volatile
      ' list gives an empty bucket rather than nothing.
      Return New Display.EH_BRepBucket(Me, allmeshes)
    End Function
#End Region

#Region "Menu"
    Public Overrides ReadOnly Property Icon_24x24() As Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_BRepParameter
      End Get
    End Property
    Protected Friend Overrides Function HtmlHelp_Source() As String
      Dim Help As New GUI.HTML.EH_HtmlFormatter(Me)
      Help.Title = "BRep parameter"
      ' The description is HTML, and the link's target attribute makes it open outside the help
      ' view.
      Help.Description = "Represents a list of <a/ href=""http://en.wikipedia.org/wiki/Boundary_representation"" target=""_blank"">BRep geometry</a>. BRep stands for 'Boundary REPresentation' and all surfaces and polysurfaces in Rhino are BReps. If a BRep has only one face, it is considered a surface in Grasshopper."
      Help.ContactURI = "support@vendor.example"

      ' The remarks are added in sequence, each with the same foreground and background palette
      ' colours.
      Help.AddRemark("BRep data can either be inherited from other components inside the Grasshopper Network, or they can be referenced objects in the Rhino model. If you reference an existing (Poly)Surface, this Grasshopper Network becomes dependent to your current Rhino model.", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
      Help.AddRemark("BRep geometry can instantiate itself from other BReps, Surfaces, Spheres and Boxes.", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)

      Help.AddRemark("If confronted with uncastable data, the parameter will contain an error message for each failed conversion", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)

      ' HtmlFormat assembles the title, description and remarks set above into the returned
      ' string.
      Return Help.HtmlFormat()
    End Function
#End Region

#Region "IO"
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        ' A new Guid is built from the same fixed string on every call, so the value stays
        ' constant across calls.
        Return New Guid("{919E146F-30AE-4aae-BE34-4D72F555E7DA}")
      End Get
    End Property
#End Region

  End Class
End Namespace
