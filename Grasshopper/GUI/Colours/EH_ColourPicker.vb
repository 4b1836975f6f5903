' Implements a colour-picker control that keeps one colour as three normalised parameters u, v, w
' plus an alpha byte, and reads them either as RGB or as HSV depending on the mode. A pseudo-3D
' box drawn from the corner points A to H frames a movable colour square: w slides the square
' along the box depth, while u and v place the pivot inside it. Mouse handlers, the three channel
' sliders and SetColour all write u, v, w or alpha, then repaint and raise ColourChanged. Dragging
' raises dynamic events and releasing raises a semipermanent one. The chosen mode is stored in the
' settings server and read back on construction.
Option Strict Off


#Region "Using directives"
Imports System.ComponentModel
Imports System.Timers
Imports System.Drawing.Drawing2D
Imports System.Math
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing

Imports RMA.OpenNURBS

Imports Grasshopper.GUI

#End Region

Namespace GUI.Colours

Partial Public Class EH_ColourPicker
    Inherits UserControl

    ''' <summary>
    ''' Packs the colour stored as original together with the colour currently derived from u, v, w
    ''' and alpha, so listeners get both the starting point and the live value in one event.
    ''' </summary>
    Public Sub OnColourChanged(ByVal nType As EH_ColourPickerEventType)
        Dim myArgs As New EH_ColourPickerEventArgs(m_Original, Colour, nType)
        RaiseEvent ColourChanged(Me, myArgs)
    End Sub

#Region "Constructors"
    ''' <summary>
    ''' InitializeComponent must run first because SetMode, reached through LoadStickyUserSettings,
    ''' writes to the labels and sliders it creates. The three-slot parameter array must exist
    ''' before anything reads u, v or w.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        m_ColorParam = New Single(2) {}
        LoadStickyUserSettings()
    End Sub
    ''' <summary>
    ''' Applies the shared text-rendering default to every child control once the control is loaded.
    ''' </summary>
    Private Sub EH_ColourPicker_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Call EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)
    End Sub
    ''' <summary>
    ''' Restores the last mode written by the mode buttons in MouseDown, defaulting to "RGB". Any
    ''' other stored string matches neither case, so mode and labels stay as they were.
    ''' </summary>
    Protected Sub LoadStickyUserSettings()
        Dim sMode As String = Plugin.EH_InstanceServer.SettingsServer.GetValue("ColourPicker.Mode", "RGB")
        Select Case sMode
        Case "RGB" : SetMode(EH_ColourPickerMode.RGB)
        Case "HSV" : SetMode(EH_ColourPickerMode.HSV)
        End Select
    End Sub

#End Region

#Region "Members"
    ''' <summary>
    ''' Holds u, v, w in slots 0 to 2, each kept in 0..1 by the mouse setters. RGB reads them as G,
    ''' 1-R and B; HSV reads them as 1-S, 1-V and H.
    ''' </summary>
    Protected m_ColorParam() As Single
    ''' <summary>
    ''' Decides how u, v, w are interpreted. Change it only through SetMode, which also relabels and
    ''' rescales the sliders.
    ''' </summary>
    Protected m_Mode As EH_ColourPickerMode
    ''' <summary>
    ''' Set only when SetColour is called with bSetOriginal. It is painted in the left swatch and
    ''' restored by clicking that swatch.
    ''' </summary>
    Protected m_Original As Color
    ''' <summary>
    ''' 0 is fully transparent and 255 opaque. The alpha bar maps 0 to its top and 255 to its
    ''' bottom.
    ''' </summary>
    Protected m_Alpha As Byte    'Channel 4
#End Region

#Region "Properties"
    Public Property FieldSize() As Integer
        Get
            Return m_FieldSize
        End Get
        Set(ByVal value As Integer)
            m_FieldSize = value
        End Set
    End Property
    ''' <summary>
    ''' The oblique depth of the box is a quarter of the square side, rounded by Convert.ToInt32.
    ''' For example, FieldSize 150 gives 37.5, which rounds to the even value 38.
    ''' </summary>
    Public ReadOnly Property FieldDepth() As Integer
        Get
            Return Convert.ToInt32(m_FieldSize * 0.25)
        End Get
    End Property
    ''' <summary>
    ''' Top-left origin of the whole box drawing. Every corner point A to H, and so every field
    ''' rectangle, is measured from it.
    ''' </summary>
    Protected m_FieldOffset As Size
    Public Property FieldOffset() As Size
        Get
            Return m_FieldOffset
        End Get
        Set(ByVal value As Size)
            m_FieldOffset = value
        End Set
    End Property
    Protected m_FieldSize As Integer

    ''' <summary>
    ''' Size is a structure, so these setters change the Width and Height of the stored field
    ''' directly rather than of a copy.
    ''' </summary>
    Public Property FieldOffsetX() As Integer
        Get
            Return m_FieldOffset.Width
        End Get
        Set(ByVal value As Integer)
            m_FieldOffset.Width = value
        End Set
    End Property
    Public Property FieldOffsetY() As Integer
        Get
            Return m_FieldOffset.Height
        End Get
        Set(ByVal value As Integer)
            m_FieldOffset.Height = value
        End Set
    End Property

#End Region

#Region "Modes"


    Public ReadOnly Property Mode() As EH_ColourPickerMode
        Get
            Return m_Mode
        End Get
    End Property
    ''' <summary>
    ''' Only relabels and rescales the sliders. It does not convert u, v, w, so a caller that
    ''' switches mode must keep the colour itself, as MouseDown does by reading Colour before the
    ''' switch and calling SetColour after it.
    ''' </summary>
    Public Sub SetMode(ByVal nMode As EH_ColourPickerMode)
        m_Mode = nMode

        Select Case nMode
        Case EH_ColourPickerMode.RGB
            lblChannel1.Text = "R"
            lblChannel2.Text = "G"
            lblChannel3.Text = "B"

            sldChannel1.Min = 0
            sldChannel1.Max = 255
            sldChannel1.NumericFormat = "##0"
            sldChannel1.DisplayFormat = "{0}"

            sldChannel2.Min = 0
            sldChannel2.Max = 255
            sldChannel2.NumericFormat = "##0"

            sldChannel3.Min = 0
            sldChannel3.Max = 255
            sldChannel3.NumericFormat = "##0"

        ' Hue runs 0..360 and is shown in degrees, while saturation and value stay in 0..1 with
        ' two decimals. ParseChannelSliders divides and inverts these back into w, u and v.
        Case EH_ColourPickerMode.HSV
            lblChannel1.Text = "H"
            lblChannel2.Text = "S"
            lblChannel3.Text = "V"

            sldChannel1.Min = 0
            sldChannel1.Max = 360
            sldChannel1.NumericFormat = "##0"
            sldChannel1.DisplayFormat = "{0}°"

            sldChannel2.Min = 0
            sldChannel2.Max = 1
            sldChannel2.NumericFormat = "0.00"

            sldChannel3.Min = 0
            sldChannel3.Max = 1
            sldChannel3.NumericFormat = "0.00"

        End Select


    End Sub
    ''' <summary>
    ''' Hides or shows the slider table. DesiredSize adds the table height only while it is visible.
    ''' </summary>
    Public Property ChannelSliders() As Boolean
        Get
            Return tblSliderControls.Visible
        End Get
        Set(ByVal value As Boolean)
            tblSliderControls.Visible = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Width ends 10 px past the alpha bar. Height ends 20 px below the swatch row, plus the slider
    ''' table when it is shown.
    ''' </summary>
    Public ReadOnly Property DesiredSize() As Size
        Get
            Dim nWidth As Integer
            Dim nHeight As Integer

            nWidth = Me.AlphaField.Right + 10
            nHeight = Me.OriginalColourField.Bottom + 20

            If Me.ChannelSliders Then
                nHeight += Me.tblSliderControls.Height
            End If

            Return New Size(nWidth, nHeight)
        End Get
    End Property

#Region "Accessibility"
    ''' <summary>
    ''' No range check is made here. The mouse setters clamp to 0..1 before writing, and the drawing
    ''' code assumes that range.
    ''' </summary>
    Public Property u() As Single
        Get
            Return m_ColorParam(0)
        End Get
        Set(ByVal value As Single)
            m_ColorParam(0) = value
        End Set
    End Property
    Public Property v() As Single
        Get
            Return m_ColorParam(1)
        End Get
        Set(ByVal value As Single)
            m_ColorParam(1) = value
        End Set
    End Property
    Public Property w() As Single
        Get
            Return m_ColorParam(2)
        End Get
        Set(ByVal value As Single)
            m_ColorParam(2) = value
        End Set
    End Property
    ''' <summary>
    ''' Writing this does not repaint. Callers follow it with SetChannelSliders and Refresh, as the
    ''' mouse handlers do.
    ''' </summary>
    Public Property Alpha() As Byte
        Get
            Return m_Alpha
        End Get
        Set(ByVal value As Byte)
            m_Alpha = value
        End Set
    End Property

    ''' <summary>
    ''' In RGB mode the four corner colours already carry red and blue through v and w. Blending
    ''' them by u and then v works out to R = 255(1-v), G = 255u and B = 255w. For example, u 0.5, v
    ''' 0 and w 0 give about (255, 128, 0).
    ''' </summary>
    Public ReadOnly Property Colour() As Color
        Get
            If Me.m_Mode = EH_ColourPickerMode.RGB Then
                'Perform RGB Blending!
                Dim A, B, C, cLL, cLR, cUL, cUR As Color
                cLL = Col_LL
                cLR = Col_LR
                cUL = Col_UL
                cUR = Col_UR

                ' A and B are the bottom and top edges blended across by u. C then runs from the
                ' top edge at v 0 to the bottom edge at v 1, matching the pivot, which draws v
                ' downwards from the top.
                A = BlendColours(cLL, cLR, u)
                B = BlendColours(cUL, cUR, u)
                C = BlendColours(B, A, v)

                Return C
            Else
                'Perform HSV Blending!
                Dim R, G, B As Double
                ' w is the hue in 0..1, and u and v are inverted so the left and top edges of the
                ' square show full saturation and full value. Alpha is added here because HSV2RGB
                ' returns only colour.
                HSV2RGB(w, 1 - u, 1 - v, R, G, B)
                Return Color.FromArgb(m_Alpha, Convert.ToInt32(255 * R), Convert.ToInt32(255 * G), Convert.ToInt32(255 * B))
            End If
        End Get
    End Property
    ''' <summary>
    ''' Encodes a colour into u, v, w and alpha for the current mode. It is the inverse of the
    ''' Colour property, give or take rounding, and it also pushes the new values into the sliders.
    ''' </summary>
    Public Sub SetColour(ByVal C As Color, ByVal bSetOriginal As Boolean)
        Dim R, G, B As Single

        If (bSetOriginal) Then
            m_Original = C
        End If

        Me.Alpha = C.A
        R = C.R / 255.0F
        G = C.G / 255.0F
        B = C.B / 255.0F
        Dim H, S, V As Double
        ' Inverse of the RGB blend, for example colour (255, 128, 0) gives u 0.502, v 0 and w 0.
        If Me.Mode = EH_ColourPickerMode.RGB Then
            Me.u = G
            Me.v = 1 - R
            Me.w = B
        Else
            ' For greys RGB2HSV returns hue 0 and saturation 0, so a grey lands on the right edge
            ' of a red square.
            RGB2HSV(R, G, B, H, S, V)
            Me.w = Convert.ToSingle(H)
            Me.u = 1 - Convert.ToSingle(S)
            Me.v = 1 - Convert.ToSingle(V)
        End If

        Me.SetChannelSliders()
    End Sub

#End Region

#Region "Layout"

#Region "Coordinates"
    ''' <summary>
    ''' The eight points form an oblique box. A, B, E and F are the front face with A at the bottom
    ''' left, and C, D, G and H are the same corners pushed right and up by FieldDepth. For example,
    ''' offset (0, 0) and size 100 give A (0, 125), B (100, 125), E (0, 25) and H (25, 0).
    ''' </summary>
    Protected ReadOnly Property A() As Point
        Get
            Return New Point(Me.FieldOffsetX, Me.FieldOffsetY + Me.FieldDepth + Me.FieldSize)
        End Get
    End Property
    Protected ReadOnly Property B() As Point
        Get
            Return New Point(Me.FieldOffsetX + Me.FieldSize, Me.FieldOffsetY + Me.FieldDepth + Me.FieldSize)
        End Get
    End Property
    Protected ReadOnly Property C() As Point
        Get
            Return New Point(Me.FieldOffsetX + Me.FieldSize + Me.FieldDepth, Me.FieldOffsetY + Me.FieldSize)
        End Get
    End Property
    Protected ReadOnly Property D() As Point
        Get
            Return New Point(Me.FieldOffsetX + Me.FieldDepth, Me.FieldOffsetY + Me.FieldSize)
        End Get
    End Property
    Protected ReadOnly Property E() As Point
        Get
            Return New Point(Me.FieldOffsetX, Me.FieldOffsetY + Me.FieldDepth)
        End Get
    End Property
    Protected ReadOnly Property F() As Point
        Get
            Return New Point(Me.FieldOffsetX + Me.FieldSize, Me.FieldOffsetY + Me.FieldDepth)
        End Get
    End Property
    Protected ReadOnly Property G() As Point
        Get
            Return New Point(Me.FieldOffsetX + Me.FieldSize + Me.FieldDepth, Me.FieldOffsetY)
        End Get
    End Property
    Protected ReadOnly Property H() As Point
        Get
            Return New Point(Me.FieldOffsetX + Me.FieldDepth, Me.FieldOffsetY)
        End Get
    End Property

#End Region

#Region "Colour Space"
    ''' <summary>
    ''' In RGB mode the corner colours form a cube: red rises from A to E, green grows from A to B,
    ''' and blue grows from the front face to the back face. Black sits at A and white at G.
    ''' </summary>
    Protected ReadOnly Property Col_A() As Color
        Get
            If Me.m_Mode = EH_ColourPickerMode.RGB Then
                Return Color.FromArgb(m_Alpha, Color.Black)
            Else
                Return Color.FromArgb(m_Alpha, Color.Black)
            End If
        End Get
    End Property
    Protected ReadOnly Property Col_B() As Color
        Get
            If Me.m_Mode = EH_ColourPickerMode.RGB Then
                Return Color.FromArgb(m_Alpha, 0, 255, 0)
            Else
                Return Color.FromArgb(m_Alpha, Color.Black)
            End If
        End Get
    End Property
    Protected ReadOnly Property Col_C() As Color
        Get
            If Me.m_Mode = EH_ColourPickerMode.RGB Then
                Return Color.FromArgb(m_Alpha, Color.Cyan)
            Else
                Return Color.FromArgb(m_Alpha, Color.Black)
            End If
        End Get
    End Property
    Protected ReadOnly Property Col_D() As Color
        Get
            If Me.m_Mode = EH_ColourPickerMode.RGB Then
                Return Color.FromArgb(m_Alpha, Color.Blue)
            Else
                Return Color.FromArgb(m_Alpha, Color.Black)
            End If
        End Get
    End Property

    Protected ReadOnly Property Col_E() As Color
        Get
            If Me.m_Mode = EH_ColourPickerMode.RGB Then
                Return Color.FromArgb(m_Alpha, Color.Red)
            Else
                Return Color.FromArgb(m_Alpha, Color.Red)
            End If
        End Get
    End Property
    Protected ReadOnly Property Col_F() As Color
        Get
            If Me.m_Mode = EH_ColourPickerMode.RGB Then
                Return Color.FromArgb(m_Alpha, Color.Yellow)
            Else
                Return Color.FromArgb(m_Alpha, Color.White)
            End If
        End Get
    End Property
    Protected ReadOnly Property Col_G() As Color
        Get
            If Me.m_Mode = EH_ColourPickerMode.RGB Then
                Return Color.FromArgb(m_Alpha, Color.White)
            Else
                Return Color.FromArgb(m_Alpha, Color.White)
            End If
        End Get
    End Property
    Protected ReadOnly Property Col_H() As Color
        Get
            If Me.m_Mode = EH_ColourPickerMode.RGB Then
                Return Color.FromArgb(m_Alpha, Color.Magenta)
            Else
                Return Color.FromArgb(m_Alpha, Color.Red)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Each edge colour blends its front and back corners by w. In RGB this makes the blue channel
    ''' of all four square corners equal to 255w.
    ''' </summary>
    Protected ReadOnly Property Col_LL() As Color
        Get
            If Me.m_Mode = EH_ColourPickerMode.RGB Then
                Return Me.BlendColours(Col_A, Col_D, w)
            Else
                Return Color.FromArgb(m_Alpha, Color.Black)
            End If
        End Get
    End Property
    Protected ReadOnly Property Col_LR() As Color
        Get
            If Me.m_Mode = EH_ColourPickerMode.RGB Then
                Return Me.BlendColours(Col_B, Col_C, w)
            Else
                Return Color.FromArgb(m_Alpha, Color.Black)
            End If
        End Get
    End Property
    Protected ReadOnly Property Col_UL() As Color
        Get
            If Me.m_Mode = EH_ColourPickerMode.RGB Then
                Return Me.BlendColours(Col_E, Col_H, w)
            Else
                ' The top-left corner of the HSV square is the pure hue at full saturation and
                ' value. The top-right is white and the bottom edge black, which together build
                ' the S/V gradient.
                Dim R, G, B As Double
                HSV2RGB(w, 1, 1, R, G, B)
                Return Color.FromArgb(Me.m_Alpha, Convert.ToInt32(R * 255), Convert.ToInt32(G * 255), Convert.ToInt32(B * 255))

            End If
        End Get
    End Property
    Protected ReadOnly Property Col_UR() As Color
        Get
            If Me.m_Mode = EH_ColourPickerMode.RGB Then
                Return Me.BlendColours(Col_F, Col_G, w)
            Else
                Return Color.FromArgb(m_Alpha, Color.White)
            End If
        End Get
    End Property


    ''' <summary>
    ''' Linear interpolation per channel, including alpha. For example, black to blue at t 0.4 gives
    ''' blue 0 + 0.4 × 255 = 102.
    ''' </summary>
    Public Function BlendColours(ByVal cA As Color, ByVal cB As Color, ByVal t As Single) As Color
        Dim R, G, B, A As Single
        ' Widening the first operand to Integer makes the difference signed, so a channel that
        ' falls, such as 255 to 0, gives -255 instead of a Byte result.
        R = cA.R + t * (Convert.ToInt32(cB.R) - cA.R)
        G = cA.G + t * (Convert.ToInt32(cB.G) - cA.G)
        B = cA.B + t * (Convert.ToInt32(cB.B) - cA.B)
        A = cA.A + t * (Convert.ToInt32(cB.A) - cA.A)

        ' The clamp keeps values of t outside 0..1 from producing channel values that
        ' Color.FromArgb rejects.
        R = Math.Max(R, 0) : R = Math.Min(R, 255)
        G = Math.Max(G, 0) : G = Math.Min(G, 255)
        B = Math.Max(B, 0) : B = Math.Min(B, 255)
        A = Math.Max(A, 0) : A = Math.Min(A, 255)

        Return Color.FromArgb(Convert.ToInt32(A), Convert.ToInt32(R), Convert.ToInt32(G), Convert.ToInt32(B))
    End Function
    Public Function AverageColours(ByVal cA As Color, ByVal cB As Color) As Color
        Return BlendColours(cA, cB, 0.5)
    End Function
    ''' <summary>
    ''' Plain four-way mean per channel. DrawColourField uses it as the centre colour of the
    ''' gradient, where a bilinear blend equals exactly that mean.
    ''' </summary>
    Public Function AverageColours(ByVal cA As Color, ByVal cB As Color, ByVal cC As Color, ByVal cD As Color) As Color
        Dim R, G, B, A As Single
        ' Widening the first term makes the four-byte sum Integer arithmetic, since it can reach
        ' 1020.
        R = 0.25 * (Convert.ToInt32(cA.R) + cB.R + cC.R + cD.R)
        G = 0.25 * (Convert.ToInt32(cA.G) + cB.G + cC.G + cD.G)
        B = 0.25 * (Convert.ToInt32(cA.B) + cB.B + cC.B + cD.B)
        A = 0.25 * (Convert.ToInt32(cA.A) + cB.A + cC.A + cD.A)

        R = Math.Max(R, 0) : R = Math.Min(R, 255)
        G = Math.Max(G, 0) : G = Math.Min(G, 255)
        B = Math.Max(B, 0) : B = Math.Min(B, 255)
        A = Math.Max(A, 0) : A = Math.Min(A, 255)
        Return Color.FromArgb(Convert.ToInt32(A), Convert.ToInt32(R), Convert.ToInt32(G), Convert.ToInt32(B))
    End Function
#End Region

    Public Function GetColourFieldRegion() As Rectangle
        Return Me.ColourField
    End Function

    ''' <summary>
    ''' The square slides from the front-face corner E towards the back corner H as w goes from 0 to
    ''' 1. Because H is depth right and depth up of E, one offset serves both axes. For example,
    ''' depth 25 and w 0.4 move it 10 px right and 10 px up.
    ''' </summary>
    Protected ReadOnly Property ColourField() As Rectangle
        Get
            Dim pA, pH As Point
            Dim nRange As Integer

            pA = Me.E
            pH = Me.H
            ' Convert.ToInt32 rounds to the nearest integer, so the square moves in whole pixels
            ' while w stays continuous.
            nRange = Convert.ToInt32(Me.w * (pH.X - pA.X))

            Return New Rectangle(pA.X + nRange, pA.Y - nRange, Me.FieldSize, Me.FieldSize)
        End Get
    End Property
    ''' <summary>
    ''' The grip's top-left corner is the square's bottom-right corner, which lies exactly on the
    ''' B-to-C edge at parameter w. SetColourGrip projects the mouse onto that same edge.
    ''' </summary>
    Protected ReadOnly Property ColourFieldGrip() As Rectangle
        Get
            Dim R As Rectangle = Me.ColourField
            R.X = R.Right
            R.Y = R.Bottom
            R.Width = 9
            R.Height = 9

            Return R
        End Get
    End Property
    ''' <summary>
    ''' The pivot is u and v scaled over the square, so u 0.5 and v 0.25 on a 100 px square land 50
    ''' px right of and 25 px below its top-left corner.
    ''' </summary>
    Protected ReadOnly Property ColourFieldPivot() As Point
        Get
            Dim X, Y As Single

            With Me.ColourField
                X = .X + u * .Width
                Y = .Y + v * .Height
            End With

            Return New Point(Convert.ToInt32(X), Convert.ToInt32(Y))
        End Get
    End Property

    ''' <summary>
    ''' A 13 px wide bar placed 20 px right of the box's rightmost corner and as tall as the square.
    ''' DesiredSize and the mode buttons align to its right edge.
    ''' </summary>
    Protected ReadOnly Property AlphaField() As Rectangle ' Channel 4!
        Get
            Dim pH As Point
            pH = Me.G
            Return New Rectangle(pH.X + 20, pH.Y, 13, Me.FieldSize)
        End Get
    End Property
    ''' <summary>
    ''' The 9 px grip travels from 2 px below the bar top down to 2 px above the bottom. For
    ''' example, height 100 and alpha 255 give an offset of 87.
    ''' </summary>
    Protected ReadOnly Property AlphaGrip() As Rectangle
        Get
            Dim py As Integer

            With Me.AlphaField
                ' The division uses a Single literal so alpha/255 is fractional rather than being
                ' truncated.
                py = Convert.ToInt32((.Height - 13) * (Me.Alpha / 255.0F))
                Return New Rectangle(.X + 2, .Y + 2 + py, 9, 9)
            End With
        End Get
    End Property


    ''' <summary>
    ''' The original-colour swatch sits 10 px under the front-bottom corner A. The new-colour swatch
    ''' sits directly right of it.
    ''' </summary>
    Protected ReadOnly Property OriginalColourField() As Rectangle
        Get
            Dim pA As Point = Me.A
            Return New Rectangle(pA.X, pA.Y + 10, 20, 20)
        End Get
    End Property
    Protected ReadOnly Property NewColourField() As Rectangle
        Get
            Dim R As Rectangle = Me.OriginalColourField
            R.Offset(R.Width, 0)
            Return R
        End Get
    End Property
    ''' <summary>
    ''' The two mode buttons sit side by side on the swatch row, with the HSV button flush with the
    ''' right edge of the alpha bar.
    ''' </summary>
    Protected ReadOnly Property RGBModeField() As Rectangle
        Get
            Dim R As Rectangle = Me.HSVModeField()
            R.Offset(-R.Width, 0)
            Return R
        End Get
    End Property
    Protected ReadOnly Property HSVModeField() As Rectangle
        Get
            Dim R As Rectangle = Me.OriginalColourField()
            Dim S As Rectangle = Me.AlphaField()
            R.X = S.Right - R.Width
            Return R
        End Get
    End Property

#End Region

#Region "Colourspace Conversions"
    ''' <summary>
    ''' Hue comes out in 0..1 rather than degrees, with S and V also in 0..1. It returns False for
    ''' black, white and greys, setting hue and saturation to 0 while V still gets cmax.
    ''' </summary>
    Public Function RGB2HSV(ByVal R As Double, ByVal G As Double, ByVal B As Double, ByRef H As Double, ByRef S As Double, ByRef V As Double) As Boolean


        Dim cmin, cmax, delta As Double

        cmin = Me.Lowest(R, G, B)
        cmax = Me.Highest(R, G, B)


        V = cmax
        delta = cmax - cmin
        ' cmin = 1 means all channels are 1, which is white, so hue and saturation are undefined.
        If ((cmax = 0) OrElse (cmin = 1)) Then
            S = 0
            H = 0
            Return False
        End If

        ' Equal channels mean grey. The check also keeps the divisions below from dividing by
        ' zero.
        If ((delta = 0)) Then
            S = 0
            H = 0
            Return False
        End If

        S = (delta / cmax)

        ' The sector offset depends on which channel is largest. For example, (1, 0.5, 0) has red
        ' largest and gives (0.5 - 0) / 1 = 0.5, which is 30 degrees after dividing by 6.
        If (R = cmax) Then
            H = 0 + (G - B) / delta
        Else

            If (G = cmax) Then
                H = 2 + (B - R) / delta
            Else
                H = 4 + (R - G) / delta
            End If
        End If

        ' Scales sixths of the hue circle to 0..1. When red is largest and blue exceeds green the
        ' value is negative. For example, (1, 0, 0.5) gives -0.0833, which wraps to 0.9167.
        H = H / 6.0

        If (H < 0.0) Then
            H = H + 1
        End If

        Return True
    End Function
    ''' <summary>
    ''' Standard sector conversion with H in 0..1. For example, H 0.0833, S 1 and V 1 give i 0,
    ''' fPart 0.5, p 0 and t 0.5, so R 1, G 0.5 and B 0.
    ''' </summary>
    Public Function HSV2RGB(ByVal H As Double, ByVal S As Double, ByVal V As Double, ByRef R As Double, ByRef G As Double, ByRef B As Double) As Boolean

        If (S = 0) Then
            R = V : G = V : B = V
            Return True
        End If

        ' A hue of exactly 1 is the same as 0. Wrapping it keeps i within 0..5.
        If (H >= 1.0) Then H = 0.0

        Dim i As Integer
        Dim fPart, p, q, t As Double

        ' Floor followed by Convert.ToInt32 gives the sector 0..5 for hues in 0..1. fPart is the
        ' position inside that sector.
        i = Convert.ToInt32(Floor(H * 6.0))
        fPart = H * 6.0 - i
        p = V * (1 - S)
        q = V * (1 - S * fPart)
        t = V * (1 - S * (1 - fPart))
        Select Case i
        Case 0
            R = V
            G = t
            B = p
        Case 1
            R = q
            G = V
            B = p
        Case 2
            R = p
            G = V
            B = t
        Case 3
            R = p
            G = q
            B = V
        Case 4
            R = t
            G = p
            B = V
        ' Sector 5, magenta back to red, is handled here as the default case.
        Case Else
            R = V : G = p : B = q
        End Select

        Return True
    End Function


    Protected Function Lowest(ByVal A As Double, ByVal B As Double, ByVal C As Double) As Double
        Dim D As Double
        D = Math.Min(A, B)
        D = Math.Min(D, C)

        Return D
    End Function
    Protected Function Highest(ByVal A As Double, ByVal B As Double, ByVal C As Double) As Double
        Dim D As Double
        D = Math.Max(A, B)
        D = Math.Max(D, C)

        Return D
    End Function

#End Region

#Region "Draw"
    ''' <summary>
    ''' All painting happens here instead of in OnPaint. Layers go from back to front: the shaded
    ''' box, the colour square and alpha bar, the swatches, the mode buttons, then the outline and
    ''' pivot cross.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim B As New SolidBrush(Me.BackColor)

        ' Only the invalidated clip area is cleared to BackColor, and the layers after it redraw
        ' everything.
        e.Graphics.SmoothingMode = SmoothingMode.None
        e.Graphics.FillRectangle(B, e.ClipRectangle)
        B.Dispose()

        Me.DrawSpaceBackGround(e)
        Me.DrawColourField(e)
        Me.DrawDefaultFields(e)
        Me.DrawModeFields(e)
        Me.DrawSpaceForeGround(e)

        ' The sliders are child controls over the painted area, so they are refreshed after the
        ' background to stay on top.
        Me.sldChannel1.Refresh()
        Me.sldChannel2.Refresh()
        Me.sldChannel3.Refresh()

    End Sub
    ''' <summary>
    ''' Shades the box hexagon with a path gradient that is darkest at D, the hidden back-bottom
    ''' corner, and fades towards E. Dashed lines then mark the three edges that meet at D.
    ''' </summary>
    Private Sub DrawSpaceBackGround(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim BRUSH As Drawing2D.PathGradientBrush
        Dim cLL, cL, cM, cR As Color
        Dim pA, pB, pC, pD, pE, pF, pG As Point
        Dim pthBoundary As Drawing2D.GraphicsPath
        Dim pntCenter As Point
        Dim pn, pDashed As Pen

        pn = New Pen(Color.FromArgb(100, Color.Black), 1)
        pDashed = New Pen(Color.FromArgb(100, Color.Black), 1) : pDashed.DashPattern = New Single() {2, 2}

        pA = Me.A
        pB = Me.B
        pC = Me.C
        pD = Me.D
        pE = Me.E
        ' The locals pF and pG hold corners G and H, not F and G. The hexagon outline is therefore
        ' A, B, C, G, H, E.
        pF = Me.G
        pG = Me.H
        cLL = Color.FromArgb(0, Color.Black)
        cL = Color.FromArgb(20, Color.Black)
        cM = Color.FromArgb(50, Color.Black)
        cR = Color.FromArgb(100, Color.Black)

        pthBoundary = New Drawing2D.GraphicsPath
        pthBoundary.AddLines(New Point() {pA, pB, pC, pF, pG, pE})
        pthBoundary.CloseAllFigures()


        ' Surround colours pair with the six outline points in order, from alpha 20 at A up to 100
        ' at C and down to 0 at E.
        BRUSH = New Drawing2D.PathGradientBrush(New Point() {pA, pB, pC, pF, pG, pE})
        BRUSH.SurroundColors = New Color() {cL, cM, cR, cM, cL, cLL}

        pntCenter = pD
        BRUSH.CenterPoint = pntCenter
        BRUSH.CenterColor = cR

        e.Graphics.FillPath(BRUSH, pthBoundary)

        e.Graphics.SmoothingMode = SmoothingMode.None
        ' The horizontal and vertical dashed edges are drawn without antialiasing. The diagonal
        ' D-to-A edge uses high quality so it looks smooth.
        e.Graphics.DrawLine(pDashed, pD, pC)
        e.Graphics.DrawLine(pDashed, pD, pG)
        e.Graphics.SmoothingMode = SmoothingMode.HighQuality
        e.Graphics.DrawLine(pDashed, pD, pA)

        pn.Dispose()
        pDashed.Dispose()
        BRUSH.Dispose()
        pthBoundary.Dispose()

    End Sub
    ''' <summary>
    ''' Draws the colour square for the current mode, its resize grip and the alpha bar with its
    ''' grip. The checkerboard sits underneath wherever transparency must show.
    ''' </summary>
    Private Sub DrawColourField(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim R1 As Rectangle
        Dim HatchFill1 As HatchBrush
        Dim RR2 As Rectangle
        Dim pth As Drawing2D.GraphicsPath


        e.Graphics.SmoothingMode = SmoothingMode.None

        R1 = Me.ColourField
        RR2 = Me.ColourFieldGrip
        pth = New Drawing2D.GraphicsPath
        ' Two small grey triangles in opposite corners of the grip square point along the diagonal
        ' it is dragged on.
        pth.AddLines(New Point() {New Point(RR2.Left + 2, RR2.Bottom - 1), _
                                  New Point(RR2.Left + 2, RR2.Bottom - 5), _
                                  New Point(RR2.Left + 5, RR2.Bottom - 1)})
        pth.CloseAllFigures()
        pth.AddLines(New Point() {New Point(RR2.Right - 1, RR2.Top + 2), _
                                  New Point(RR2.Right - 1, RR2.Top + 5), _
                                  New Point(RR2.Right - 4, RR2.Top + 2)})
        pth.CloseAllFigures()


        'Draw Alpha bitmap.... urgh.

        If m_Alpha < 255 Then
            ' The checkerboard shows through only when the colour is translucent. Anchoring the
            ' rendering origin to the square keeps the pattern fixed to it as w moves it.
            HatchFill1 = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.LargeCheckerBoard, Color.White, Color.LightGray)
            e.Graphics.RenderingOrigin = R1.Location
            e.Graphics.FillRectangle(HatchFill1, R1)
            HatchFill1.Dispose()
        End If

        ' In RGB a four-point path gradient approximates the bilinear blend of the corner colours.
        ' The surround colours list the corners in the same order as the points: bottom-left,
        ' bottom-right, top-right, top-left.
        If Me.m_Mode = EH_ColourPickerMode.RGB Then
            Dim pA, pB, pC, pD, pC1 As Point
            Dim cA, cB, cC, cD, cC1 As Color
            'Draw Colourfield
            pA = New Point(R1.Left, R1.Bottom)
            pB = New Point(R1.Right, R1.Bottom)
            pC = New Point(R1.Right, R1.Top)
            pD = New Point(R1.Left, R1.Top)
            ' The centre point gets the mean of the corners because a path gradient would
            ' otherwise use its own centre colour.
            pC1 = New Point((R1.Left + R1.Right) \ 2, (R1.Top + R1.Bottom) \ 2)
            cA = Col_LL
            cB = Col_LR
            cC = Col_UR
            cD = Col_UL
            cC1 = AverageColours(cA, cB, cC, cD)

            Dim TwoDBrush As PathGradientBrush = New PathGradientBrush(New Point() {pA, pB, pC, pD})
            TwoDBrush.SurroundColors = New System.Drawing.Color() {cA, cB, cC, cD}
            TwoDBrush.CenterPoint = pC1
            TwoDBrush.CenterColor = cC1

            e.Graphics.FillRectangle(TwoDBrush, R1)
            TwoDBrush.Dispose()

        Else

            ' In HSV the square is two layers: a horizontal ramp from pure hue to white, then a
            ' vertical ramp from transparent to black on top of it. Together they give saturation
            ' across and value down.
            Dim gb1, gb2 As LinearGradientBrush
            gb1 = New LinearGradientBrush(R1, Col_UL, Col_UR, LinearGradientMode.Horizontal)
            gb2 = New LinearGradientBrush(R1, Color.FromArgb(0, Color.Black), Col_LL, LinearGradientMode.Vertical)

            e.Graphics.FillRectangle(gb1, R1)
            e.Graphics.FillRectangle(gb2, R1)

            gb1.Dispose()
            gb2.Dispose()

        End If
        ' The frame is drawn last so neither gradient covers the edge.
        e.Graphics.DrawRectangle(Pens.Black, R1)


        e.Graphics.FillRectangle(Brushes.White, RR2)
        e.Graphics.FillPath(Brushes.Gray, pth)
        e.Graphics.DrawRectangle(Pens.Black, RR2)

        'Draw Alpha!
        Dim R3, R4 As Rectangle
        Dim gbAlpha As Drawing2D.LinearGradientBrush

        ' The alpha bar always gets a checkerboard, then a ramp from transparent at the top to
        ' opaque black at the bottom, matching how AlphaGrip and SetAlphaPivot map alpha.
        R3 = Me.AlphaField
        HatchFill1 = New HatchBrush(HatchStyle.LargeCheckerBoard, Color.White, Color.LightGray)
        gbAlpha = New LinearGradientBrush(R3, Color.FromArgb(0, Color.Black), Color.Black, LinearGradientMode.Vertical)
        e.Graphics.RenderingOrigin = New Point(R3.Location.X + 1, R3.Location.Y + 1)

        e.Graphics.FillRectangle(HatchFill1, R3)
        e.Graphics.FillRectangle(gbAlpha, R3)
        e.Graphics.DrawRectangle(Pens.Black, R3)

        R4 = Me.AlphaGrip
        e.Graphics.FillRectangle(Brushes.White, R4)
        e.Graphics.DrawRectangle(Pens.Black, R4)

        HatchFill1.Dispose()
        gbAlpha.Dispose()
        pth.Dispose()
    End Sub

    ''' <summary>
    ''' The left swatch shows m_Original and the right swatch shows the live Colour, so the two can
    ''' be compared side by side.
    ''' </summary>
    Private Sub DrawDefaultFields(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim R1 As Rectangle = Me.OriginalColourField
        Dim R2 As Rectangle = Me.NewColourField
        Me.DrawColourSquare(R1, m_Original, e.Graphics)
        Me.DrawColourSquare(R2, Me.Colour, e.Graphics)

    End Sub
    ''' <summary>
    ''' Highlights the button of the active mode, then draws both mode icons at their natural size
    ''' over the two button rectangles.
    ''' </summary>
    Private Sub DrawModeFields(ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim R1 As Rectangle = Me.RGBModeField
        Dim R2 As Rectangle = Me.HSVModeField
        Dim SB As SolidBrush
        Dim ip As Bitmap
        Dim pn As Pen

        SB = New SolidBrush(Color.FromArgb(150, 120, 120, 220))
        pn = New Pen(Color.FromArgb(50, 50, 150))
        Select Case Me.Mode
        Case EH_ColourPickerMode.RGB
            ' Shrinking by one pixel keeps the outline drawn by DrawRectangle inside the same 20
            ' px cell as the fill.
            R1.Width = R1.Width - 1
            R1.Height = R1.Height - 1
            e.Graphics.FillRectangle(SB, R1)
            e.Graphics.DrawRectangle(pn, R1)
        Case EH_ColourPickerMode.HSV
            R2.Width = R2.Width - 1
            R2.Height = R2.Height - 1
            e.Graphics.FillRectangle(SB, R2)
            e.Graphics.DrawRectangle(pn, R2)
        End Select

        ip = My.Resources.RGB_Colour_Mode
        e.Graphics.DrawImage(ip, R1.X, R1.Y, ip.Width, ip.Height)
        ip = My.Resources.HSV_Colour_Mode
        e.Graphics.DrawImage(ip, R2.X, R2.Y, ip.Width, ip.Height)

        SB.Dispose()
        pn.Dispose()
    End Sub
    ''' <summary>
    ''' Checkerboard first so a translucent colour is visible. Then a white inner frame and a black
    ''' outer frame, each with a small corner triangle, are drawn at the bottom right.
    ''' </summary>
    Private Sub DrawColourSquare(ByVal rec As Rectangle, ByVal fillColour As Color, ByVal gfx As Graphics)
        Dim HB As HatchBrush
        Dim SB As SolidBrush

        gfx.SmoothingMode = SmoothingMode.None
        HB = New HatchBrush(HatchStyle.LargeCheckerBoard, Color.White, Color.LightGray)
        SB = New SolidBrush(fillColour)
        gfx.FillRectangle(HB, rec)
        gfx.FillRectangle(SB, rec)

        ' Inflating by -1 and then by 1 restores the rectangle, so the black frame lies one pixel
        ' outside the white one.
        rec.Inflate(-1, -1)
        gfx.SmoothingMode = SmoothingMode.None
        gfx.DrawRectangle(Pens.White, rec)
        gfx.SmoothingMode = SmoothingMode.HighQuality
        gfx.FillPolygon(Brushes.White, New PointF() {New PointF(rec.Right - 3.5F, rec.Bottom), New PointF(rec.Right, rec.Bottom - 3.5F), New PointF(rec.Right, rec.Bottom)})

        rec.Inflate(1, 1)
        gfx.SmoothingMode = SmoothingMode.None
        gfx.DrawRectangle(Pens.Black, rec)
        gfx.SmoothingMode = SmoothingMode.HighQuality
        gfx.FillPolygon(Brushes.Black, New PointF() {New PointF(rec.Right - 3.2F, rec.Bottom), New PointF(rec.Right, rec.Bottom - 3.2F), New PointF(rec.Right, rec.Bottom)})

        HB.Dispose()
        SB.Dispose()

    End Sub

    ''' <summary>
    ''' Draws the box outline over the colour square and then the pivot cross. The cross is four
    ''' small white bars around the pivot that leave a 3 px gap at its centre, so the picked colour
    ''' stays visible.
    ''' </summary>
    Private Sub DrawSpaceForeGround(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim R1, R2, R3, R4 As Rectangle
        Dim pn, pd, pw As Pen

        pn = New Pen(Color.Black, 1)
        pd = New Pen(Color.FromArgb(100, Color.Black), 1)
        pw = New Pen(Color.FromArgb(100, Color.Black), 1) : pw.DashPattern = New Single() {2, 2}

        e.Graphics.SmoothingMode = SmoothingMode.None
        ' Solid outer silhouette. The front-face edges E-F-B and the F-G edge are drawn
        ' translucent because they pass across the interior.
        e.Graphics.DrawLines(pn, New Point() {Me.A, Me.B, Me.C, Me.G, Me.H, Me.E, Me.A})

        e.Graphics.DrawLines(pd, New Point() {Me.E, Me.F, Me.B})

        e.Graphics.SmoothingMode = SmoothingMode.HighQuality
        e.Graphics.DrawLine(pn, Me.B, Me.C)
        e.Graphics.DrawLine(pd, Me.F, Me.G)
        e.Graphics.DrawLine(pn, Me.E, Me.H)

        ' Each bar starts 3 px from the pivot and is 5 px long.
        Dim nPivot As Point = Me.ColourFieldPivot
        R1 = New Rectangle(nPivot.X - 1, nPivot.Y - 8, 2, 5)
        R2 = New Rectangle(nPivot.X - 8, nPivot.Y - 1, 5, 2)
        R3 = New Rectangle(nPivot.X - 1, nPivot.Y + 3, 2, 5)
        R4 = New Rectangle(nPivot.X + 3, nPivot.Y - 1, 5, 2)

        e.Graphics.SmoothingMode = SmoothingMode.None
        e.Graphics.FillRectangle(Brushes.White, R1)
        e.Graphics.FillRectangle(Brushes.White, R2)
        e.Graphics.FillRectangle(Brushes.White, R3)
        e.Graphics.FillRectangle(Brushes.White, R4)

        e.Graphics.DrawRectangle(Pens.Black, R1)
        e.Graphics.DrawRectangle(Pens.Black, R2)
        e.Graphics.DrawRectangle(Pens.Black, R3)
        e.Graphics.DrawRectangle(Pens.Black, R4)

        pn.Dispose()
        pd.Dispose()
        pw.Dispose()
    End Sub

    ''' <summary>
    ''' Leaving this empty keeps the base class from painting over the drawing done in
    ''' OnPaintBackground.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        'Do nothing. Don't touch this. Ever!
        'Call Base.OnPaint() if you want to draw something on top of the colour field!
    End Sub
    ''' <summary>
    ''' Forces a full repaint because the background fill in OnPaintBackground uses BackColor.
    ''' </summary>
    Private Sub EH_ColourPicker_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Refresh()
    End Sub
    Private Sub EH_ColourPicker_ClientSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Refresh()
    End Sub

#End Region

#Region "Mouse Interaction"

    ''' <summary>
    ''' Projects the mouse onto the B-to-C depth edge and clamps the parameter to 0..1 to get w. It
    ''' returns False when w is unchanged, so the caller can skip the repaint and the event.
    ''' </summary>
    Private Function SetColourGrip(ByVal nPt As Point) As Boolean
        Dim L As OnLine
        Dim A As On3dPoint
        Dim B As On3dPoint
        Dim P As On3dPoint
        Dim t As Double

        ' The OpenNURBS line and point types work in three dimensions, so screen points are given
        ' z 0.
        A = New On3dPoint(Me.B.X, Me.B.Y, 0)
        B = New On3dPoint(Me.C.X, Me.C.Y, 0)
        P = New On3dPoint(nPt.X, nPt.Y, 0)
        t = 0.0

        L = New OnLine(A, B)
        ' t is passed by reference and receives the line parameter of the closest point. The clamp
        ' limits the result to the segment itself.
        L.ClosestPointTo(P, t)
        t = Math.Max(t, 0.0) : t = Math.Min(t, 1.0)

        ' The comparison is made before the narrowing to Single.
        If w = t Then Return False
        Me.w = Convert.ToSingle(t)
        SetChannelSliders()
        Return True

    End Function
    ''' <summary>
    ''' Maps the mouse into the square and clamps u and v to 0..1, so dragging outside pins the
    ''' pivot to the nearest edge. For example, x 30 px right of a 100 px square's left edge gives u
    ''' 0.3.
    ''' </summary>
    Private Function SetColourPivot(ByVal nPt As Point) As Boolean
        Dim R As Rectangle
        Dim dU, dV As Double

        R = Me.ColourField

        ' / between Integers is floating division in Visual Basic, so these ratios are fractional.
        dU = (nPt.X - R.X) / R.Width
        dV = (nPt.Y - R.Y) / R.Height


        dU = Math.Max(dU, 0.0) : dU = Math.Min(dU, 1.0)
        dV = Math.Max(dV, 0.0) : dV = Math.Min(dV, 1.0)

        ' A drag inside the same pixel, or along an edge it is pinned to, reports no change, and
        ' MouseMove then skips the repaint and the event.
        If (u = dU AndAlso v = dV) Then Return False
        u = Convert.ToSingle(dU)
        v = Convert.ToSingle(dV)
        Me.SetChannelSliders()
        Return True
    End Function
    ''' <summary>
    ''' Converts the mouse height on the alpha bar into an alpha byte, with the top giving 0 and the
    ''' bottom 255.
    ''' </summary>
    Private Function SetAlphaPivot(ByVal nPt As Point) As Boolean
        Dim R As Rectangle
        Dim nAlpha As Double
        R = Me.AlphaField
        ' Trimming 6 px at each end lines the usable range up with the grip centres. For example,
        ' a 100 px bar maps a click 50 px down to (50 - 6) / 88 = 0.5, which is 127.5 and rounds
        ' to 128.
        R.Y = R.Y + 6 : R.Height = R.Height - 12

        nAlpha = (nPt.Y - R.Y) / R.Height
        nAlpha = Math.Max(nAlpha, 0.0) : nAlpha = Math.Min(nAlpha, 1.0)
        nAlpha = nAlpha * 255

        Dim bAlp As Byte
        ' Clamping above keeps the value within 0..255, so Convert.ToByte cannot overflow.
        bAlp = Convert.ToByte(nAlpha)
        If (Me.Alpha = bAlp) Then Return False

        Me.Alpha = bAlp
        Me.SetChannelSliders()
        Return True
    End Function
    ''' <summary>
    ''' Writes u, v, w out as channel values on the scale SetMode gave each slider. It is the
    ''' inverse of ParseChannelSliders.
    ''' </summary>
    Private Sub SetChannelSliders()
        Select Case m_Mode
        Case EH_ColourPickerMode.RGB
            sldChannel1.Value = (1 - v) * 255
            sldChannel2.Value = (u) * 255
            sldChannel3.Value = (w) * 255
        Case EH_ColourPickerMode.HSV
            sldChannel1.Value = (w) * 360
            sldChannel2.Value = (1 - u)
            sldChannel3.Value = (1 - v)
        End Select
    End Sub

    ''' <summary>
    ''' Reads the sliders back into u, v, w for the current mode, reversing the scaling and
    ''' inversion done in SetChannelSliders. For example, hue 90 gives w 0.25.
    ''' </summary>
    Private Sub ParseChannelSliders()
        Select Case m_Mode
        Case EH_ColourPickerMode.RGB
            u = sldChannel2.ValueF / 255
            v = 1 - sldChannel1.ValueF / 255
            w = sldChannel3.ValueF / 255
        Case EH_ColourPickerMode.HSV
            u = (1 - sldChannel2.ValueF)
            v = (1 - sldChannel3.ValueF)
            w = sldChannel1.ValueF / 360
        End Select
    End Sub

    ''' <summary>
    ''' Hit-tests the left press against the mode buttons, the original swatch, the resize grip, the
    ''' colour square and a widened alpha bar, in that order. A drag flag is set for whichever one
    ''' starts a drag.
    ''' </summary>
    Private Sub EH_ColourPicker_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

        ' Raises GotFocus for listeners without actually moving keyboard focus.
        If (Not Me.Focused) Then
            Dim objArgs As New System.EventArgs
            Me.InvokeGotFocus(Me, objArgs)
        End If

        Select Case e.Button
        Case Windows.Forms.MouseButtons.Left
            ' Clicking the button of the mode already active does nothing.
            If (Me.RGBModeField.Contains(e.Location)) Then
                Dim C As Color
                If Me.Mode = EH_ColourPickerMode.RGB Then Return
                ' The colour must be read under the old mode before SetMode. Afterwards the same
                ' u, v, w would be read as a different colour, and SetColour then re-encodes it
                ' for the new mode.
                C = Colour()
                Me.SetMode(EH_ColourPickerMode.RGB)
                Me.SetColour(C, False)
                Me.SetChannelSliders()
                ' The mode is persisted only outside the designer.
                If Not Me.DesignMode Then Plugin.EH_InstanceServer.SettingsServer.SetValue("ColourPicker.Mode", "RGB")
                Me.Refresh()

            ElseIf (Me.HSVModeField.Contains(e.Location)) Then
                Dim C As Color
                If Me.Mode = EH_ColourPickerMode.HSV Then Return
                C = Colour()
                Me.SetMode(EH_ColourPickerMode.HSV)
                Me.SetColour(C, False)
                Me.SetChannelSliders()
                If Not Me.DesignMode Then Plugin.EH_InstanceServer.SettingsServer.SetValue("ColourPicker.Mode", "HSV")
                Me.Refresh()

            ElseIf (Me.OriginalColourField.Contains(e.Location)) Then
                ' Restoring the original counts as both a live and a final change, so both event
                ' types are raised.
                Me.SetColour(m_Original, False)
                Me.Refresh()
                Me.OnColourChanged(EH_ColourPickerEventType.dynamic)
                Me.OnColourChanged(EH_ColourPickerEventType.semipermanent)

            ElseIf (Me.ColourFieldGrip.Contains(e.Location)) Then
                ' Pressing the grip changes nothing until the mouse moves, because only MouseMove
                ' calls SetColourGrip.
                Me.m_bDragGrip = True
            ElseIf (Me.ColourField.Contains(e.Location)) Then
                ' A press in the square moves the pivot at once and raises a dynamic event. The
                ' final semipermanent event waits for MouseUp.
                Me.SetColourPivot(e.Location)
                Me.Refresh()
                Me.OnColourChanged(EH_ColourPickerEventType.dynamic)
                Me.m_bDragPivot = True
            ElseIf (Rectangle.Inflate(Me.AlphaField, 5, 5).Contains(e.Location)) Then
                Me.SetAlphaPivot(e.Location)
                Me.Refresh()
                Me.OnColourChanged(EH_ColourPickerEventType.dynamic)
                Me.m_bDragAlpha = True
            End If
        End Select
    End Sub
    ''' <summary>
    ''' Continues whichever drag MouseDown started. The setters return False for unchanged values,
    ''' which avoids repaints and events when the mouse moves without changing the colour.
    ''' </summary>
    Private Sub EH_ColourPicker_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If (e.Button = MouseButtons.Left) Then
            If (Me.m_bDragGrip) Then
                If (Not Me.SetColourGrip(e.Location)) Then Return
                Me.Refresh()
                Me.OnColourChanged(EH_ColourPickerEventType.dynamic)
            ElseIf (Me.m_bDragPivot) Then
                If (Not Me.SetColourPivot(e.Location)) Then Return
                Me.Refresh()
                Me.OnColourChanged(EH_ColourPickerEventType.dynamic)
            ElseIf (Me.m_bDragAlpha) Then
                If (Not Me.SetAlphaPivot(e.Location)) Then Return
                Me.Refresh()
                Me.OnColourChanged(EH_ColourPickerEventType.dynamic)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Raises exactly one semipermanent event at the end of any drag, then clears all three drag
    ''' flags.
    ''' </summary>
    Private Sub EH_ColourPicker_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If (m_bDragAlpha Or m_bDragGrip Or m_bDragPivot) Then OnColourChanged(EH_ColourPickerEventType.semipermanent)
        m_bDragPivot = False
        m_bDragGrip = False
        m_bDragAlpha = False
    End Sub


    ''' <summary>
    ''' At most one of these is set at a time, by MouseDown. Clearing them in MouseUp ends the drag.
    ''' </summary>
    Protected m_bDragPivot As Boolean
    Protected m_bDragGrip As Boolean
    Protected m_bDragAlpha As Boolean

    ''' <summary>
    ''' A focused slider is reported as focus on the picker itself.
    ''' </summary>
    Private Sub sldChannel1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles sldChannel1.GotFocus
        Me.InvokeGotFocus(Me, New System.EventArgs)
    End Sub

    Private Sub sldChannel2_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles sldChannel2.GotFocus
        Me.InvokeGotFocus(Me, New System.EventArgs)
    End Sub

    Private Sub sldChannel3_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles sldChannel3.GotFocus
        Me.InvokeGotFocus(Me, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' bIntermediate separates slider changes still in progress, which raise dynamic events, from
    ''' final ones, which raise semipermanent events, matching the mouse drag pattern.
    ''' </summary>
    Private Sub sldChannel1_ValueChanged(ByVal sender As EH_Slider, ByVal nValue As Double, ByVal bIntermediate As Boolean) Handles sldChannel1.ValueChanged
        Call ParseChannelSliders()
        Me.Refresh()

        If bIntermediate Then
            Me.OnColourChanged(EH_ColourPickerEventType.dynamic)
        Else
            Me.OnColourChanged(EH_ColourPickerEventType.semipermanent)
        End If
    End Sub
    Private Sub sldChannel2_ValueChanged(ByVal sender As EH_Slider, ByVal nValue As Double, ByVal bIntermediate As Boolean) Handles sldChannel2.ValueChanged
        Call ParseChannelSliders()
        Me.Refresh()

        If bIntermediate Then
            Me.OnColourChanged(EH_ColourPickerEventType.dynamic)
        Else
            Me.OnColourChanged(EH_ColourPickerEventType.semipermanent)
        End If
    End Sub
    Private Sub sldChannel3_ValueChanged(ByVal sender As EH_Slider, ByVal nValue As Double, ByVal bIntermediate As Boolean) Handles sldChannel3.ValueChanged
        Call ParseChannelSliders()
        Me.Refresh()

        If bIntermediate Then
            Me.OnColourChanged(EH_ColourPickerEventType.dynamic)
        Else
            Me.OnColourChanged(EH_ColourPickerEventType.semipermanent)
        End If
    End Sub

    ''' <summary>
    ''' Keeps the labels and sliders enabled or disabled together with the picker.
    ''' </summary>
    Private Sub EH_ColourPicker_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
        'enable/disable all child controls...

        Me.lblChannel1.Enabled = Me.Enabled
        Me.lblChannel2.Enabled = Me.Enabled
        Me.lblChannel3.Enabled = Me.Enabled

        Me.sldChannel1.Enabled = Me.Enabled
        Me.sldChannel2.Enabled = Me.Enabled
        Me.sldChannel3.Enabled = Me.Enabled

    End Sub

#End Region

#Region "Events"
    Public Event ColourChanged(ByVal sender As EH_ColourPicker, ByVal e As EH_ColourPickerEventArgs)
#End Region

End Class
End Namespace
