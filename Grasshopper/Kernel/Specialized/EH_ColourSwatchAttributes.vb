' Lays out and draws a colour swatch object as a name box with a 40-pixel colour box on its right
' that carries the output grip. The two boxes are cached: OnDisplayExpired clears them and Render
' rebuilds them through GenerateUIData before drawing.
Imports Grasshopper.GUI.Canvas
Imports System.Drawing

Namespace Kernel.Specialized
Partial Public Class EH_ColourSwatchAttributes
    Inherits EH_Attributes

    Private Const SwitchWidth As Integer = 40

    Protected render_objectbox As EH_UI_Box
    Protected render_colourbox As EH_UI_Box

    Public Sub New(ByVal nOwner As EH_ColourSwatch)
        MyBase.New()
        ASSERT(Not nOwner Is Nothing, "Attributes cannot be constructed with null ColourSwatch object")
        m_Owner = nOwner
        PerformLayout()
    End Sub

    Public Overrides Function Duplicate() As IEH_Attributes
        ' The copy gets the same owner, then this instance's default data.
        Dim rc As New EH_ColourSwatchAttributes(m_Owner)
        rc.CopyDefaultData(Me)
        Return rc
    End Function

    Public Overrides Sub OnDisplayExpired()
        render_objectbox = Nothing
        render_colourbox = Nothing
    End Sub

    Public Overrides ReadOnly Property InputGrip() As System.Drawing.PointF
        Get
            ' A NaN point stands in for an input grip location.
            Return New PointF(Single.NaN, Single.NaN)
        End Get
    End Property

    Public Overrides Property Owner() As IEH_DefinitionObject
        Get
            Return m_Owner
        End Get
        Set(ByVal value As IEH_DefinitionObject)
            ASSERT(Not value Is Nothing, "Attribute owner object cannot be set to null")
            ASSERT(TypeOf (value) Is EH_ColourSwatch, "Attribute owner object must be an EH_ColourSwatch instance")
            m_Owner = DirectCast(value, EH_ColourSwatch)
        End Set
    End Property

    Public Overrides ReadOnly Property RequiresTooltip() As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Sub GenerateUIData()
        ' Rebuilds only when a box is missing, so layouts persist until OnDisplayExpired. E.g.
        ' extents X 0, width 120 give a name box 80 wide and a colour box from X 80, 40 wide.
        If Not render_objectbox Is Nothing AndAlso Not render_colourbox Is Nothing Then
            Return
        End If
        Dim objectbox As RectangleF = m_Extents
        objectbox.Width -= SwitchWidth
        Dim colourbox As RectangleF = m_Extents
        colourbox.X = colourbox.Right - SwitchWidth
        colourbox.Width = SwitchWidth

        render_objectbox = New EH_UI_Box(objectbox, EH_Box_Palette.Black, m_Owner.NickName, EH_FontServer.Standard, EH_Box_TextOrientation.Horizontal, 5, 3)
        render_colourbox = New EH_UI_Box(colourbox, EH_Box_Palette.White, 5, 3)
        render_colourbox.AddOutputGrip(OutputGrip.Y)
    End Sub

    Public Overrides Sub Render(ByVal iCanvas As EH_Canvas, ByVal iChannel As EH_CanvasChannel)
        Select Case iChannel
            Case EH_CanvasChannel.Objects
                GenerateUIData()
                ' Only the Objects channel draws; the name box reflects selection and the colour
                ' box shows the owner's current SwatchColour.
                render_objectbox.RenderToDevice(iCanvas.Graphics, Selected)
                render_colourbox.RenderToDevice(iCanvas.Graphics, m_Owner.SwatchColour)
        End Select
    End Sub

End Class
End Namespace
