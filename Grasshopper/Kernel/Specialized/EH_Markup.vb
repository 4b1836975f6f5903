' Holds a freehand sketch as a list of polylines and lets the user edit it from the canvas context
' menu: restyle it, simplify it, export it to Rhino and import it back. Each change to the stroke
' list sets the cached bounding box to Nothing, so it is recomputed from the strokes on its next
' read. The reduction manager takes a snapshot of the strokes each time the menu is built. Track
' bar moves then replace the live stroke list with cached simplified versions of that snapshot.
' Strokes are persisted in two archive formats, and only the GH format keeps x and y alone.
Imports System.Windows.Forms

Imports GH_IO.Serialization
Imports GH_IO.Types

Imports RMA.OpenNURBS
Imports RMA.Rhino

Imports Grasshopper.Archive
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Colours
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.GUI.HTML
Imports Grasshopper.Kernel
Imports Grasshopper.Plugin

Namespace Kernel.Specialized
    ''' <summary>
    ''' Sketch object whose geometry is a set of planar polylines in canvas space; its display
    ''' settings (colour and other style values) live on its EH_MarkupAttributes.
    ''' </summary>
    Public Class EH_Markup
        Inherits EH_DefinitionObject

#Region " Members "
        ''' <summary>
        ''' The live strokes. The track bar and Escape handlers replace this reference outright with
        ''' lists owned by the reduction manager, so code should not hold on to an older reference.
        ''' </summary>
        Protected m_Marks As List(Of OnPolyline)
        ''' <summary>
        ''' Lazily built union of all stroke boxes; Nothing means it is stale or that there are no
        ''' strokes.
        ''' </summary>
        Protected m_Box As OnBoundingBox

        ''' <summary>
        ''' Rebuilt every time the context menu is built, so its slot 0 is the stroke list as it was
        ''' when the menu opened.
        ''' </summary>
        Private m_ReductionManager As EH_PolylineReductionSetManager

#End Region

#Region " Default creators "
        ''' <summary>
        ''' Starts with no strokes, so Boundingbox returns Nothing until a mark is added or loaded.
        ''' </summary>
        Public Sub New()
            MyBase.New(New EH_InstanceDescription("Sketch", "Sketch", "A series of doodles", "Params", "Special"))
            m_Marks = New List(Of OnPolyline)
        End Sub

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{2844FEC5-142D-4381-BD5D-4CBCEF6D6FED}")
            End Get
        End Property

        ''' <summary>
        ''' Must run only once per object; the assert guards against replacing attributes that
        ''' already exist.
        ''' </summary>
        Public Overrides Function CreateStandAloneAttributes() As Boolean
            ASSERT(m_Attributes Is Nothing, "Attributes already exist")

            m_Attributes = New EH_MarkupAttributes(Me)
        End Function

#End Region

#Region " Properties "
        Public ReadOnly Property Marks() As List(Of OnPolyline)
            Get
                Marks = m_Marks
            End Get
        End Property

        ''' <summary>
        ''' Any change to the stroke list clears m_Box so the next Boundingbox read rebuilds it.
        ''' </summary>
        Public Sub AddMark(ByVal Mark As OnPolyline)
            m_Marks.Add(Mark)
            m_Box = Nothing
        End Sub

        Public Sub ClearMarks()
            m_Marks.Clear()
            m_Box = Nothing
        End Sub

        ''' <summary>
        ''' Transforms the stored polylines in place, then drops the cached box, since it no longer
        ''' matches the geometry.
        ''' </summary>
        Public Sub Transform(ByVal xForm As OnXform)
            Dim Mark As OnPolyline

            For Each Mark In m_Marks
                Mark.Transform(xForm)
            Next

            m_Box = Nothing
        End Sub

        ''' <summary>
        ''' Starts with the first stroke's box and unions in the rest, then caches the result until
        ''' the next change. With no strokes it returns Nothing, and callers must allow for that.
        ''' </summary>
        Public ReadOnly Property Boundingbox() As OnBoundingBox
            Get
                If Not m_Box Is Nothing Then Return m_Box
                If m_Marks.Count = 0 Then Return Nothing

                Dim i As Integer

                m_Box = m_Marks.Item(0).BoundingBox
                For i = 1 To m_Marks.Count - 1
                    m_Box.Union(m_Marks.Item(i).BoundingBox)
                Next

                Return m_Box
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Icon_24x24 = My.Resources.Default_24x24_MarkupObject
            End Get
        End Property

        Public Overrides ReadOnly Property ExposeInUI() As Boolean
            Get
                ExposeInUI = False
            End Get
        End Property

        ''' <summary>
        ''' Marks the display as expired before asking the attributes to refresh their own data;
        ''' callers that change geometry follow this with PerformLayout and a canvas regen.
        ''' </summary>
        Public Sub UpdateAttributeData()
            Attributes.OnDisplayExpired()
            CType(Attributes, EH_MarkupAttributes).UpdateUIData()
        End Sub
#End Region

#Region " Methods "

#End Region

#Region " UI Events "
        ''' <summary>
        ''' A left double click opens the same attribute dialog as the menu item; other buttons fall
        ''' through so the canvas handles them.
        ''' </summary>
        Public Overrides Function RespondToMouseDoubleClick(ByVal sender As EH_Canvas, ByVal e As Grasshopper.GUI.EH_CanvasMouseEvent) As GUI.Canvas.EH_ObjectResponse
            Select Case e.Button
                Case MouseButtons.Left
                    Menu_AttributesClicked(Nothing, Nothing)
                    Return EH_ObjectResponse.HandledButNoCaptureRequired

                Case Else
                    Return EH_ObjectResponse.Ignore

            End Select
        End Function

#End Region

#Region " Help "
        ''' <summary>
        ''' Builds the HTML help page from a fixed description plus a remark explaining the round
        ''' trip through Rhino.
        ''' </summary>
        Protected Friend Overrides Function HtmlHelp_Source() As String
            Dim H As New EH_HtmlFormatter(Me, "Sketch Object", _
                            "A sketch object is a collection of freehand strokes on the Canvas. " & _
                            "You can only make a new Sketch object through the Main window menu or the Canvas toolbar. All the strokes in one Sketch object share their display properties " & _
                            "(line width, colour and pattern). <BR> <BR> " & vbCrLf & _
                            "You can change these properties while you draw the sketch, or you can modify Sketch attributes after the fact through the menu or by double " & _
                            "clicking a sketch object.")

            H.ContactURI = "support@sketch.example"

            H.AddRemark("Sketch objects can translate themselves to and from Rhino curves. This allows you to use Rhino commands to draw sketch objects: <BR>" & vbCrLf & _
                        "1. make a new sketch in Grasshopper. <BR>" & vbCrLf & _
                        "2. send the sketch curves to Rhino. This gives you an indication of size and position. <BR>" & vbCrLf & _
                        "3. make some curves in Rhino and place them in the same general area as the sketch curves. <BR>" & vbCrLf & _
                        "4. load the Rhino curves. The curves in the Sketch object will be replaced. <BR>" _
                        , EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)

            Return H.HtmlFormat
        End Function

#End Region

#Region " Context Menu "

        ''' <summary>
        ''' Runs each time the context menu opens. It rebuilds the reduction manager from the
        ''' current strokes, so a simplification accepted earlier becomes the new baseline. For
        ''' example, after simplifying to level 5 and reopening the menu, Escape returns to that
        ''' level 5 result, not to the earlier strokes.
        ''' </summary>
        Public Overrides Function AppendToInstanceMenu(ByVal iMenu As System.Windows.Forms.ToolStripDropDown) As Boolean
            Dim Picker As EH_ColourPicker
            Dim ItemList As ToolStripMenuItem
            Dim ItemBiggi As ToolStripMenuItem
            Dim KnobBox As TrackBar

            'Add the attributes thingie
            Menu_AppendGenericMenuItem(iMenu, "Attributes", AddressOf Me.Menu_AttributesClicked, My.Resources.Colour_Black, Nothing, True, False)
            Menu_AppendSeparator(iMenu)

            'Add the Rhino thingies
            Menu_AppendGenericMenuItem(iMenu, "Send to Rhino", AddressOf Menu_SendToRhinoClicked, Nothing, Nothing, True, False)
            Menu_AppendGenericMenuItem(iMenu, "Load from Rhino", AddressOf Menu_LoadFromRhinoClicked, Nothing, Nothing, True, False)
            Menu_AppendSeparator(iMenu)

            'Add me some simplification
            ItemBiggi = Menu_AppendGenericMenuItem(iMenu, "Simplify", Nothing, Nothing, Nothing, True, False)
            ' The old manager is released before a new one is built, so cached reduction sets
            ' never outlive a menu session.
            If Not m_ReductionManager Is Nothing Then
                m_ReductionManager.Dispose()
                m_ReductionManager = Nothing
            End If
            m_ReductionManager = New EH_PolylineReductionSetManager(m_Marks, 2.0420352248333655)

            ' Range 0 to 20 maps directly to a reduction index. Value 0 asks for slot 0, the
            ' unreduced strokes, so the slider opens on the current sketch.
            KnobBox = New TrackBar
            KnobBox.SetRange(0, 20)
            KnobBox.Value = 0
            KnobBox.BackColor = System.Drawing.SystemColors.Window
            AddHandler KnobBox.ValueChanged, AddressOf Me.TrackBack_ValueChanged
            Menu_AppendGenericCustomItem(ItemBiggi.DropDown, KnobBox, AddressOf Me.TrackBar_KeyDown, True, 200, True)

            'Add me a colour please
            ItemList = Menu_AppendGenericMenuItem(iMenu, "Colour", Nothing, Nothing, Nothing, True, False)
            Picker = New EH_ColourPicker
            Picker.ChannelSliders = True
            ' Seeds the picker with the current colour; each change is written back live by
            ' ColourPicker_ColourChanged.
            Picker.SetColour(CType(Attributes, EH_MarkupAttributes).Colour, True)
            Picker.BackColor = System.Drawing.SystemColors.Window
            Picker.FieldOffsetX = 10
            Picker.FieldOffsetY = 10
            Picker.FieldSize = 100
            Picker.Size = Picker.DesiredSize
            AddHandler Picker.ColourChanged, AddressOf Me.ColourPicker_ColourChanged
            Menu_AppendGenericCustomItem(ItemList.DropDown, Picker, Nothing, True, 300, True)

            Menu_AppendSeparator(iMenu)
            Menu_AppendObjectHelp(iMenu)
            Return True
        End Function

        ''' <summary>
        ''' Dialog edits are previewed live through Menu_AttributesChanged. Anything other than OK
        ''' restores a snapshot by loading it into the dialog and writing it back out.
        ''' </summary>
        Private Sub Menu_AttributesClicked(ByVal sender As Object, ByVal e As EventArgs)
            Dim Dialog As New EH_MarkupAttributesDialog
            Dim SavedAttributes As EH_MarkupAttributes
            Dim Result As Windows.Forms.DialogResult

            Dialog.ReadAttributes(Attributes)

            AddHandler Dialog.AttributesChanged, AddressOf Menu_AttributesChanged
            AddHandler Dialog.AttributesAccepted, AddressOf Menu_AttributesAccepted
            AddHandler Dialog.AttributesDenied, AddressOf Menu_AttributesDenied

            ' The snapshot must be taken before ShowDialog, because the live preview overwrites
            ' Attributes while the dialog is open.
            SavedAttributes = CType(Attributes.Duplicate, EH_MarkupAttributes)

            Call EH_FormPlacementUtil.CenterFormOnCursor(Dialog, True)
            Result = Dialog.ShowDialog
            If Result <> DialogResult.OK Then
                Dialog.ReadAttributes(SavedAttributes) : Dialog.WriteAttributes(Attributes)
                EH_InstanceServer.RegenCanvas()
            End If
            Dialog.Dispose()
        End Sub

        ''' <summary>
        ''' Writes the dialog values straight into the object's attributes and redraws, which gives
        ''' the live preview.
        ''' </summary>
        Private Sub Menu_AttributesChanged(ByVal sender As EH_MarkupAttributesDialog)
            sender.WriteAttributes(Attributes)
            EH_InstanceServer.RegenCanvas()
        End Sub

        ''' <summary>
        ''' Both outcome handlers detach themselves and each other, so a dialog instance fires at
        ''' most one of them.
        ''' </summary>
        Private Sub Menu_AttributesAccepted(ByVal sender As EH_MarkupAttributesDialog)
            RemoveHandler sender.AttributesDenied, AddressOf Menu_AttributesDenied
            RemoveHandler sender.AttributesAccepted, AddressOf Menu_AttributesAccepted
        End Sub

        Private Sub Menu_AttributesDenied(ByVal sender As EH_MarkupAttributesDialog)
            RemoveHandler sender.AttributesDenied, AddressOf Menu_AttributesDenied
            RemoveHandler sender.AttributesAccepted, AddressOf Menu_AttributesAccepted
        End Sub

        ''' <summary>
        ''' Copies every stroke into the active Rhino document on the current layer, leaving the
        ''' stored strokes untouched. Canvas y grows downward, so each copy is mirrored in y and
        ''' then scaled by 0.1. For example, canvas point (50, 20) becomes (50, -20) and then (5,
        ''' -2).
        ''' </summary>
        Private Sub Menu_SendToRhinoClicked(ByVal sender As Object, ByVal e As EventArgs)
            Dim Rhino As MRhinoDoc
            Dim Mark As OnPolyline
            Dim TempMark As OnPolyline
            Dim xForm As OnXform
            Dim xForm2 As OnXform
            Dim Att As MRhinoObjectAttributes

            'Get the Rhino doc please
            Rhino = RhUtil.RhinoApp().ActiveDoc()

            'Make the transformations
            xForm = New OnXform
            ' Mirror plane through the origin with normal along y, which negates the y coordinate.
            xForm.Mirror(New On3dPoint(0, 0, 0), New On3dVector(0, 1, 0))
            xForm2 = New OnXform
            xForm2.Scale(OnPlane.World_xy, 0.1, 0.1, 1)

            'Getty me some Rhino thingies
            Att = New MRhinoObjectAttributes
            ' The attributes are reset to defaults before the layer index is set, so only the
            ' layer differs from the defaults.
            Att.Default()
            Att.m_layer_index = Rhino.m_layer_table.CurrentLayerIndex

            ' Each stroke is duplicated first, so the transforms apply only to the copy sent to
            ' Rhino.
            For Each Mark In m_Marks
                TempMark = New OnPolyline(Mark)
                TempMark.Transform(xForm)
                TempMark.Transform(xForm2)
                Rhino.AddCurveObject(TempMark, Att)
            Next
            Call Rhino.Regen()
        End Sub

        ''' <summary>
        ''' Inverse of Send to Rhino. It picks curves or edges, scales by 10 with z set to 0,
        ''' mirrors in y and replaces every stroke. For example, Rhino point (5, -2, 3) becomes (50,
        ''' -20, 0) and then canvas (50, 20). Picking nothing leaves the sketch as it was.
        ''' </summary>
        Private Sub Menu_LoadFromRhinoClicked(ByVal sender As Object, ByVal e As EventArgs)
            Dim GetCurve As MRhinoGetObject
            Dim RhinoCurves As List(Of OnCurve)
            Dim iCur As Integer, res As IRhinoGet.result
            Dim xForm As OnXform
            Dim xForm2 As OnXform
            Dim Curve As OnCurve
            Dim Nurbs As OnNurbsCurve
            Dim Lines As OnPolylineCurve

            GetCurve = New MRhinoGetObject
            GetCurve.SetCommandPrompt("Curves to convert to Sketch strokes")
            ' Curves and brep edges are both allowed. Edges are checked first below, since a
            ' picked edge is read through its Edge member.
            GetCurve.SetGeometryFilter(IRhinoGetObject.GEOMETRY_TYPE_FILTER.curve_object Or IRhinoGetObject.GEOMETRY_TYPE_FILTER.edge_object)
            GetCurve.AcceptNothing(True)
            GetCurve.EnablePreSelect(False)

            ' At least one object is required, with no upper limit. Because AcceptNothing is on,
            ' pressing Enter gives a result other than object, and the branch below is skipped.
            res = GetCurve.GetObjects(1, 0)

            If res = IRhinoGet.result.[object] Then
                RhinoCurves = New List(Of OnCurve)
                For iCur = 0 To GetCurve.ObjectCount() - 1
                    If Not GetCurve.Object(iCur).Edge Is Nothing Then
                        Call RhinoCurves.Add(GetCurve.Object(iCur).Edge.DuplicateCurve())
                    ElseIf Not GetCurve.Object(iCur).Curve Is Nothing Then
                        Call RhinoCurves.Add(GetCurve.Object(iCur).Curve.DuplicateCurve())
                    End If
                Next

                'Alright, I need two xforms. One to slam the imported shit down and one to slam the display shit down
                xForm2 = New OnXform
                xForm = New OnXform
                ' A z scale of 0 flattens imported curves onto the xy plane, since Write keeps
                ' only x and y.
                xForm2.Scale(OnPlane.World_xy, 10, 10, 0)
                xForm.Mirror(New On3dPoint(0, 0, 0), New On3dVector(0, 1, 0))

                'Slam that data for all it is worth!
                For Each Curve In RhinoCurves
                    Call Curve.Transform(xForm2)
                    Call Curve.Transform(xForm)
                Next

                'Get shit ready for reconstruction
                Call m_Marks.Clear()

                'Now take that Rhino data and draw me some new mark data.
                For Each Curve In RhinoCurves
                    ' Each curve is turned into NURBS form and then sampled into a polyline with
                    ' fixed conversion settings. The polyline's vertex list becomes one new
                    ' stroke.
                    Nurbs = New OnNurbsCurve
                    Lines = New OnPolylineCurve
                    Call Curve.GetNurbForm(Nurbs)
                    Call RhUtil.RhinoConvertCurveToPolyline(Nurbs, 0, 0, 0.3141592653589793, 0.5, 0, 0.5, 0.5, 0, Lines)
                    Call m_Marks.Add(Lines.m_pline)
                Next
                ' The stroke list was rebuilt, so the cached box is dropped before layout reads
                ' it.
                m_Box = Nothing

                Call UpdateAttributeData()
                Attributes.PerformLayout()
                Call EH_InstanceServer.RegenCanvas()
            End If
        End Sub

        ''' <summary>
        ''' Toggles vertex drawing on the attributes and forces a redraw; the display must be
        ''' expired for the change to show.
        ''' </summary>
        Private Sub Menu_VerticesClicked(ByVal sender As Object, ByVal e As EventArgs)
            With CType(Attributes, EH_MarkupAttributes)
                .DrawVertices = Not .DrawVertices
                Attributes.OnDisplayExpired()
                EH_InstanceServer.RegenCanvas()
            End With
        End Sub

        ''' <summary>
        ''' Swaps the live strokes for the reduction set at the slider's index. The manager builds
        ''' that set on first request and caches it, so moving back to a level reuses the same list.
        ''' </summary>
        Private Sub TrackBack_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim T As TrackBar
            Dim Var As Integer
            Dim Marks As List(Of OnPolyline)

            T = CType(sender, TrackBar)
            Var = T.Value
            Marks = m_ReductionManager.ReductionSet(Var)

            ' A Nothing result leaves the current strokes in place.
            If Marks Is Nothing Then Exit Sub
            m_Marks = Marks
            m_Box = Nothing

            Call UpdateAttributeData()
            Attributes.PerformLayout()
            Call EH_InstanceServer.RegenCanvas()
        End Sub

        ''' <summary>
        ''' Enter keeps whatever level the slider chose. Escape puts back slot 0, the strokes
        ''' captured when the menu was opened.
        ''' </summary>
        Private Sub TrackBar_KeyDown(ByVal sender As Grasshopper.GUI.EH_MenuCustomControlCollection, ByVal e As System.Windows.Forms.KeyEventArgs)
            Dim Marks As List(Of OnPolyline)

            Select Case e.KeyCode
                Case Keys.Enter, Keys.Return
                    'Do nothing, leave it as is.

                Case Keys.Escape, Keys.Cancel
                    'Get the original data back!
                    Marks = m_ReductionManager.ReductionSet(0)
                    ' Slot 0 is the same list the manager was built from, so this restores the
                    ' reference that was live when the menu opened.
                    m_Marks = Marks
                    m_Box = Nothing

                    'Refresh all data and redraw.
                    Call UpdateAttributeData()
                    Attributes.PerformLayout()
                    Call EH_InstanceServer.RegenCanvas()

            End Select

        End Sub

        ''' <summary>
        ''' Applies the picked colour as it changes, with no undo snapshot, unlike the attribute
        ''' dialog.
        ''' </summary>
        Private Sub ColourPicker_ColourChanged(ByVal sender As EH_ColourPicker, ByVal e As EH_ColourPickerEventArgs)
            CType(Attributes, EH_MarkupAttributes).Colour = e.NewColour
            EH_InstanceServer.RegenCanvas()
        End Sub
#End Region

#Region " Serialization "

        ''' <summary>
        ''' Layout is the base data, then a stroke count, then one full point array per stroke.
        ''' Read_WRM reads the same fields in the same order.
        ''' </summary>
        Public Overrides Function Write_WRM(ByVal iWriter As IEH_ArchiveWriter) As Boolean
            Dim B As Boolean
            Dim Mark As OnPolyline

            B = MyBase.Write_WRM(iWriter)

            Call iWriter.WriteInt32(m_Marks.Count)
            For Each Mark In m_Marks
                Call iWriter.WriteOn3dPointArray(Mark)
            Next

            Return B
        End Function

        ''' <summary>
        ''' ClearMarks runs before loading, so the strokes are replaced rather than appended to, and
        ''' the cached box is reset.
        ''' </summary>
        Public Overrides Function Read_WRM(ByVal iReader As IEH_ArchiveReader) As Boolean
            Dim B As Boolean
            Dim Mark As OnPolyline
            Dim i As Integer, j As Integer

            B = MyBase.Read_WRM(iReader)

            Call ClearMarks()
            j = iReader.ReadInt32
            ' A count of 0 skips the loop and leaves an empty sketch.
            For i = 1 To j
                Mark = New OnPolyline(iReader.ReadOn3dPointArray)
                m_Marks.Add(Mark)
            Next

            Return B
        End Function

        ''' <summary>
        ''' Writes one chunk per stroke, indexed by its position. Only x and y are stored, so z
        ''' values are lost on a round trip through Read.
        ''' </summary>
        Public Overrides Function Write(ByVal writer As GH_IWriter) As Boolean
            Dim rc As Boolean

            rc = MyBase.Write(writer)

            writer.SetInt32("MarkCount", m_Marks.Count)

            For m As Integer = 0 To m_Marks.Count - 1
                Dim c As GH_IWriter
                c = writer.CreateChunk("Mark", m)
                c.SetInt32("VertexCount", m_Marks(m).Count)
                For v As Integer = 0 To m_Marks(m).Count - 1
                    c.SetPoint2D("V", v, New GH_Point2D(m_Marks(m).Item(v).x, m_Marks(m).Item(v).y))
                Next
            Next

            Return rc
        End Function

        ''' <summary>
        ''' Rebuilds the strokes from indexed chunks, with every vertex given z = 0. The returned
        ''' flag comes only from the base read.
        ''' </summary>
        Public Overrides Function Read(ByVal reader As GH_IReader) As Boolean
            Dim rc As Boolean
            rc = MyBase.Read(reader)

            ' A fresh list is used rather than clearing the old one, because the old reference may
            ' be shared with a reduction manager.
            m_Marks = New List(Of OnPolyline)
            m_Box = Nothing

            Dim markCount As Integer
            markCount = reader.GetInt32("MarkCount")

            For m As Integer = 0 To markCount - 1
                Dim c As GH_IReader
                c = reader.FindChunk("Mark", m)
                ' A missing chunk is reported and skipped. The loaded sketch then has fewer
                ' strokes than MarkCount, and the remaining strokes keep their order.
                If c Is Nothing Then
                    reader.AddMessage("Sketch mark chunk is missing, archive is corrupt.", GH_Message_Type.[error])
                    Continue For
                End If

                Dim vc As Integer = c.GetInt32("VertexCount")
                Dim pline As New OnPolyline
                For v As Integer = 0 To vc - 1
                    Dim p2 As GH_Point2D = c.GetPoint2D("V", v)
                    pline.Append(p2.x, p2.y, 0)
                Next
                m_Marks.Add(pline)
            Next

            Return rc
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Lazy cache of simplified stroke sets, indexed by reduction level. One EH_PolylineReductor
    ''' per stroke is built up front, and each set is assembled on request by asking every reductor
    ''' for that level.
    ''' </summary>
    Public Class EH_PolylineReductionSetManager
        ''' <summary>
        ''' Slot i holds the set for level i, or Nothing if it has not been built yet. Slot 0 is the
        ''' input list itself.
        ''' </summary>
        Protected m_ReductionList() As List(Of OnPolyline)
        ''' <summary>
        ''' One reductor per input stroke, in input order, so each built set lines up stroke for
        ''' stroke with the input.
        ''' </summary>
        Protected m_SegmentList As List(Of EH_PolylineReductor)

#Region " Constructor "

        ''' <summary>
        ''' Segmenting is done once per stroke with the given angle threshold, so later level
        ''' requests only do per-level work.
        ''' </summary>
        Public Sub New(ByVal nInput As List(Of OnPolyline), _
                              ByVal SegmentThresholdAngle As Double)
            Dim Entry As EH_PolylineReductor
            Dim Stroke As OnPolyline

            m_SegmentList = New List(Of EH_PolylineReductor)
            ' Slot 0 is set up so that level 0 always returns the caller's original list, without
            ' asking the reductors.
            ReDim m_ReductionList(0)
            m_ReductionList(0) = nInput

            For Each Stroke In nInput
                Entry = New EH_PolylineReductor(Stroke)
                Call Entry.CreateSegments(SegmentThresholdAngle)
                Call m_SegmentList.Add(Entry)
            Next

        End Sub

        ''' <summary>
        ''' Drops the cached sets; the reductors in m_SegmentList are left as they are.
        ''' </summary>
        Public Sub Dispose()
            m_ReductionList = Nothing
        End Sub
#End Region


        ''' <summary>
        ''' Default property, used as Me(index). It is true only for an index inside the array whose
        ''' slot has already been filled.
        ''' </summary>
        Default Public ReadOnly Property IsReductionSet(ByVal index As Integer) As Boolean
            Get
                If index < 0 Then Return False
                If m_ReductionList.GetUpperBound(0) < index Then Return False
                Return Not m_ReductionList(index) Is Nothing
            End Get

        End Property

        ''' <summary>
        ''' Returns the cached set if there is one. Otherwise it grows the array to fit the index,
        ''' builds the set from every reductor and stores it. For example, asking for level 5 when
        ''' only slot 0 exists grows the array to 0..5 and fills slot 5 alone, while slots 1 to 4
        ''' stay Nothing until they are requested.
        ''' </summary>
        Public ReadOnly Property ReductionSet(ByVal index As Integer) As List(Of OnPolyline)
            Get

                Dim [Set] As List(Of OnPolyline)
                Dim Stroke As EH_PolylineReductor


                ' A cache hit returns the same list instance each time, which callers then adopt
                ' as their live strokes.
                If Me(index) Then Return m_ReductionList(index)

                'Check array bounds
                If m_ReductionList.GetUpperBound(0) < index Then ReDim Preserve m_ReductionList(index)

                [Set] = New List(Of OnPolyline)

                'Fill and setup data
                For Each Stroke In m_SegmentList
                    ' Asks each stroke's reductor for the polyline at this level, so the set has
                    ' one entry per input stroke.
                    Call [Set].Add(Stroke(index))
                Next
                m_ReductionList(index) = [Set]

                Return [Set]
            End Get
        End Property

    End Class

End Namespace
