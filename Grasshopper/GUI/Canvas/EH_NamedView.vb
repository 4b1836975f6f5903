' Holds one saved canvas view: a name, a zoom factor, an anchor point and a flag saying whether
' that point is the viewport target or the canvas midpoint. LoadViewFromViewport captures these
' values from a viewport. SetToViewport applies them at once, and SetToViewportSmooth animates
' toward them through repeated canvas regenerations. Both archive formats read and write the same
' four values.
Imports GH_IO


Namespace GUI.Canvas
''' <summary>
''' Represents a Named View
''' </summary>
Public Class EH_NamedView
    Implements Archive.IEH_Serializable, GH_IO.GH_ISerializable

#Region "Members"

    ''' <summary>
    ''' Anchor in canvas coordinates; m_TargetAnchor decides whether it is applied as the viewport
    ''' target or as the canvas midpoint.
    ''' </summary>
    Protected m_Point As PointF
    Protected m_Zoom As Single
    Protected m_Name As String
    Protected m_TargetAnchor As Boolean

#End Region

#Region "Constructors and duplication"

    ''' <summary>
    ''' Construct a NamedView from a name, an anchor point and a zoom factor.
    ''' </summary>
    Public Sub New(ByVal nName As String, ByVal nPoint As PointF, Optional ByVal nZoom As Single = 1.0F, Optional ByVal bTargetAnchor As Boolean = True)
        m_Name = nName
        m_Point = nPoint
        m_Zoom = nZoom
        m_TargetAnchor = bTargetAnchor
    End Sub

#End Region

#Region "Properties"

    ''' <summary> Name of this NamedView, not ensured to be unique. </summary>
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    ''' <summary> Zoom value of this NamedView. </summary>
    Public Property Zoom() As Single
        Get
            Return m_Zoom
        End Get
        Set(ByVal value As Single)
            m_Zoom = value
        End Set
    End Property

    ''' <summary>
    ''' Anchor point of this NamedView. 
    ''' </summary>
    Public Property Anchor() As PointF
        Get
            Return m_Point
        End Get
        Set(ByVal value As PointF)
            m_Point = value
        End Set
    End Property

    ''' <summary>
    ''' Anchor point of this NamedView, rounded to whole numbers.
    ''' </summary>
    Public ReadOnly Property AnchorPoint() As Point
        Get
            ' Convert.ToInt32 rounds to the nearest whole number, and exact halves go to the even
            ' neighbour, so 2.5 gives 2 and 3.5 gives 4.
            Return New Point(Convert.ToInt32(m_Point.X), Convert.ToInt32(m_Point.Y))
        End Get
    End Property

    ''' <summary>
    ''' Gets or Sets whether this NamedView uses the Canvas center or the View target
    ''' as an anchor point.
    ''' </summary>
    ''' <remarks>True if the target is to be used as an anchor point (default). False if the canvas mid point is to be used. </remarks>
    Public Property IsTargetAnchor() As Boolean
        Get
            Return m_TargetAnchor
        End Get
        Set(ByVal value As Boolean)
            m_TargetAnchor = value
        End Set
    End Property

    ''' <summary>
    ''' The flag set here must agree with the point stored, because SetToViewport uses the same flag
    ''' to pick which viewport value to write back.
    ''' </summary>
    Public Sub LoadViewFromViewport(ByVal vp As EH_Viewport, ByVal bUseTarget As Boolean)
        Me.Zoom = vp.Zoom

        If bUseTarget Then
            Me.IsTargetAnchor = True
            Me.Anchor = vp.Target
        Else
            Me.IsTargetAnchor = False
            Me.Anchor = vp.CanvasMidPoint
        End If
    End Sub
    Public Sub SetToViewport(ByVal vp As EH_Viewport)
        vp.Zoom = Me.Zoom

        If Me.IsTargetAnchor Then
            ' Target anchors go through the integer Tx/Ty, so any fractional part is rounded away,
            ' while midpoint anchors keep the full PointF.
            vp.Tx = Me.AnchorPoint.X
            vp.Ty = Me.AnchorPoint.Y
        Else
            vp.CanvasMidPoint = Me.Anchor
        End If

        ' Called after both zoom and position are assigned so the projection reflects the finished
        ' state.
        vp.ComputeProjection()
    End Sub
    ''' <summary>
    ''' Each pass moves zoom and anchor 10% of the remaining way, applies them and regenerates the
    ''' canvas. It stops when zoom is within 0.01 and the viewport's integer Tx/Ty did not change
    ''' during the pass, or after 300 passes.
    ''' </summary>
    Public Sub SetToViewportSmooth(ByVal cv As EH_Canvas)
        Dim K As Single = 0.1F

        Dim VP As EH_Viewport = cv.Viewport

        Dim Z1 As Single = VP.Zoom
        Dim P1 As PointF = VP.CanvasMidPoint
        ' Start from the same kind of point this view stores, so the blend interpolates like with
        ' like.
        If Me.IsTargetAnchor Then P1 = VP.Target
        Dim x1, y1 As Integer
        Dim x2, y2 As Integer
        For i As Integer = 1 To 300
            ' Tx/Ty before this pass; compared afterwards to see whether the step still moved the
            ' view.
            x1 = cv.Viewport.Tx
            y1 = cv.Viewport.Ty

            ' Blends reciprocals, not zoom itself: going from 1 to 2 with K = 0.1 gives 1/(0.9·1 +
            ' 0.1·0.5) ≈ 1.053, not 1.1.
            Z1 = BlendSingleExponential(Z1, Me.Zoom, K)
            ' Linear step: X going from 0 to 100 becomes 10, then 19, then 27.1, always closing
            ' 10% of the gap.
            P1.X = Me.BlendSingle(P1.X, Me.Anchor.X, K)
            P1.Y = Me.BlendSingle(P1.Y, Me.Anchor.Y, K)

            VP.Zoom = Z1
            If Me.IsTargetAnchor Then
                VP.Tx = Convert.ToInt32(P1.X)
                VP.Ty = Convert.ToInt32(P1.Y)
            Else
                VP.CanvasMidPoint = P1
            End If
            VP.ComputeProjection()

            x2 = cv.Viewport.Tx
            y2 = cv.Viewport.Ty

            ' Convergence is judged on the whole-number Tx/Ty, so a pass counts as settled once it
            ' no longer changes them.
            If Math.Abs(VP.Zoom - Me.Zoom) < 0.01F AndAlso Math.Abs(x1 - x2) = 0 AndAlso Math.Abs(y1 - y2) = 0 Then
                Exit For
            End If

            ' Renders each intermediate frame; the settled pass exits before this call.
            cv.Regen()
        Next

        ' Snaps to the exact stored values, since the loop leaves a small residual or may hit the
        ' 300-pass cap.
        Me.SetToViewport(VP)

        cv.Regen()
    End Sub

    Private Function BlendInteger(ByVal A As Integer, ByVal B As Integer, ByVal Weight As Single) As Integer

        Return Convert.ToInt32(A + Weight * (B - A))

    End Function
    Private Function BlendSingle(ByVal A As Single, ByVal B As Single, ByVal Weight As Single) As Single

        ' A Weight of 0 returns A and a Weight of 1 returns B.
        Return A + Weight * (B - A)

    End Function
    ''' <summary>
    ''' Harmonic interpolation: t = 0 gives A and t = 1 gives B. A zero input makes the Single
    ''' reciprocal infinite instead of raising an error.
    ''' </summary>
    Private Function BlendSingleExponential(ByVal A As Single, ByVal B As Single, ByVal t As Single) As Single

        Dim W As Single
        Dim dA As Single = 1.0F / A
        Dim dB As Single = 1.0F / B

        W = (1.0F - t) * dA + t * dB

        Return 1.0F / W

    End Function

#End Region

#Region "ArchiveMethods"

    ''' <summary>
    ''' Positional format, so this order (name, zoom, anchor, flag) must match Read_WRM exactly.
    ''' </summary>
    Public Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean Implements Archive.IEH_Serializable.Write_WRM
        iWriter.WriteString(Me.Name)

        iWriter.WriteSingle(Me.Zoom)

        iWriter.WritePointF(Me.Anchor)
        iWriter.WriteBoolean(Me.IsTargetAnchor)
        Return True
    End Function
    Public Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean Implements Archive.IEH_Serializable.Read_WRM
        Me.Name = iReader.ReadString()
        Me.Zoom = iReader.ReadSingle()
        Me.Anchor = iReader.ReadPointF()
        Me.IsTargetAnchor = iReader.ReadBoolean()
        Return True
    End Function

#End Region

#Region "GrasshopperIO"

    ''' <summary>
    ''' Keyed values; the key strings here must match those used in Read.
    ''' </summary>
    Public Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements GH_IO.GH_ISerializable.Write
        writer.SetString("Name", Me.Name)
        writer.SetSingle("Zoom", Me.Zoom)
        writer.SetDrawingPointF("Anchor", Me.Anchor)
        writer.SetBoolean("AnchorIsTarget", Me.IsTargetAnchor)

        Return True
    End Function

    Public Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean Implements GH_IO.GH_ISerializable.Read
        Me.Name = reader.GetString("Name")
        Me.Zoom = reader.GetSingle("Zoom")
        Me.Anchor = reader.GetDrawingPointF("Anchor")
        Me.IsTargetAnchor = reader.GetBoolean("AnchorIsTarget")

        Return True
    End Function

#End Region


End Class

End Namespace
