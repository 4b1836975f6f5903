' Canvas attributes for a parameter placed on its own: they size a box at the pivot, cache a
' drawable box built from it, and draw wires and the box. PerformLayout sets the extents and
' clears the cache. GenerateUIData rebuilds the cache only when it has been cleared, and Render
' calls it before drawing on the Objects channel. Setting Owner also clears the cache, so the next
' draw uses the new parameter's nickname and message level.
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.Kernel.Attributes

Namespace Kernel.Attributes

  Public Class EH_FloatingParamAttributes
    Inherits EH_Attributes

#Region "Internal Definitions"

    ''' <summary>
    ''' The parameter these attributes draw; the layout, PathName and rendering all read from it.
    ''' </summary>
    Protected m_Owner As IEH_Param

#End Region

#Region "Construction"

    Public Sub New(ByVal nParam As IEH_Param)
      ASSERT(Not nParam Is Nothing, "Instance constructed with Null reference")
      Me.m_Owner = nParam

      Me.PerformLayout()
    End Sub

    Public Overrides Function Duplicate() As IEH_Attributes
      ' The copy references the same owner parameter instance as this one.
      Dim dup_Attr As New EH_FloatingParamAttributes(Me.m_Owner)
      dup_Attr.CopyDefaultData(Me)
      Return dup_Attr
    End Function

    Public Overrides Property Owner() As IEH_DefinitionObject
      Get
        Return Me.m_Owner
      End Get
      Set(ByVal value As IEH_DefinitionObject)
        ASSERT(Not value Is Nothing, "A Null reference was provided")
        ASSERT(TypeOf value Is IEH_Param, "A faulty Type was provided")

        Me.m_Owner = CType(value, IEH_Param)
        ' Only the cached box is cleared here; the extents are not recomputed until PerformLayout
        ' runs.
        Me.OnDisplayExpired()
      End Set
    End Property

    Public Overrides ReadOnly Property PathName() As String
      Get
        Return Me.m_Owner.NickName
      End Get
    End Property

#End Region

#Region "Display Methods"

    ''' <summary>
    ''' Cached display box; Nothing means it must be rebuilt on the next Objects render.
    ''' </summary>
    Protected render_parambox As EH_UI_Box

    Public Overrides Sub OnDisplayExpired()
      Me.render_parambox = Nothing
    End Sub
    ''' <summary>
    ''' The box sits at the pivot, 20 high and as wide as the nickname plus margins (at least 50).
    ''' </summary>
    Public Overrides Function PerformLayout() As Boolean
      Dim width As Single = 50.0F
      ' Example: a nickname 60 wide gives 80, while one 20 wide gives 40 and is raised to 50.
      If Me.m_Owner IsNot Nothing Then width = Math.Max(width, EH_FontServer.StringWidth(Me.m_Owner.NickName, EH_FontServer.Standard) + 20.0F)

      Me.m_Extents = New RectangleF(Me.Pivot.X, Me.Pivot.Y, width, 20.0F)
      Me.m_ObjectBox = Me.m_Extents

      ' The geometry has changed, so any cached box built from the old extents is dropped.
      Me.OnDisplayExpired()
      Return MyBase.PerformLayout()
    End Function
    Protected Sub GenerateUIData(ByVal iPainter As EH_Painter)
      If Not Me.render_parambox Is Nothing Then Return

      ' Determine Palette
      Dim boxPalette As EH_Box_Palette = Nothing

      ' For any level other than these three, boxPalette stays Nothing. In the Blank case the
      ' palette depends on whether icons are drawn.
      Select Case CType(Me.Owner, IEH_ActiveObject).RuntimeMessageLevel
        Case EH_RuntimeMessageLevel.Blank
          If EH_ComponentAttributes.DrawComponentIcons Then
            boxPalette = EH_Box_Palette.White
          Else
            boxPalette = EH_Box_Palette.Black
          End If

        Case EH_RuntimeMessageLevel.Warning
          boxPalette = EH_Box_Palette.Warning

        Case EH_RuntimeMessageLevel.Error
          boxPalette = EH_Box_Palette.Error

      End Select

      ' Create display Geometry
      Me.render_parambox = New EH_UI_Box(Me.m_Extents, boxPalette, Me.Owner.NickName, EH_FontServer.Standard, EH_Box_TextOrientation.Horizontal, 8.0F, 3)
      ' Grips sit at the base class's input and output grip heights so that wires meet the box
      ' edges.
      Me.render_parambox.AddInputGrip(Me.InputGrip.Y)
      Me.render_parambox.AddOutputGrip(Me.OutputGrip.Y)
    End Sub

    Public Overrides Sub Render(ByVal iCanvas As EH_Canvas, ByVal iChannel As GUI.Canvas.EH_CanvasChannel)
      Select Case iChannel

        Case EH_CanvasChannel.Wires
          ' Wires are drawn only when the parameter has at least one source.
          If Me.m_Owner.SourceCount > 0 Then
            Me.RenderConnections(iCanvas.Painter, Me.m_Owner.Sources)
          End If

        Case EH_CanvasChannel.Objects
          ' The box is built before the visibility test, so even an off-screen object fills the
          ' cache.
          Me.GenerateUIData(iCanvas.Painter)
          If iCanvas.Viewport.IsVisible(Me.m_Extents, 10.0F) Then
            If EH_ComponentAttributes.DrawComponentIcons Then
              Me.render_parambox.RenderToDevice(iCanvas.Graphics, Me.Selected, Me.m_Owner.PreviewGeometry, False)

              If iCanvas.Viewport.Zoom >= 0.5 Then
                ' Centers the 24×24 icon, with the vertical offset one pixel less. Example:
                ' extents x 100..180 and y 50..70 give ix = 140 − 12 = 128 and iy = 60 − 11 = 49.
                Dim ix As Integer = Convert.ToInt32(0.5 * (Me.m_Extents.Left + Me.m_Extents.Right) - 12)
                Dim iy As Integer = Convert.ToInt32(0.5 * (Me.m_Extents.Top + Me.m_Extents.Bottom) - 11)

                ' Bicubic smooths the icon when it is shrunk; nearest-neighbor keeps pixel edges
                ' sharp at 1:1 or larger.
                If iCanvas.Viewport.Zoom < 1.0 Then
                  iCanvas.Graphics.InterpolationMode = Drawing.Drawing2D.InterpolationMode.Bicubic
                Else
                  iCanvas.Graphics.InterpolationMode = Drawing.Drawing2D.InterpolationMode.NearestNeighbor
                End If
                If Not Me.m_Owner.Icon_24x24 Is Nothing Then
                  iCanvas.Graphics.DrawImage(Me.m_Owner.Icon_24x24, ix, iy, 24, 24)
                Else
                  iCanvas.Graphics.DrawImage(My.Resources.Default_24x24_BlackIcon, ix, iy, 24, 24)
                End If
              End If

            Else
              ' Without icons, the only difference from the icon branch is the final argument,
              ' True.
              Me.render_parambox.RenderToDevice(iCanvas.Graphics, Me.Selected, Me.m_Owner.PreviewGeometry, True)
            End If
          End If

      End Select
    End Sub

#End Region

  End Class

End Namespace
