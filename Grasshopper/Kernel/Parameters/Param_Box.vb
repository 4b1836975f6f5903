' Provides a parameter that holds oriented boxes, each a plane plus three intervals.
' Prompt_Singular runs Rhino's interactive box getter and converts the eight returned corners into
' that form. Prompt_Plural repeats the single prompt and draws each accepted box's edges as
' temporary geometry in the active conduit until the user presses Enter, then clears them. Preview
' draws the volatile data through an EH_BoxBucket.
Imports Grasshopper.Kernel.Types

Imports RMA.Rhino
Imports RMA.OpenNURBS

Namespace Kernel.Parameters
  ''' <summary>
  ''' Represents a list of one or more classical Box values.
  ''' </summary>
  Public Class Param_Box
    Inherits EH_PersistentGeometryParam(Of EH_Box)


#Region "Constructors"
    Public Sub New()
      MyBase.New(New Kernel.EH_InstanceDescription("Box", "Box", "Represents a list of oriented Boxes", "Params", "Geometry"), False)
    End Sub
#End Region

#Region "Instance Management"
    Protected Overrides Function InstantiateT() As EH_Box
      Return New EH_Box()
    End Function
#End Region

#Region "Prompting"
    Protected Overrides Function Prompt_Singular(ByRef value As EH_Box) As IRhinoCommand.result
      Dim gb As New MArgsRhinoGetBox
      gb.AcceptNothing(True)
      gb.SetAllow3Point(True)
      gb.SetAllowCenter(True)
      gb.SetAllowCorners(True)
      gb.SetAllowVertical(True)
      gb.AcceptNothing(True)

      ' Filled with the box corners by RhinoGetBox when it succeeds.
      Dim corners() As On3dPoint = Nothing
      ' Only success falls through to building the box; every other outcome returns nothing and
      ' leaves value unset.
      Select Case RhUtil.RhinoGetBox(gb, corners)
        Case IRhinoCommand.result.success
        Case IRhinoCommand.result.[nothing]
          Return IRhinoCommand.result.[nothing]
        Case Else
          Return IRhinoCommand.result.[nothing]
      End Select

      value = New EH_Box()
      ' The plane passes through corners 0, 1 and 3, with corner 0 as its origin, so the box
      ' starts at the plane origin.
      value.Plane = New OnPlane(corners(0), corners(1), corners(3))

      Dim output_u As Double
      Dim output_v As Double
      ' Projecting corner 6 onto the plane gives its u and v coordinates, which are the width and
      ' depth, and its distance from the plane gives the height.
      value.Plane.ClosestPointTo(corners(6), output_u, output_v)

      Dim output_w As Double
      output_w = value.Plane.DistanceTo(corners(6))

      ' Each interval starts at 0 because the plane origin is a box corner; a corner 6 at plane
      ' coordinates (2, 3) and height 4 gives intervals [0,2], [0,3] and [0,4].
      value.X = New OnInterval(0, output_u)
      value.Y = New OnInterval(0, output_v)
      value.Z = New OnInterval(0, output_w)
      Return IRhinoCommand.result.success
    End Function
    ''' <summary>
    ''' Boxes collect in a local list and reach the caller's list only when at least one was
    ''' accepted.
    ''' </summary>
    Protected Overrides Function Prompt_Plural(ByVal value As System.Collections.Generic.List(Of EH_Box)) As IRhinoCommand.result
      Dim local_list As New List(Of EH_Box)
      While True

        Dim box_item As EH_Box = Nothing
        Select Case Prompt_Singular(box_item)
          Case IRhinoCommand.result.success
            local_list.Add(box_item)
            ' Each accepted box's edges are drawn as temporary curves and the document
            ' regenerates, so earlier boxes stay visible while the next is picked.
            Dim brep As OnBrep = box_item.BRep()
            For i As Integer = 0 To brep.m_E.Count() - 1
              Plugin.EH_InstanceServer.ActiveConduit.AddTempCurve(brep.m_E(i))
            Next
            RMA.Rhino.RhUtil.RhinoApp().ActiveDoc().Regen()
          Case IRhinoCommand.result.[nothing]
            Exit While
          Case IRhinoCommand.result.cancel
            Return IRhinoCommand.result.cancel
        End Select
      End While

      ' Runs once the loop ends on Enter.
      Plugin.EH_InstanceServer.ActiveConduit.ClearTemporaryGeometry()
      ' Pressing Enter before any box was accepted counts as a cancel.
      If (local_list.Count = 0) Then Return IRhinoCommand.result.cancel
      value.AddRange(local_list)
      Return IRhinoCommand.result.success
    End Function
#End Region

#Region "Preview"
    Public Overrides ReadOnly Property PreviewCapable() As Boolean
      Get
        Return True
      End Get
    End Property

    ''' <summary>
    ''' The bucket gets the live volatile list, so the preview shows whatever was last collected.
    ''' </summary>
    Protected Overrides Function CreatePreviewBucket() As Display.IEH_ConduitBucket
      Return New Display.EH_BoxBucket(Me, Me.m_VolatileData)
    End Function
#End Region

#Region "Menu"
    Public Overrides ReadOnly Property Icon_24x24() As Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_BoxParameter
      End Get
    End Property
    Protected Friend Overrides Function HtmlHelp_Source() As String
      Dim Help As New GUI.HTML.EH_HtmlFormatter(Me)
      Help.Title = "Box parameter"
      Help.Description = "Represents a list of oriented Box geometry. Box parameters are capable of storing persistent data. You can set the persistent records through the parameter menu."
      Help.ContactURI = "support@vendor.example"

      Help.AddRemark("Box geometry is a primitive 3D data type. Unlike the ON_BoundingBox class in OpenNurbs, box primitives can have any orientation in world space. A Box is defined by a Plane and three numeric intervals.", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
      Help.AddRemark("Box parameters accept data in multiple formats. When confronted with any kind of non-box geometry, the world boundingbox of that geometry will be used to instantiate a new Box", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)

      Help.AddRemark("If confronted with uncastable data, the parameter will contain an error message for each failed conversion", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)


      Return Help.HtmlFormat()
    End Function
#End Region

#Region "IO"
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{C9482DB6-BEA9-448d-98FF-FED6D69A8EFC}")
      End Get
    End Property
#End Region

  End Class
End Namespace
