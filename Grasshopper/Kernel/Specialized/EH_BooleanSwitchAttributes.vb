' Draws a boolean switch as two boxes that share the extents. On the left, a black box shows the
' owner's nickname; on the right, a 40-pixel white box carries the output grip and reads True or
' False. Both boxes are built lazily and kept until OnDisplayExpired clears them. The input grip
' is NaN, and no tooltip is required.
Option Strict On

Imports System.Drawing
Imports Grasshopper.Kernel.Attributes
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.GUI

Namespace Kernel.Specialized
  Partial Public Class EH_BooleanSwitchAttributes
    Inherits EH_Attributes

#Region " Private constants "
    ''' <summary>
    ''' This width is cut from the right of the extents for the switch box, and the label box gets
    ''' the rest.
    ''' </summary>
    Private Const SwitchWidth As Integer = 40
#End Region

#Region " Private fields "
    '''<summary>
    '''Rendering cache
    '''</summary>
    Protected render_objectbox As EH_UI_Box = Nothing
    Protected render_switchbox As EH_UI_Box = Nothing
#End Region

#Region " Constructor and duplication "
    Public Sub New(ByVal nOwner As EH_BooleanSwitch)
      ASSERT(nOwner IsNot Nothing, "Attributes cannot be constructed with null BooleanSwitch object")
      m_Owner = nOwner
      ' Layout runs at construction, so the extents are set before the first render.
      PerformLayout()
    End Sub
    Public Overrides Function Duplicate() As IEH_Attributes
      Dim rec As New EH_BooleanSwitchAttributes(m_Owner)
      rec.CopyDefaultData(Me)
      Return rec
    End Function
#End Region

#Region " Properties "
    Public Overrides ReadOnly Property InputGrip() As System.Drawing.PointF
      Get
        ' NaN coordinates for the input grip; only an output grip is ever added to the drawn
        ' boxes.
        Return (New PointF(Single.NaN, Single.NaN))
      End Get
    End Property

    Public Overrides Sub OnDisplayExpired()
      render_objectbox = Nothing
      render_switchbox = Nothing
    End Sub

    Public Overrides Property Owner() As IEH_DefinitionObject
      Get
        Return m_Owner
      End Get
      Set(ByVal value As IEH_DefinitionObject)
        ASSERT(value IsNot Nothing, "Attribute owner object cannot be set to null")
        ASSERT(TypeOf (value) Is EH_BooleanSwitch, "Attribute owner object must be an EH_BooleanSwitch instance")
        m_Owner = CType(value, EH_BooleanSwitch)
      End Set
    End Property

    Public Overrides ReadOnly Property RequiresTooltip() As Boolean
      Get
        Return (False)
      End Get
    End Property

    Protected Sub GenerateUIData()
      ' If either box is missing, both are rebuilt together so they stay consistent with the same
      ' extents.
      If ((render_objectbox IsNot Nothing) AndAlso (render_switchbox IsNot Nothing)) Then Return

      ' Create objectbox
      Dim box_object As RectangleF = m_Extents
      ' For example, 120-wide extents give an 80-wide label box and a 40-wide switch box starting
      ' 80 pixels in.
      box_object.Width -= SwitchWidth
      render_objectbox = New EH_UI_Box(box_object, EH_Box_Palette.Black, m_Owner.NickName, EH_FontServer.Standard, EH_Box_TextOrientation.Horizontal, 5.0F, 3)
      ' Create switchbox
      Dim box_switch As RectangleF = m_Extents
      box_switch.X = box_switch.Right - SwitchWidth
      box_switch.Width = SwitchWidth
      render_switchbox = New EH_UI_Box(box_switch, EH_Box_Palette.White, 5.0F, 3)
      ' The output grip is attached to the switch box at OutputGrip's Y, so wires leave from the
      ' value side.
      render_switchbox.AddOutputGrip(OutputGrip.Y)
    End Sub
#End Region

#Region " Rendering "
    Public Overrides Sub Render(ByVal iCanvas As Grasshopper.GUI.Canvas.EH_Canvas, ByVal iChannel As Grasshopper.GUI.Canvas.EH_CanvasChannel)
      ' Only the Objects channel draws anything; the switch has no input wires to render.
      Select Case (iChannel)
        Case EH_CanvasChannel.Objects
          ' Construct Canvas Widget data if necessary
          Me.GenerateUIData()
          ' Render pill shape
          render_objectbox.RenderToDevice(iCanvas.Graphics, Selected, True)
          ' Render pill shape
          render_switchbox.RenderToDevice(iCanvas.Graphics, Selected, False)

          ' The value text appears only above zoom 0.4, offset 4 by 3 pixels from the switch box's
          ' top-left corner.
          If iCanvas.Viewport.Zoom > 0.4 Then
            If (m_Owner.SwitchValue = True) Then
              iCanvas.Graphics.DrawString("True", EH_FontServer.Standard, Brushes.Black, render_switchbox.Box.X + 4, render_switchbox.Box.Y + 3)
            Else
              iCanvas.Graphics.DrawString("False", EH_FontServer.Standard, Brushes.Black, render_switchbox.Box.X + 4, render_switchbox.Box.Y + 3)
            End If
          End If
      End Select
    End Sub
#End Region

  End Class
End Namespace
