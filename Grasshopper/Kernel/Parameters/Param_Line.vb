' Defines a parameter that holds line segments, with interactive picking in Rhino, conduit
' preview, baking, and a helper that trims an infinite line to a bounding box. Picking goes
' through the shared GetLine. It asks for a start point, then uses the nested MRhinoGetLineEnd to
' draw a rubber-band segment from that start to the cursor while the end is chosen. Preview caches
' one EH_LineBucket over m_VolatileData, which Solution_Blank and ClearPreviewGeometry drop so
' BakePreview rebuilds it. Baking skips null and zero-length lines.
Imports System
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports Grasshopper.Display
Imports Grasshopper.GUI.HTML
Imports Grasshopper.Kernel
Imports Grasshopper.Plugin

Namespace Kernel.Parameters
Public Class Param_Line
	Inherits EH_PersistentParam(Of EH_Line)

	Sub New()
		MyBase.New(New EH_InstanceDescription("Line", "Line", "Represents a list of 3D Lines", "Params", "Geometry"))
	End Sub
	Protected Overrides Function InstantiateT() As EH_Line
		Return New EH_Line
	End Function
	Protected Overrides Function Prompt_Singular(ByRef value As EH_Line) As IRhinoCommand.result
		' A fresh EH_Line is passed so GetLine has a target to write into. value is replaced only
		' on success.
		Dim nLine As New EH_Line

		Select Case GetLine("Start of line segment", "End of line segment", nLine)
			Case IRhinoCommand.result.success
				value = nLine
				Return IRhinoCommand.result.success
			Case IRhinoCommand.result.nothing
				Return IRhinoCommand.result.nothing
			Case Else
				Return IRhinoCommand.result.cancel
		End Select

	End Function
	Protected Overrides Function Prompt_Plural(ByVal values As List(Of EH_Line)) As IRhinoCommand.result
		' The active conduit is used below without a null check, hence the assertion. Lines are
		' collected locally until the user ends input. values is appended only then, and a cancel,
		' or ending with zero lines, returns cancel without touching it.
		ASSERT_Util.ASSERT(Not EH_InstanceServer.ActiveConduit Is Nothing, "Pipeline is not instantiated")

		Dim nLines As New List(Of EH_Line)

		Do
			Dim sPrompt1, sPrompt2 As String
			Dim nPickLine As New EH_Line
			' Prompts number the next segment from the count so far. After two lines, for example,
			' the prompts ask for segment #3.
			Select Case nLines.Count
				Case 0
					sPrompt1 = "Start of first line segment"
					sPrompt2 = "End of first line segment"
				Case Else
					sPrompt1 = String.Format("Start of line segment #{0} or press Enter to complete", nLines.Count + 1)
					sPrompt2 = String.Format("End of line segment #{0} or press Enter to complete", nLines.Count + 1)
			End Select

			Select Case GetLine(sPrompt1, sPrompt2, nPickLine)
				Case IRhinoCommand.result.success
					nLines.Add(nPickLine)

					' Each accepted segment and both its end points are drawn as temporary conduit
					' geometry, and Regen shows them before the next pick.
					EH_InstanceServer.ActiveConduit.AddTempLine(nPickLine)
					EH_InstanceServer.ActiveConduit.AddTempPoint(nPickLine.from)
					EH_InstanceServer.ActiveConduit.AddTempPoint(nPickLine.to)
					RhUtil.RhinoApp.ActiveDoc.Regen()

				Case IRhinoCommand.result.nothing
					Exit Do
				Case IRhinoCommand.result.cancel
					Return IRhinoCommand.result.cancel
			End Select
		Loop

		If nLines.Count = 0 Then Return IRhinoCommand.result.cancel

		values.AddRange(nLines)
		Return IRhinoCommand.result.success

	End Function
	''' <summary>
	''' Two-step pick: a start point, then an end point chosen relative to it. A nothing result at
	''' either step is returned as nothing, which is how Prompt_Plural stops looping. iPickSegment
	''' is written only when it is non-null, so passing Nothing still yields a result code but no
	''' line.
	''' </summary>
	Public Shared Function GetLine(<[Optional](), DefaultParameterValue("Start of line segment")> ByVal iPromptStart As String, <[Optional](), DefaultParameterValue("End of line segment")> ByVal iPromptEnd As String, <[Optional](), DefaultParameterValue(Nothing)> ByRef iPickSegment As EH_Line) As IRhinoCommand.result


		Dim get_seg As MRhinoGetLineEnd
		Dim get_pt As New MRhinoGetPoint


		'Prompt start point
		get_pt.SetCommandPrompt(iPromptStart)
		' Lets the user press Enter without a point, which is reported as nothing and ends input.
		get_pt.AcceptNothing(True)
		Select Case get_pt.GetPoint
			Case IRhinoGet.result.point

			Case IRhinoGet.result.nothing
				Return IRhinoCommand.result.nothing
			Case Else
				Return IRhinoCommand.result.cancel
		End Select

		' The start point becomes the end getter's base point, so the preview line is anchored
		' there.
		get_seg = New MRhinoGetLineEnd(iPromptEnd, get_pt.Point)

		Select Case get_seg.GetPoint
			Case IRhinoGet.result.point

				If Not iPickSegment Is Nothing Then
					' New On3dPoint objects are constructed from both picked points and stored in
					' the segment.
					iPickSegment.from = New On3dPoint(get_pt.Point)
					iPickSegment.to = New On3dPoint(get_seg.Point)
				End If

				Return IRhinoCommand.result.success
			Case IRhinoGet.result.nothing
				Return IRhinoCommand.result.nothing
			Case Else
				Return IRhinoCommand.result.cancel
		End Select

	End Function

#Region "Rendering"
	''' <summary>
	''' Cached preview bucket over m_VolatileData. Nothing means BakePreview must build a new one.
	''' </summary>
	Private m_LineBucket As EH_LineBucket
	Protected Friend Overrides Sub Solution_Blank()

		MyBase.Solution_Blank()

		If Not m_LineBucket Is Nothing Then
			m_LineBucket = Nothing
		End If

	End Sub
	''' <summary>
	''' While data exists, the bucket is built once and reused. With no data, an existing bucket is
	''' dropped and nothing is added. Otherwise the bucket is added to the conduit on every call.
	''' </summary>
	Public Overrides Sub BakePreview(ByVal iConduit As EH_Conduit)

		If iConduit Is Nothing Then Exit Sub

		If Me.VolatileDataCount = 0 Then
			If Not m_LineBucket Is Nothing Then
				m_LineBucket = Nothing 'Expire
				Exit Sub
			End If
		Else
			If m_LineBucket Is Nothing Then
				m_LineBucket = New EH_LineBucket(Me, m_VolatileData)
			End If
		End If

		If m_LineBucket Is Nothing Then Exit Sub

		iConduit.AddBucket(m_LineBucket)

	End Sub
	''' <summary>
	''' The bucket is removed from the conduit only when one is given, but it is always marked
	''' Expired before the reference is released.
	''' </summary>
	Public Overrides Sub ClearPreviewGeometry(ByVal iConduit As EH_Conduit)
		If Not m_LineBucket Is Nothing Then
			If Not iConduit Is Nothing Then
				iConduit.RemoveBucket(m_LineBucket)
			End If
			m_LineBucket.Expired = True
			m_LineBucket = Nothing
		End If
	End Sub
#End Region

#Region "Baking"
	Public Overrides Sub BakeGeometry(ByVal iDoc As MRhinoDoc, Optional ByVal obj_att As IRhinoObjectAttributes = Nothing)

		If m_VolatileData.Count = 0 Then Exit Sub
		If obj_att Is Nothing Then
			obj_att = EH_ActiveObject.BakeGeometryDefaultAttributes
		End If

		For Each line As EH_Line In m_VolatileData
			If line Is Nothing Then Continue For
			' Zero-length segments are skipped rather than added to the document.
			If line.Length = 0 Then
				Continue For
			End If
			line.AddToDocument(iDoc, obj_att)
		Next

	End Sub
#End Region

#Region "Accessors"
	Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
		Get
			Return My.Resources.Default_24x24_LineParameter
		End Get
	End Property
	Public Overrides ReadOnly Property PreviewCapable() As Boolean
		Get
			Return True
		End Get
	End Property
	Public Overrides ReadOnly Property TypeName() As String
		Get
			Return "Line"
		End Get
	End Property
#End Region

	Protected Friend Overrides Function HtmlHelp_Source() As String

		Dim H As New EH_HtmlFormatter(Me)
		H.Title = "Line parameter"
		H.Description = _
			"Represents a list of Line primitives. Lines are stored as parametric (non-nurbs) curves internally and can thus not be " & _
			"linked to linear curve objects in the Rhino model since lines in Rhino are not guaranteed to remain lines. " & _
			"<BR> <BR>" & vbNewLine & _
			"Line parameters are capable of storing persistent data. You can set the persistent records through the parameter menu."
		H.ContactURI = "support@contact.example"

		H.AddRemark("Lines always have a domain from zero to one (0.0 ~ 1.0).")
		H.AddRemark( _
			"Note that lines are treated as finite segments by some components and as " & _
			"infinite rays by others. Read the help topics of these components when " & _
			"in doubt." _
			)
		H.AddRemark( _
			"Lines can instantiate themselves from other parametric lines and from linear curves. " & _
			"Although Line parameters do not accept Rhino object references, " & _
			"they are able to recognize linear nurbs curves when " & _
			"they are offered as input. This means you can sometimes feed lines through " & _
			"components that accept and output curve geometry and still end up with valid lines on " & _
			"the other end." _
			)
		H.AddRemark("If confronted with uncastable data, the parameter will contain an error message for each failed conversion")

		Return H.HtmlFormat

	End Function

#Region "Component identity"

	Public Overrides ReadOnly Property ComponentGuid() As System.Guid
		Get
			Return New Guid("{8529DBDF-9B6F-42e9-8E1F-C7A2BDE56A70}")
		End Get
	End Property

#End Region

	''' <summary>
	''' Point getter that draws a rubber-band line from the base point set in the constructor to the
	''' cursor.
	''' </summary>
	Public Class MRhinoGetLineEnd
		Inherits MRhinoGetPoint

		Protected m_Start As IOn3dPoint
		Protected m_Line As OnLine

		Public Sub New(ByVal iPrompt As String, ByVal iLineStart As IOn3dPoint)
			Me.SetCommandPrompt(iPrompt)
			Me.SetBasePoint(iLineStart)
		End Sub
		Public Overrides Sub OnMouseMove(ByVal vp As MRhinoViewport, ByVal nFlags As UInt32, ByVal point As IOn3dPoint, ByVal view_wnd_point As System.Drawing.Point)
			MyBase.OnMouseMove(vp, nFlags, point, view_wnd_point)
			' Records the segment from the base point to the current cursor position so that
			' DynamicDraw can draw it.
			m_Line = New OnLine(Me.BasePoint, point)
		End Sub
		Public Overrides Sub DynamicDraw(ByVal hdc As IntPtr, ByVal viewport As MRhinoViewport, ByVal pt As IOn3dPoint)
			viewport.DrawPoint(Me.BasePoint)
			viewport.DrawActivePoint(pt)
			' m_Line stays Nothing until the first mouse move, so only the two points are drawn
			' before then.
			If Not m_Line Is Nothing Then
				viewport.DisplayPipeline.DrawLine(m_Line.from, m_Line.to, EH_Conduit.PreviewWireColour, 2)
			End If
		End Sub
		Public ReadOnly Property Line() As OnLine
			Get
				Return m_Line
			End Get
		End Property
	End Class

	''' <summary>
	''' Returns the part of P's infinite line that spans box B. Each of the eight corners is
	''' projected to a line parameter, and the smallest and largest parameters become the ends. For
	''' P from (0,0,0) to (1,0,0) and a box from (2,-1,-1) to (5,1,1), the parameters range from 2
	''' to 5, giving (2,0,0) to (5,0,0). An invalid line or box gives Nothing.
	''' </summary>
	Public Shared Function LineThroughBox(ByVal P As IOnLine, ByVal B As IOnBoundingBox) As OnLine

		If Not P.IsValid Then Return Nothing
		If Not B.IsValid Then Return Nothing

		Dim output As OnLine
		Dim quarks(7) As Double
		P.ClosestPointTo(B.Corner(0, 0, 0), quarks(0))
		P.ClosestPointTo(B.Corner(1, 0, 0), quarks(1))
		P.ClosestPointTo(B.Corner(1, 1, 0), quarks(2))
		P.ClosestPointTo(B.Corner(0, 1, 0), quarks(3))
		P.ClosestPointTo(B.Corner(0, 0, 1), quarks(4))
		P.ClosestPointTo(B.Corner(1, 0, 1), quarks(5))
		P.ClosestPointTo(B.Corner(1, 1, 1), quarks(6))
		P.ClosestPointTo(B.Corner(0, 1, 1), quarks(7))

		' Starts from an inverted interval so the first corner sets both bounds.
		Dim domain() As Double = New Double() {Double.MaxValue, Double.MinValue}
		For i As Integer = 0 To 7
			domain(0) = Math.Min(domain(0), quarks(i))
			domain(1) = Math.Max(domain(1), quarks(i))
		Next

		output = New OnLine(P.PointAt(domain(0)), P.PointAt(domain(1)))

		Return output
	End Function

End Class
End Namespace
