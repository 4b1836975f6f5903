' Provides the canvas attributes of a sketch markup object: its stroke width, colour, dash pattern
' and vertex-display flag, plus the drawing, hit testing and archiving built on them. Render calls
' GenerateUIData, which builds a GraphicsPath from the owner's polylines once and caches it in
' m_Path until OnDisplayExpired disposes it, so the next Render rebuilds it from the current
' marks. Box selection works on that cached path and returns False until a Render has built it,
' while point hit testing measures against the owner's polylines directly. UpdateUIData must run
' to set m_Extents, which Render uses for its viewport visibility test. Style settings are saved
' and loaded in two archive formats with the same integer pattern codes.
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D

Imports Grasshopper.GUI
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Attributes
Imports Grasshopper.Plugin
Imports Grasshopper.Kernel.Geometry
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS

Imports GH_IO.Serialization
Imports Grasshopper.Kernel.Special
Imports Grasshopper.Kernel.Expressions
Imports Grasshopper.Kernel.Collections
Imports Grasshopper.Kernel.Parameters

Namespace Kernel.Specialized
    Public Class EH_MarkupAttributes
        Inherits EH_Attributes

#Region " Members "

        ''' <summary>
        ''' The markup whose Marks polylines and bounding box supply all geometry; the constructor
        ''' and Owner setter assert it is not Nothing.
        ''' </summary>
        Protected m_Owner As EH_Markup

        Protected m_DrawVertices As Boolean = False
        Protected m_Width As Single = 3.0F
        Protected m_Pattern As EH_MarkupDashPattern = EH_MarkupDashPattern.Solid
        Protected m_Color As Color = Color.Black

        ''' <summary>
        ''' Cached outline of all marks; Nothing until the first Render and again after
        ''' OnDisplayExpired.
        ''' </summary>
        Protected m_Path As GraphicsPath

#End Region
#Region " Construction & Duplication "

        ' Constructor
        Public Sub New(ByVal nOwner As EH_Markup)

            ASSERT(Not nOwner Is Nothing, "Attributes cannot be constructed with a null-reference")
            m_Owner = nOwner

        End Sub

        ' Duplication
        Public Overrides Function Duplicate() As IEH_Attributes
            Dim rc As EH_MarkupAttributes
            rc = New EH_MarkupAttributes(m_Owner)

            ' Base data is copied first, then the style fields; m_Path is not copied, so the
            ' duplicate builds its own path on its first Render.
            rc.CopyDefaultData(Me)
            rc.m_Width = m_Width
            rc.m_Color = m_Color
            rc.m_Pattern = m_Pattern
            rc.DrawVertices = m_DrawVertices

            Return rc

        End Function

        ' Owner
        Public Overrides Property Owner() As IEH_DefinitionObject
            Get
                Return m_Owner
            End Get
            Set(ByVal Value As IEH_DefinitionObject)
                ASSERT(Not Value Is Nothing, "EH_MarkUpAttributes cannot be orphaned")
                ' The setter accepts any IEH_DefinitionObject, so these asserts are the only check
                ' that the owner is non-null and a markup.
                ASSERT(TypeOf (Value) Is EH_Markup, "EH_MarkupAttribues cannot be linked to a non-markup object")
                m_Owner = Value
            End Set
        End Property

        ' PathName
        Public Overrides ReadOnly Property PathName() As String
            Get
                Return "Sketch"
            End Get
        End Property

        ' Contains
        Public Overrides Function Contains(ByVal pt As System.Drawing.PointF) As Boolean
            ' Tolerance is half the stroke width but never under 6 units: width 3 gives 1.5,
            ' raised to 6; width 20 gives 10.
            Dim maxlength As Single = Math.Max(6.0F, 0.5F * m_Width)

            ' The canvas point is placed at z = 0 so it can be compared with the polyline points
            ' in 3D.
            Dim pt0 As New On3dPoint(pt.X, pt.Y, 0.0R)
            For Each pl As OnPolyline In m_Owner.Marks

                Dim pt1 As On3dPoint = pl.ClosestPointTo(pt0)
                Dim distance As Double = pt1.DistanceTo(pt0)
                ' Returns on the first polyline within tolerance; an owner with no marks is never
                ' hit.
                If distance < maxlength Then Return True

            Next

            Return False

        End Function

        Public Overrides ReadOnly Property RequiresTooltip() As Boolean
            Get
                Return False
            End Get
        End Property

#End Region
#Region " Properties "

        Public Property Width() As Single
            Get
                Return m_Width
            End Get
            Set(ByVal value As Single)
                m_Width = value
            End Set
        End Property
        Public Property Colour() As Color
            Get
                Return m_Color
            End Get
            Set(ByVal value As Color)
                m_Color = value
            End Set
        End Property

        Public Enum EH_MarkupDashPattern
            Solid = 0
            Dot = 1
            Dash = 2
            DashDot = 3
            DoubleDash = 4
        End Enum

        Public Property DashPattern() As EH_MarkupDashPattern
            Get
                Return m_Pattern
            End Get
            Set(ByVal value As EH_MarkupDashPattern)
                m_Pattern = value
            End Set
        End Property
        ''' <summary>
        ''' Maps the index to the pattern with the same numeric value; any other index, such as -1
        ''' or 7, falls back to Solid.
        ''' </summary>
        Public Sub SetDashPattern(ByVal iPatternIndex As Integer)
            Select Case iPatternIndex
                Case 1 : m_Pattern = EH_MarkupDashPattern.Dot
                Case 2 : m_Pattern = EH_MarkupDashPattern.Dash
                Case 3 : m_Pattern = EH_MarkupDashPattern.DashDot
                Case 4 : m_Pattern = EH_MarkupDashPattern.DoubleDash
                Case Else : m_Pattern = EH_MarkupDashPattern.Solid
            End Select
        End Sub

        Public Property DrawVertices() As Boolean
            Get
                Return m_DrawVertices
            End Get
            Set(ByVal value As Boolean)
                m_DrawVertices = value
            End Set
        End Property
#End Region

        Public Overrides Function BoxRelation(ByVal box As System.Drawing.RectangleF, ByVal bCrossingBox As Boolean) As Boolean
            ' A crossing box selects on any overlap with the stroke, while a window box needs the
            ' whole stroke inside it.
            If bCrossingBox Then Return BoxRelation_Crossing(box)
            Return BoxRelation_Window(box)
        End Function
        Protected Function BoxRelation_Window(ByVal box As RectangleF) As Boolean
            If (m_Path Is Nothing) Then Return False

            Dim bb As RectangleF = m_Path.GetBounds
            ' Inflating by half the width counts stroke thickness: width 3 adds 1.5 on every side.
            bb.Inflate(0.5F * Width, 0.5F * Width)

            Return box.Contains(bb)
        End Function
        Protected Function BoxRelation_Crossing(ByVal box As RectangleF) As Boolean
            If (m_Path Is Nothing) Then Return False

            Dim bb As RectangleF = m_Path.GetBounds
            bb.Inflate(0.5F * Width, 0.5F * Width)

            ' The cheap bounds test rejects distant boxes before the costlier region work below.
            If Not box.IntersectsWith(bb) Then Return False

            Dim pth As GraphicsPath = m_Path.Clone()
            Dim rgn As Region

            ' Widening with the selection pen (width + 6) makes the crossing hit area match the
            ' yellow highlight drawn around selected sketches.
            Dim pen_Sel As Pen = Pen_Selected
            pth.Widen(pen_Sel)
            pen_Sel.Dispose()

            rgn = New Region(pth)
            rgn.Intersect(box)

            ' Region.IsEmpty needs a Graphics, so the active canvas's Graphics is used; the region
            ' is tested in its coordinates.
            Dim rc As Boolean = Not rgn.IsEmpty(EH_InstanceServer.ActiveCanvas.Graphics)

            pth.Dispose()
            rgn.Dispose()

            Return rc
        End Function

        ''' <summary>
        ''' Dropping the cached path makes the next GenerateUIData rebuild it from the owner's
        ''' current marks.
        ''' </summary>
        Public Overrides Sub OnDisplayExpired()
            If (Not m_Path Is Nothing) Then
                m_Path.Dispose()
            End If

            m_Path = Nothing
        End Sub

        ''' <summary>
        ''' Rounds the owner's bounding box to an integer rectangle, which becomes extents, object
        ''' box and top-left pivot; Render's visibility test reads these extents.
        ''' </summary>
        Public Sub UpdateUIData()
            Dim bb As OnBoundingBox = m_Owner.Boundingbox
            ' TypeOf ... Is Object is False only when the bounding box is Nothing, in which case
            ' the previous extents remain.
            If (TypeOf (bb) Is Object) Then
                m_Extents = Rectangle.FromLTRB(Convert.ToInt32(bb.Min.x), Convert.ToInt32(bb.Min.y), Convert.ToInt32(bb.Max.x), Convert.ToInt32(bb.Max.y))
                m_Pivot = m_Extents.Location : m_ObjectBox = m_Extents
            End If
        End Sub
        Protected Sub GenerateUIData()
            ' The path is built only once; later calls reuse it until OnDisplayExpired clears it.
            If (Not m_Path Is Nothing) Then
                Exit Sub
            End If

            m_Path = New Drawing2D.GraphicsPath()
            Dim pl As OnPolyline
            For Each pl In m_Owner.Marks
                Call EH_PolylineReductor.AppendCurveToPath(m_Path, pl)
            Next
        End Sub

        Public Overrides Sub Render(ByVal iCanvas As Canvas.EH_Canvas, ByVal iChannel As Canvas.EH_CanvasChannel)
            If (iChannel = EH_CanvasChannel.Objects) Then
                Call Me.GenerateUIData()
                ' The extents are padded by the stroke width plus 10 so thick strokes near the
                ' edge are not culled too early.
                If Not iCanvas.Viewport.IsVisible(m_Extents, m_Width + 10.0F) Then Exit Sub

                ' Vertex mode draws only translucent 10 by 10 circles at the polyline vertices and
                ' no stroke; each circle's top-left corner sits on the vertex, so its centre is 5
                ' units right and down.
                If m_DrawVertices Then
                    iCanvas.Graphics.SmoothingMode = SmoothingMode.HighQuality
                    Dim pl As OnPolyline
                    For Each pl In m_Owner.Marks
                        For i As Integer = 0 To pl.Count - 1
                            Using vertexBrush As New SolidBrush(Color.FromArgb(100, 0, 0, 0))
                                iCanvas.Graphics.FillEllipse(vertexBrush, New Rectangle(Convert.ToInt32(pl.Item(i).x), Convert.ToInt32(pl.Item(i).y), 10, 10))
                            End Using
                        Next
                    Next
                    iCanvas.Graphics.SmoothingMode = SmoothingMode.HighQuality
                Else
                    Dim pen_Sel As Pen

                    ' The selection highlight is drawn first so the main stroke lies on top of it.
                    If (Selected) Then
                        pen_Sel = Pen_Selected
                        iCanvas.Graphics.DrawPath(pen_Sel, m_Path)
                        pen_Sel.Dispose()
                    End If

                    Dim pen_Main As Pen = Pen_Enabled(iCanvas)
                    iCanvas.Graphics.DrawPath(pen_Main, m_Path)
                    pen_Main.Dispose()
                End If

            End If
        End Sub

        ''' <summary>
        ''' Each access returns a new pen that the caller must dispose, as Render and
        ''' BoxRelation_Crossing do.
        ''' </summary>
        Public ReadOnly Property Pen_Selected() As Pen
            Get
                Dim pen As Pen
                pen = New Pen(Color.FromArgb(200, 255, 255, 0), m_Width + 6.0F)
                pen.EndCap = LineCap.Round : pen.StartCap = LineCap.Round
                pen.LineJoin = LineJoin.Round : pen.MiterLimit = 2.0F

                Return pen
            End Get
        End Property
        ''' <summary>
        ''' Default property: the main stroke pen, with dashes set from the current pattern and the
        ''' canvas zoom.
        ''' </summary>
        Default Public ReadOnly Property Pen_Enabled(ByVal iCanvas As EH_Canvas) As Pen
            Get
                Dim pen As Pen
                pen = New Pen(m_Color, m_Width)
                pen.LineJoin = LineJoin.Round
                pen.StartCap = LineCap.Round
                pen.EndCap = LineCap.Round
                pen.MiterLimit = 2.0F

                AssignDashProperties(pen, m_Pattern, iCanvas)

                Return pen
            End Get
        End Property
        ''' <summary>
        ''' A fixed translucent black pen at the stroke width, with rounded joins and caps and no
        ''' dash pattern.
        ''' </summary>
        Public ReadOnly Property Pen_Disabled(ByVal iCanvas As EH_Canvas) As Pen
            Get
                Dim pen As Pen
                pen = New Pen(Color.FromArgb(100, 0, 0, 0), m_Width)
                pen.LineJoin = LineJoin.Round
                pen.StartCap = LineCap.Round
                pen.EndCap = LineCap.Round
                pen.MiterLimit = 2.0F

                Return pen
            End Get
        End Property

        Public Shared Sub AssignDashProperties(ByVal iPen As Pen, ByVal iPattern As EH_MarkupDashPattern, ByVal iCanvas As EH_Canvas)
            ' Dashes are dropped when the on-screen stroke is under 0.9 pixels: zoom 0.25 with
            ' width 3 gives 0.75, so the stroke is drawn solid.
            If (iCanvas.Viewport.Zoom * iPen.Width < 0.9F) Then
                iPen.DashStyle = DashStyle.Solid : Exit Sub
            End If

            Select Case iPattern
                Case EH_MarkupDashPattern.Solid : iPen.DashStyle = DashStyle.Solid
                ' GDI+ scales dash pattern entries by the pen width, so Dot at width 3 gives
                ' 3-unit dots and 3-unit gaps; setting DashPattern also switches DashStyle to
                ' Custom.
                Case EH_MarkupDashPattern.Dot : iPen.DashPattern = New Single() {1.0F, 1.0F}
                Case EH_MarkupDashPattern.Dash : iPen.DashPattern = New Single() {2.0F, 1.5F}
                Case EH_MarkupDashPattern.DashDot : iPen.DashPattern = New Single() {2.0F, 1.0F, 1.0F, 1.0F}
                Case EH_MarkupDashPattern.DoubleDash : iPen.DashPattern = New Single() {2.0F, 1.0F, 2.0F, 4.0F}
            End Select
        End Sub

        Public Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean
            ' The base data comes first, then width, colour and pattern code; Read_WRM reads them
            ' back in this same order.
            Dim b As Boolean = MyBase.Write_WRM(iWriter)

            iWriter.WriteSingle(m_Width)
            iWriter.WriteColor(m_Color)

            ' The codes 0 to 4 match the enum values and the numbering used by Read_WRM, Read and
            ' SetDashPattern.
            Select Case m_Pattern
                Case EH_MarkupDashPattern.Solid : iWriter.WriteInt32(0)
                Case EH_MarkupDashPattern.Dot : iWriter.WriteInt32(1)
                Case EH_MarkupDashPattern.Dash : iWriter.WriteInt32(2)
                Case EH_MarkupDashPattern.DashDot : iWriter.WriteInt32(3)
                Case EH_MarkupDashPattern.DoubleDash : iWriter.WriteInt32(4)
            End Select

            Return b
        End Function
        Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean
            If Not MyBase.Read_WRM(iReader) Then Return False

            m_Width = iReader.ReadSingle
            m_Color = iReader.ReadColor

            ' Archives older than the version passed to CompareTo store a single Boolean dashed
            ' flag instead of a pattern code.
            Select Case iReader.Archive.Version.CompareTo(0, 1, 573)
                Case EH_VersionComparison.IAmOlder
                    ' In those older archives True becomes Dash and False becomes Solid.
                    If iReader.ReadBoolean Then
                        m_Pattern = EH_MarkupDashPattern.Dash
                    Else
                        m_Pattern = EH_MarkupDashPattern.Solid
                    End If
                Case Else

                    ' A code outside 0 to 4 matches no case and leaves m_Pattern at its current
                    ' value.
                    Select Case iReader.ReadInt32
                        Case 0 : m_Pattern = EH_MarkupDashPattern.Solid
                        Case 1 : m_Pattern = EH_MarkupDashPattern.Dot
                        Case 2 : m_Pattern = EH_MarkupDashPattern.Dash
                        Case 3 : m_Pattern = EH_MarkupDashPattern.DashDot
                        Case 4 : m_Pattern = EH_MarkupDashPattern.DoubleDash
                    End Select

            End Select

            Return True
        End Function

        Public Overrides Function Write(ByVal writer As GH_IWriter) As Boolean
            Dim rc As Boolean = MyBase.Write(writer)

            ' The style values go into their own named chunk, which Read looks up by the same
            ' name.
            With writer.CreateChunk("SketchProperties")
                .SetSingle("Width", m_Width)
                .SetDrawingColor("Color", m_Color)

                Select Case m_Pattern
                    Case EH_MarkupDashPattern.Solid : .SetInt32("Pattern", 0)
                    Case EH_MarkupDashPattern.Dot : .SetInt32("Pattern", 1)
                    Case EH_MarkupDashPattern.Dash : .SetInt32("Pattern", 2)
                    Case EH_MarkupDashPattern.DashDot : .SetInt32("Pattern", 3)
                    Case EH_MarkupDashPattern.DoubleDash : .SetInt32("Pattern", 4)
                End Select
            End With

            Return rc
        End Function
        Public Overrides Function Read(ByVal reader As GH_IReader) As Boolean
            If Not MyBase.Read(reader) Then Return False

            Dim mine As GH_IReader = reader.FindChunk("SketchProperties")
            ' A missing chunk makes the load fail with an error message, and the style fields keep
            ' their current values.
            If (mine Is Nothing) Then
                reader.AddMessage("Sketch properties chunk is missing, archive is corrupt.", GH_Message_Type.Error)
                Return False
            End If

            m_Width = mine.GetSingle("Width")
            m_Color = mine.GetDrawingColor("Color")

            ' An unknown pattern code leaves m_Pattern unchanged, yet the read still reports
            ' success.
            Select Case mine.GetInt32("Pattern")
                Case 0 : m_Pattern = EH_MarkupDashPattern.Solid
                Case 1 : m_Pattern = EH_MarkupDashPattern.Dot
                Case 2 : m_Pattern = EH_MarkupDashPattern.Dash
                Case 3 : m_Pattern = EH_MarkupDashPattern.DashDot
                Case 4 : m_Pattern = EH_MarkupDashPattern.DoubleDash
            End Select
            Return True
        End Function
    End Class
End Namespace
