Option Explicit On

Imports Grasshopper.GUI.Canvas.Collections
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports RMA.OpenNURBS

Namespace GUI.Canvas

  ''' <summary>
  ''' Defines a view of the canvas. A viewport is largely a wrapper around the scroll properties
  ''' </summary>
  Partial Public NotInheritable Class EH_Viewport
    Protected m_Target As Point          'Upper left corner
    Protected m_Zoom As Single           'Zoom factor (smaller is more zoomed).
    Protected m_ZoomInv As Single        'Inverse of Zoom factor.
    Protected m_Size As Size             'Screen Width and Height
    Protected m_Project As Matrix        'Projection Matrix
    Protected m_Unproject As Matrix      'Unprojection matrix
    Protected m_ClipCache As RectangleF  'Clipping Rectangle
    ''' <summary>
    ''' Null leaves this viewport unchanged. The matrices are cloned so later changes to the other
    ''' viewport's matrices do not reach this one; when the other's matrix is Nothing, this one
    ''' keeps its own.
    ''' </summary>
    Public Sub [Set](ByVal other As EH_Viewport)
      If (other Is Nothing) Then Return
      m_Target = other.m_Target
      m_Zoom = other.m_Zoom
      m_ZoomInv = other.m_ZoomInv
      m_Size = other.m_Size
      m_ClipCache = other.m_ClipCache
      If (other.m_Project IsNot Nothing) Then m_Project = other.m_Project.Clone
      If (other.m_Unproject IsNot Nothing) Then m_Unproject = other.m_Unproject.Clone
    End Sub
    Public Function Duplicate() As EH_Viewport
      Return New EH_Viewport(Me)
    End Function

#Region "Zooming, Scrolling and Translation"
    Public Property Width() As Integer
      Get
        Return m_Size.Width
      End Get
      Set(ByVal value As Integer)
        m_Size.Width = Math.Max(value, 5) 'Avoid matrix singularity in Viewport_Commit
      End Set
    End Property
    Public Property Height() As Integer
      Get
        Return m_Size.Height
      End Get
      Set(ByVal value As Integer)
        m_Size.Height = Math.Max(value, 5) 'Avoid matrix singularity in Viewport_Commit
      End Set
    End Property
    Public Property Tx() As Integer
      Get
        Return m_Target.X
      End Get
      Set(ByVal value As Integer)
        m_Target.X = value
      End Set
    End Property
    Public Property Ty() As Integer
      Get
        Return m_Target.Y
      End Get
      Set(ByVal value As Integer)
        m_Target.Y = value
      End Set
    End Property
    Public Property Target() As Point
      Get
        Return m_Target
      End Get
      Set(ByVal value As Point)
        m_Target = value
      End Set
    End Property
    ''' <summary>
    ''' Gets or sets the Size ratio of the current Target projected on this control.
    ''' </summary>
    Public Property TargetRatio() As SizeF
      Get
        ' Target as a fraction of the control size, e.g. Tx 200 on Width 800 gives 0.25.
        Return New SizeF(CSng(Tx / Width), CSng(Ty / Height))
      End Get
      Set(ByVal value As SizeF)
        ' CInt rounds to the nearest integer, ties to even, so 0.25 on Width 800 gives Tx 200
        ' again.
        Me.Target = New Point(CInt(value.Width * Me.Width), CInt(value.Height * Me.Height))
      End Set
    End Property
    ''' <summary>
    ''' Gets the location of the control mid point.
    ''' </summary>
    Public ReadOnly Property ControlMidPoint() As PointF
      Get
        Return New PointF(0.5F * Me.Width, 0.5F * Me.Height)
      End Get
    End Property
    ''' <summary>
    ''' Gets a rectangle starting in the Top left corner (0, 0) with dimensions equal to the control's.
    ''' </summary>
    Public ReadOnly Property ScreenPort() As Rectangle
      Get
        Return New Rectangle(0, 0, Me.Width, Me.Height)
      End Get
    End Property
    ''' <summary>
    ''' Gets or sets the Canvas location which is located exactly in the middle of the control.
    ''' </summary>
    Public Property CanvasMidPoint() As PointF
      Get
        Dim VR As RectangleF = Me.VisibleRegion
        Return New PointF(VR.X + 0.5F * VR.Width, VR.Y + 0.5F * VR.Height)
      End Get
      Set(ByVal value As PointF)
        ' Shifts the target by the screen distance between the control middle and the projected
        ' point, e.g. middle (400,300) and projected (100,50) move the target by (300,250). Zoom
        ' is unchanged, and m_ClipCache is not updated here, so VisibleRegion and the getter still
        ' report the old region.
        Dim B, P As PointF
        B = Me.ControlMidPoint
        P = Me.ProjectPoint(value)
        m_Target.X += CInt(B.X - P.X)
        m_Target.Y += CInt(B.Y - P.Y)
      End Set
    End Property
    Public Property Zoom() As Single
      Get
        Return m_Zoom
      End Get
      Set(ByVal value As Single)
        ' m_ZoomInv is always set with m_Zoom so the unproject functions can multiply instead of
        ' divide. A value of zero gives an infinite inverse, not an exception.
        m_Zoom = value : m_ZoomInv = 1 / value
      End Set
    End Property
    ''' <summary>
    ''' Modify the Zoom value, with an optional settings to adjust the target location
    ''' so that the middle of the screen is the invariant.
    ''' </summary>
    ''' <param name="bAdjustTarget">If True, adjust Target so that the middle of the screen will be the invariant.</param>
    Public WriteOnly Property Zoom(ByVal bAdjustTarget As Boolean) As Single
      Set(ByVal value As Single)

        'Do nothing if same value
        If value = Me.Zoom Then Return
        ' Scales the target's offset from O by the zoom ratio, e.g. O (100,100), target (0,0) and
        ' zoom 1 to 2 give V (-200,-200) and target (-100,-100).
        If bAdjustTarget Then

          'Adjust Target so that the middle of the screen will be the invariant.
          Dim S As RectangleF = Me.VisibleRegion
          Dim O As PointF = Me.ControlMidPoint
          Dim V As New On2fVector(Tx - O.X, Ty - O.Y)
          V = V * (value / m_Zoom)
          Target = New Point(CInt(O.X + V.x), CInt(O.Y + V.y))

        End If

        ' Assigned last because the adjustment above divides by the old m_Zoom.
        Zoom = value

      End Set
    End Property
    Public ReadOnly Property ZoomInverse() As Single
      Get
        Return m_ZoomInv
      End Get
    End Property
    Public Sub Focus(ByVal Pt As PointF)
      Me.Focus(New Point(CInt(Pt.X), CInt(Pt.Y)))
    End Sub
    ''' <summary>
    ''' Centres on the middle of the object box.
    ''' </summary>
    Public Sub Focus(ByVal Attribute As Grasshopper.Kernel.IEH_Attributes)
      Dim Left, Right, Top, Bottom As Single

      Left = Attribute.ObjectBox.Left
      Right = Attribute.ObjectBox.Right
      Top = Attribute.ObjectBox.Top
      Bottom = Attribute.ObjectBox.Bottom

      Me.Focus(New PointF(0.5F * (Left + Right), 0.5F * (Top + Bottom)))
    End Sub
    ''' <summary>
    ''' Centres on the middle of the combined bounding box. An empty list leaves the bounds at
    ''' Single.MaxValue and Single.MinValue, whose sum is zero, so it focuses canvas point (0,0).
    ''' </summary>
    Public Sub Focus(ByVal Attributes As List(Of Grasshopper.Kernel.IEH_Attributes))
      Dim Left As Single = Single.MaxValue
      Dim Right As Single = Single.MinValue
      Dim Top As Single = Single.MaxValue
      Dim Bottom As Single = Single.MinValue
      For Each Attrib As Grasshopper.Kernel.IEH_Attributes In Attributes
        Left = Math.Min(Left, Attrib.ObjectBox.Left)
        Right = Math.Max(Right, Attrib.ObjectBox.Right)
        Top = Math.Min(Top, Attrib.ObjectBox.Top)
        Bottom = Math.Max(Bottom, Attrib.ObjectBox.Bottom)
      Next

      Me.Focus(New PointF(0.5F * (Left + Right), 0.5F * (Top + Bottom)))
    End Sub
    Public Enum EH_Matrix
      Canvas2Screen = 0
      Screen2Canvas = 1
    End Enum
    ''' <summary>
    ''' Unlike Width and Height, this assigns without the 5 pixel minimum.
    ''' </summary>
    Public Property Size() As Size
      Get
        Return m_Size
      End Get
      Set(ByVal Size As Size)
        m_Size = Size
      End Set
    End Property
    ''' <summary>
    ''' Returns the stored matrix itself, not a copy, so changing it changes this viewport. Any
    ''' value other than Canvas2Screen gives the unprojection matrix. Either may be Nothing until
    ''' assigned.
    ''' </summary>
    Public ReadOnly Property XFormMatrix(ByVal Projection As EH_Matrix) As Matrix
      Get
        If (Projection = EH_Matrix.Canvas2Screen) Then
          Return m_Project
        Else
          Return m_Unproject

        End If
      End Get
    End Property
    Public Sub ApplyProjection(ByVal G As System.Drawing.Graphics)
      Dim tMatrix As Matrix
      tMatrix = Me.XFormMatrix(EH_Matrix.Canvas2Screen)
      G.Transform = tMatrix
      ' Moving the rendering origin with the target keeps hatch and dither patterns fixed to the
      ' canvas while panning.
      G.RenderingOrigin = New Point(Target.X, Target.Y)
    End Sub
    ''' <summary>
    ''' Get the rectangle that encompasses the current visible region of the canvas given the clipping rectangle.
    ''' </summary>
    Public Function VisibleRegion() As RectangleF
      ' Only as current as the last assignment of m_ClipCache.
      Return m_ClipCache
    End Function
    ''' <summary>
    ''' Screen = target + zoom × canvas, e.g. Tx 100, zoom 2 and x 10 give 120. UnprojectX gives
    ''' (120 - 100) × 0.5 = 10 back.
    ''' </summary>
    Public Function ProjectX(ByVal x As Single) As Single
      Return Tx + Zoom * x
    End Function
    Public Function ProjectY(ByVal y As Single) As Single
      Return Ty + Zoom * y
    End Function
    Public Function UnprojectX(ByVal x As Single) As Single
      Return (x - Tx) * ZoomInverse
    End Function
    Public Function UnprojectY(ByVal y As Single) As Single
      Return (y - Ty) * ZoomInverse
    End Function
    Public Function ProjectPoint(ByVal pt As PointF) As PointF
      Return New PointF(ProjectX(pt.X), ProjectY(pt.Y))
    End Function
    Public Function UnprojectPoint(ByVal pt As PointF) As PointF
      Return New PointF(UnprojectX(pt.X), UnprojectY(pt.Y))
    End Function
    ''' <summary>
    ''' Projects a rectangle onto the screen.
    ''' </summary>
    ''' <param name="iRec">Rectangle to transform</param>
    ''' <returns>the rectangle transformed to screen coordinates.</returns>
    Public Function ProjectRectangle(ByVal iRec As RectangleF) As RectangleF
      Return New RectangleF(ProjectX(iRec.X), ProjectY(iRec.Y), iRec.Width * Me.Zoom, iRec.Height * Me.Zoom)
    End Function
    ''' <summary>
    ''' Unprojects a rectangle from the screen coordinate system back into the canvas system.
    ''' </summary>
    ''' <param name="iRec">Rectangle to transform.</param>
    ''' <returns>The rectangle transformed to canvas coordinates.</returns>
    Public Function UnprojectRectangle(ByVal iRec As RectangleF) As RectangleF
      Return New RectangleF(UnprojectX(iRec.X), UnprojectY(iRec.Y), iRec.Width * Me.ZoomInverse, iRec.Height * Me.ZoomInverse)
    End Function
    Public Sub Project(ByRef pt As PointF)
      pt.X = ProjectX(pt.X)
      pt.Y = ProjectY(pt.Y)
    End Sub
    Public Sub Unproject(ByRef pt As PointF)
      pt.X = UnprojectX(pt.X)
      pt.Y = UnprojectY(pt.Y)
    End Sub
    ''' <summary>
    ''' The point is not modified despite ByRef. Margin widens the clip rectangle on all sides, and
    ''' a negative one narrows it. Points exactly on an edge count as visible.
    ''' </summary>
    Public Function IsVisible(ByRef Pt As PointF, Optional ByVal Margin As Single = 0.0F) As Boolean
      If Pt.X - Margin > m_ClipCache.Right Then Return False
      If Pt.X + Margin < m_ClipCache.Left Then Return False
      If Pt.Y - Margin > m_ClipCache.Bottom Then Return False
      If Pt.Y + Margin < m_ClipCache.Top Then Return False
      Return True
    End Function
    ''' <summary>
    ''' True when the rectangle overlaps the clip rectangle widened by Margin. Touching edges count
    ''' as visible.
    ''' </summary>
    Public Function IsVisible(ByRef Rec As RectangleF, Optional ByVal Margin As Single = 0.0F) As Boolean
      If Rec.Left - Margin > m_ClipCache.Right Then Return False
      If Rec.Right + Margin < m_ClipCache.Left Then Return False
      If Rec.Top - Margin > m_ClipCache.Bottom Then Return False
      If Rec.Bottom + Margin < m_ClipCache.Top Then Return False
      Return True
    End Function

#End Region

  End Class


End Namespace
