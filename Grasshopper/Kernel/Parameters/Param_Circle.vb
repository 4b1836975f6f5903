' Defines a Grasshopper parameter that holds circles: the user can pick them in Rhino, preview
' them in the display conduit and bake them into a Rhino document. Both prompt paths go through
' the shared GetCircle, which fills an OnCircle and reduces Rhino's result to success or nothing.
' Preview uses one cached EH_CircleBucket built over m_VolatileData. Solution_Blank and
' ClearPreviewGeometry drop that bucket, so the next BakePreview rebuilds it from current data.
' Baking walks the same volatile data and skips null and zero-radius circles.
Imports System
Imports System.Collections.Generic
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Imports Grasshopper.Display
Imports RMA.Rhino
Imports Grasshopper.GUI.HTML
Imports Grasshopper.Kernel
Imports Grasshopper.Plugin

Namespace Kernel.Parameters
Public Class Param_Circle
	Inherits EH_PersistentParam(Of EH_Circle)

	Sub New()
		MyBase.New(New EH_InstanceDescription("Circle", "Circle", "Represents a list of 3D Circles", "Params", "Geometry"))
	End Sub
	Protected Overrides Function InstantiateT() As EH_Circle
		Return New EH_Circle
	End Function
	''' <summary>
	''' When the caller passes an existing EH_Circle it is updated in place through Set. A new one
	''' is allocated only when value is Nothing.
	''' </summary>
	Protected Overrides Function Prompt_Singular(ByRef value As EH_Circle) As IRhinoCommand.result
		Dim circle As OnCircle = Nothing

		Select Case GetCircle(circle)
			Case IRhinoCommand.result.success
				If value Is Nothing Then
					value = New EH_Circle(circle)
				Else
					value.Set(circle)
				End If

				Return IRhinoCommand.result.success
			Case IRhinoCommand.result.nothing
				Return IRhinoCommand.result.nothing
			Case Else
				Return IRhinoCommand.result.cancel
		End Select

	End Function
	''' <summary>
	''' Loops, picking one circle per pass, until GetCircle returns nothing. Picked circles are
	''' gathered in a local list and appended to values only at the end, so a cancel leaves values
	''' unchanged. Ending with no circles picked also returns cancel.
	''' </summary>
	Protected Overrides Function Prompt_Plural(ByVal values As List(Of EH_Circle)) As IRhinoCommand.result


		Dim conduit As EH_Conduit = EH_InstanceServer.ActiveConduit
		Dim nCircles As New List(Of EH_Circle)

		Do
			Dim circle As OnCircle = Nothing
			Select Case GetCircle(circle)
				Case IRhinoCommand.result.success
					nCircles.Add(New EH_Circle(circle))

					' The active conduit may be absent. Picks then still count but get no
					' temporary preview. Regen redraws the view so each picked circle is visible
					' while the next one is chosen.
					If conduit IsNot Nothing Then
						conduit.AddTempCurve(New OnArcCurve(circle))
						RhUtil.RhinoApp.ActiveDoc.Regen()
					End If

				Case IRhinoCommand.result.nothing
					Exit Do
				Case IRhinoCommand.result.cancel
					Return IRhinoCommand.result.cancel
			End Select
		Loop

		If nCircles.Count = 0 Then Return IRhinoCommand.result.cancel

		values.AddRange(nCircles)

		Return IRhinoCommand.result.success

	End Function
	''' <summary>
	''' Fills iPickSegment in place, allocating it first if the caller passed Nothing. Every
	''' non-success result from RhinoGetCircle, cancel included, is mapped to nothing, so callers
	''' treat an aborted pick as the end of input.
	''' </summary>
	Public Shared Function GetCircle(ByRef iPickSegment As OnCircle) As IRhinoCommand.result

		Dim rc As IRhinoCommand.result
		Dim gs As New MArgsRhinoGetCircle()

		gs.SetAllowDeformable(False)

		If iPickSegment Is Nothing Then
			iPickSegment = New OnCircle
		End If

		rc = RhUtil.RhinoGetCircle(gs, iPickSegment)
		Select Case rc
			Case IRhinoCommand.result.success

				Return IRhinoCommand.result.success

			Case Else
				Return IRhinoCommand.result.nothing
		End Select

	End Function

#Region "Rendering"
	''' <summary>
	''' Cached preview bucket over m_VolatileData. Nothing means BakePreview must build a new one.
	''' </summary>
	Protected m_CircleBucket As EH_CircleBucket
	''' <summary>
	''' Dropping the bucket after the base reset forces BakePreview to build a new one from the new
	''' volatile data instead of re-adding the old one.
	''' </summary>
	Protected Friend Overrides Sub Solution_Blank()

		MyBase.Solution_Blank()

		If Not m_CircleBucket Is Nothing Then
			m_CircleBucket = Nothing
		End If

	End Sub
	''' <summary>
	''' While data exists, the bucket is built once and then reused. With no data, an existing
	''' bucket is discarded and nothing is added. Otherwise the bucket is added to the conduit on
	''' every call.
	''' </summary>
	Public Overrides Sub BakePreview(ByVal iConduit As EH_Conduit)

		If iConduit Is Nothing Then Exit Sub

		If Me.VolatileDataCount = 0 Then
			If Not m_CircleBucket Is Nothing Then
				m_CircleBucket = Nothing 'Expire
				Exit Sub
			End If
		Else
			If m_CircleBucket Is Nothing Then
				m_CircleBucket = New EH_CircleBucket(Me, m_VolatileData)
			End If
		End If

		If m_CircleBucket Is Nothing Then Exit Sub

		iConduit.AddBucket(m_CircleBucket)

	End Sub
	''' <summary>
	''' The bucket is marked Expired before this parameter lets go of it, so any other holder can
	''' see it is stale. It is removed from the conduit only when a conduit is given.
	''' </summary>
	Public Overrides Sub ClearPreviewGeometry(ByVal iConduit As EH_Conduit)
		If Not m_CircleBucket Is Nothing Then
			If Not iConduit Is Nothing Then
				iConduit.RemoveBucket(m_CircleBucket)
			End If
			m_CircleBucket.Expired = True
			m_CircleBucket = Nothing
		End If
	End Sub
#End Region

#Region "Baking"
	Public Overrides Sub BakeGeometry(ByVal iDoc As MRhinoDoc, Optional ByVal obj_att As IRhinoObjectAttributes = Nothing)

		If m_VolatileData.Count = 0 Then Exit Sub
		If obj_att Is Nothing Then
			obj_att = EH_ActiveObject.BakeGeometryDefaultAttributes
		End If

		' Negative radii are flipped on the stored circle itself, so baking changes the volatile
		' data. For example, a radius of -3 is baked, and kept, as 3.
		For Each circle As EH_Circle In m_VolatileData
			If circle Is Nothing Then Continue For
			If circle.radius = 0 Then
				'Rhinoceros does not accept zero radius def_circles
				Continue For
			ElseIf circle.radius < 0 Then
				circle.radius = Math.Abs(circle.radius)
			End If
			circle.AddToDocument(iDoc, obj_att)
		Next

	End Sub
#End Region

	Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
		Get
			Return My.Resources.Default_24x24_CircleParameter
		End Get
	End Property
	Public Overrides ReadOnly Property PreviewCapable() As Boolean
		Get
			Return True
		End Get
	End Property
	Protected Friend Overrides Function HtmlHelp_Source() As String

		Dim H As New EH_HtmlFormatter(Me)
		H.Title = "Circle parameter"
		H.Description = _
			"Represents a list of Circle primitives. Circles are stored as parametric (non-nurbs) curves internally and can thus not be " & _
			"linked to circular curve objects in the Rhino model since circles in Rhino are not guaranteed to remain circles; both linear " & _
			"transforms and morphs might turn them into ellipses or nurbs curves. " & _
			"<BR> <BR> " & vbNewLine & _
			"Circle parameters are capable of storing persistent data. You can set the persistent records through the parameter menu."
		H.ContactURI = "support@contact.example"

		H.AddRemark("Circles always have a domain from zero to two times pi (0.0 ~ 2.0*Pi).")
		H.AddRemark( _
			"Circles can instantiate themselves from other parametric circles and from circular curves. " & _
			"Although Circle parameters do not accept Rhino object references, they are able to recognize circular nurbs curves when " & _
			"they are offered as input. This means you can sometimes feed circles through components that accept and output curve " & _
			"geometry and still end up with valid circles on the other end." _
			)
		H.AddRemark("If confronted with uncastable data, the parameter will contain an error message for each failed conversion")

		Return H.HtmlFormat

	End Function

#Region "Component identity"

	Public Overrides ReadOnly Property ComponentGuid() As System.Guid
		Get
			Return New Guid("{D1028C72-FF86-4057-9EB0-36C687A4D98C}")
		End Get
	End Property

#End Region

End Class
End Namespace
