' Defines a parameter for generic geometry (points, curves, surfaces, meshes and polysurfaces)
' that can be referenced from Rhino objects, previewed and saved. Both prompt paths call
' PromptWrapper, which runs one object selection and converts each pick through EH_DataConverter.
' Preview copies the volatile data into a generic bucket. On save, every persistent item is
' wrapped in EH_GeometricGooWrapper for the base serializer and unwrapped afterwards. On load, the
' items are cast to that wrapper and replaced by their inner goo, so after either call
' m_PersistentData holds unwrapped geometry.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports Grasshopper.Display
Imports Grasshopper.GUI.HTML
Imports Grasshopper.Kernel
Imports Grasshopper.Plugin

Namespace Kernel.Parameters
Public Class Param_Geometry
	Inherits EH_PersistentGeometryParam(Of IEH_GeometricGoo)

	Sub New()
		MyBase.New(New EH_InstanceDescription("Geometry", "Geo", "Represents a list of 3D Geometry", "Params", "Geometry"))
	End Sub

#Region "Sources"
	''' <summary>
	''' Runs one selection of between 1 and maxCount objects and appends each converted pick to
	''' nList. Picks the converter cannot turn into geometry are skipped. If none survive, the
	''' result is cancel rather than nothing.
	''' </summary>
	Protected Function PromptWrapper(ByVal iPrompt As String, ByVal maxCount As Integer, ByVal nList As List(Of IEH_GeometricGoo)) As IRhinoCommand.result

		Dim gs As New MRhinoGetObject

		gs.SetCommandPrompt(iPrompt)
		gs.SetGeometryFilter(IRhinoGetObject.GEOMETRY_TYPE_FILTER.point_object Or _
			IRhinoGetObject.GEOMETRY_TYPE_FILTER.curve_object Or _
			IRhinoGetObject.GEOMETRY_TYPE_FILTER.surface_object Or _
			IRhinoGetObject.GEOMETRY_TYPE_FILTER.mesh_object Or _
			IRhinoGetObject.GEOMETRY_TYPE_FILTER.polysrf_object)

		' Rhino treats a maximum count of 0 as no upper limit, which Prompt_Plural uses to allow
		' any number of picks.
		Select Case gs.GetObjects(1, maxCount)
			Case IRhinoGet.result.object
				For i As Integer = 0 To gs.ObjectCount - 1
					Dim geo As IEH_GeometricGoo = EH_DataConverter.ObjRefToGeometry(gs.Object(i))
					If geo Is Nothing Then Continue For
					nList.Add(geo)
				Next

				If nList.Count = 0 Then Return IRhinoCommand.result.cancel
				Return IRhinoCommand.result.success

			Case IRhinoGet.result.nothing
				Return IRhinoCommand.result.nothing
			Case Else
				Return IRhinoCommand.result.cancel
		End Select

	End Function
	Protected Overrides Function Prompt_Singular(ByRef value As IEH_GeometricGoo) As IRhinoCommand.result

		Dim nGeom As New List(Of IEH_GeometricGoo)
		Select Case PromptWrapper("Object to reference", 1, nGeom)
			Case IRhinoCommand.result.success
				' On success PromptWrapper has added at least one item, so index 0 exists.
				value = nGeom(0)
				Return IRhinoCommand.result.success
			Case IRhinoCommand.result.nothing
				Return IRhinoCommand.result.nothing
			Case Else
				Return IRhinoCommand.result.cancel
		End Select

	End Function
	Protected Overrides Function Prompt_Plural(ByVal value As List(Of IEH_GeometricGoo)) As IRhinoCommand.result

		Dim nGeom As New List(Of IEH_GeometricGoo)
		' A maximum of 0 lets the user select any number of objects. The picks are appended to
		' value only on success.
		Select Case PromptWrapper("Objects to reference", 0, nGeom)
			Case IRhinoCommand.result.success
				value.AddRange(nGeom)
				Return IRhinoCommand.result.success
			Case IRhinoCommand.result.nothing
				Return IRhinoCommand.result.nothing
			Case Else
				Return IRhinoCommand.result.cancel
		End Select

	End Function
#End Region

#Region "Preview"
	''' <summary>
	''' A new List(Of IEH_Goo) is built because a List(Of IEH_GeometricGoo) cannot be passed where a
	''' list of the base interface is expected.
	''' </summary>
	Protected Overrides Function CreatePreviewBucket() As IEH_ConduitBucket

		Dim nData As New List(Of IEH_Goo)
		For Each geo As IEH_GeometricGoo In m_VolatileData
			nData.Add(geo)
		Next

		Return New EH_GenericBucket(Me, nData)

	End Function
#End Region

	Protected Overrides Function InstantiateT() As IEH_GeometricGoo
		' New items start as EH_GeometricGooWrapper, the same type the save path wraps items in
		' and the load path casts to.
		Return New EH_GeometricGooWrapper
	End Function
	Public Overrides ReadOnly Property PreviewCapable() As Boolean
		Get
			Return True
		End Get
	End Property

	Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
		Get
			Return My.Resources.Default_24x24_GeometryParameter
		End Get
	End Property
	Public Overrides ReadOnly Property TypeName() As String
		Get
			Return "Geometry"
		End Get
	End Property
	Protected Friend Overrides Function HtmlHelp_Source() As String

		Dim H As New EH_HtmlFormatter(Me)
		H.Title = "Geometry parameter"
		H.Description = _
			"Represents a list of 3D Geometry. Since new types of geometry are continually added, the preview and conversion algorithms " & _
			"of this parameter may be incomplete as it fails to recognize some data types that could -in a perfect world- " & _
			"have been treated like regular geometry."
		H.ContactURI = "support@contact.example"

		H.AddRemark("Note that Vector constructs are currently " & _
			"converted into Points when fed into a Geometry parameter. This typically gives no problems since both Vectors and Points can " & _
			"instantiate themselves from one another, but Transform matrices act differently on these two types. As a result, it is " & _
			"currently not possible to transform vectors natively." _
			)
		H.AddRemark("If confronted with uncastable data, the parameter will contain an error message for each failed conversion")
		Return H.HtmlFormat

	End Function

#Region "Component identity"

	Public Overrides ReadOnly Property ComponentGuid() As System.Guid
		Get
			Return New Guid("{AC2BC2CB-70FB-4dd5-9C78-7E1EA97FE278}")
		End Get
	End Property

#End Region

#Region "Data IO - WRM"
	''' <summary>
	''' Wrapping is done in place on m_PersistentData and reversed after the base write, whatever
	''' that write returns. The unwrap loop casts every item to EH_GeometricGooWrapper, so it
	''' depends on the first loop having wrapped them all. Items that were already wrappers before
	''' the call also come out unwrapped.
	''' </summary>
	Public Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean

		'Make sure all data is wrapped
		For i As Integer = 0 To m_PersistentData.Count - 1
			Dim geo As IEH_GeometricGoo = m_PersistentData(i)
			If TypeOf geo Is EH_GeometricGooWrapper Then Continue For
			Dim wrapper As New EH_GeometricGooWrapper(geo)
			m_PersistentData(i) = wrapper
		Next

		Dim rc As Boolean = MyBase.Write_WRM(iWriter)

		'Unwrap
		For i As Integer = 0 To m_PersistentData.Count - 1
			Dim geoWrapper As EH_GeometricGooWrapper = m_PersistentData(i)
			m_PersistentData(i) = geoWrapper.InternalGoo
		Next

		Return rc
	End Function
	''' <summary>
	''' Each item left by the base reader is cast to EH_GeometricGooWrapper and replaced by its
	''' InternalGoo, so persistent data holds the inner geometry after loading.
	''' </summary>
	Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean

		Dim rc As Boolean = MyBase.Read_WRM(iReader)

		For i As Integer = 0 To m_PersistentData.Count - 1
			Dim geoWrapper As EH_GeometricGooWrapper = m_PersistentData(i)
			m_PersistentData(i) = geoWrapper.InternalGoo
		Next

		Return rc
	End Function

	''' <summary>
	''' Same wrap, write, unwrap sequence as Write_WRM, for the GH_IO archive format. It must stay
	''' in step with Read so that what is written as wrappers is read back as wrappers.
	''' </summary>
	Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
		' Make sure all data is wrapped

		For i As Integer = 0 To m_PersistentData.Count - 1
			Dim geo As IEH_GeometricGoo = m_PersistentData(i)
			If TypeOf geo Is EH_GeometricGooWrapper Then Continue For
			Dim wrapper As New EH_GeometricGooWrapper(geo)
			m_PersistentData(i) = wrapper
		Next

		Dim rc As Boolean = MyBase.Write(writer)

		'Unwrap
		For i As Integer = 0 To m_PersistentData.Count - 1
			Dim geoWrapper As EH_GeometricGooWrapper = m_PersistentData(i)
			m_PersistentData(i) = geoWrapper.InternalGoo
		Next

		Return rc
	End Function
	Public Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
		' Mirrors Read_WRM for the GH_IO format: the base read runs first, then every item is
		' unwrapped.
		Dim rc As Boolean = MyBase.Read(reader)

		For i As Integer = 0 To m_PersistentData.Count - 1
			Dim geoWrapper As EH_GeometricGooWrapper = m_PersistentData(i)
			m_PersistentData(i) = geoWrapper.InternalGoo
		Next

		Return rc
	End Function
#End Region

	''' <summary>
	''' Goo proxy for geometry whose IsParsable reports False.
	''' </summary>
	Public Class EH_GeometryProxy
		Inherits EH_GooProxy(Of IEH_GeometricGoo)

		Sub New(ByVal nValue As IEH_GeometricGoo)
			MyBase.New(nValue)
		End Sub
		Public Overrides ReadOnly Property IsParsable() As Boolean
			Get
				Return False
			End Get
		End Property
	End Class

End Class
End Namespace
