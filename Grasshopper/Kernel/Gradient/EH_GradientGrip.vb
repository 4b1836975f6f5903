' Represents one stop on a gradient: a position plus two colours, one on each side, so a stop can
' make a hard colour break. When both colours are equal, the stop is smooth. Stops sort by
' position through CompareTo and are saved and loaded through the GH_IO reader and writer. The
' browsable properties (BlendFactor, ColourIn, ColourOut) raise GripChanged so a listener can
' react to edits in a property grid. The hidden Factor, Color and Selected properties write the
' fields without raising any event. Blend supplies per-channel colour interpolation.
Imports GH_IO
Imports GH_IO.Serialization
Imports System.Drawing
Imports System.ComponentModel

Namespace Kernel.Gradient
Public Class EH_GradientGrip
    Implements IComparable(Of EH_GradientGrip)
    Implements GH_ISerializable

#Region "Constructors / Destructors"
    Public Sub New()
    End Sub
    Public Sub New(ByVal nT As Double)
        m_t = nT
    End Sub
    Public Sub New(ByVal nT As Double, ByVal nC As Color)
        m_t = nT
        m_col0 = nC
        m_col1 = nC
    End Sub
    Public Sub New(ByVal nT As Double, ByVal nC0 As Color, ByVal nC1 As Color)
        m_t = nT
        m_col0 = nC0
        m_col1 = nC1
    End Sub
    Public Sub New(ByVal nOther As EH_GradientGrip)
        m_t = nOther.m_t
        m_col0 = nOther.m_col0
        m_col1 = nOther.m_col1
    End Sub
    Public Sub New(ByVal A As EH_GradientGrip, ByVal B As EH_GradientGrip, ByVal f As Double)
        ' Interpolates between two grips. For example, A at 0.2 and B at 0.6 with f = 0.5 gives a
        ' grip at 0.4 with each colour halfway between A's and B's.
        m_t = A.m_t + f * (B.m_t - A.m_t)
        m_col0 = Blend(A.m_col0, B.m_col0, f)
        m_col1 = Blend(A.m_col1, B.m_col1, f)
    End Sub
    Public Function CompareTo(ByVal other As EH_GradientGrip) As Integer Implements System.IComparable(Of EH_GradientGrip).CompareTo
        ' Ordering uses the factor only, and Nothing sorts before any grip.
        If other Is Nothing Then Return 1
        Return m_t.CompareTo(other.m_t)
    End Function
#End Region

#Region "Events"
    Public Event GripChanged(ByVal sender As EH_GradientGrip)
#End Region

#Region "Fields"
    Protected m_selected As Boolean = False
    Protected m_t As Double = 0

    ''' <summary>
    ''' With these defaults, a grip made without colours is a white-to-black hard break.
    ''' </summary>
    Protected m_col0 As Color = Drawing.Color.White
    Protected m_col1 As Color = Drawing.Color.Black
#End Region

#Region "Properties"
    <Browsable(False)> _
    Public Property Selected() As Boolean
        Get
            Return m_selected
        End Get
        Set(ByVal value As Boolean)
            m_selected = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Factor() As Double
        Get
            Return m_t
        End Get
        Set(ByVal value As Double)
            m_t = value
        End Set
    End Property
    <Browsable(False)> _
    Default Public Property Color(ByVal index As Integer) As Color
        Get
            ' Index 0 is the incoming (left) colour and 1 the outgoing (right) colour. Any other
            ' index throws.
            If index = 0 Then Return m_col0
            If index = 1 Then Return m_col1
            Throw New Exception("Gradient Grip color index is out of range")
        End Get
        Set(ByVal value As Color)
            If index = 0 Then m_col0 = value : Exit Property
            If index = 1 Then m_col1 = value : Exit Property
            Throw New Exception("Gradient Grip color index is out of range")
        End Set
    End Property
    <Browsable(False)> _
    Public ReadOnly Property Smooth() As Boolean
        Get
            ' True when there is no colour jump at this grip.
            Return m_col0 = m_col1
        End Get
    End Property

    <DisplayName("Factor"), Description("Controls the distance along the gradient")> _
    Public Property BlendFactor() As Double
        Get
            ' The grid shows the factor rounded to three decimals, though the stored value keeps
            ' full precision.
            Return Math.Round(m_t, 3)
        End Get
        Set(ByVal value As Double)
            ' Clamps to the 0..1 range, so 1.7 becomes 1 and -0.2 becomes 0. An unchanged value
            ' raises no event.
            value = Math.Max(value, 0)
            value = Math.Min(value, 1)
            If m_t = value Then Exit Property

            m_t = value
            RaiseEvent GripChanged(Me)
        End Set
    End Property

    <DisplayName("Colour in"), Description("Gets or sets the colour to the left of the grip"), RefreshProperties(RefreshProperties.All)> _
    Public Property ColourIn() As Color
        Get
            Return m_col0
        End Get
        Set(ByVal value As Color)
            ' Smooth is tested before m_col0 changes, so a smooth grip stays smooth. For example,
            ' if both colours are red and blue is assigned, both become blue. A grip with a break
            ' changes only its incoming colour.
            If Smooth = True Then m_col1 = value
            m_col0 = value
            RaiseEvent GripChanged(Me)
        End Set
    End Property
    <DisplayName("Colour out"), Description("Gets or sets the colour to the right of the grip"), RefreshProperties(RefreshProperties.All)> _
    Public Property ColourOut() As Color
        Get
            Return m_col1
        End Get
        Set(ByVal value As Color)
            ' Changes only the right side, so a smooth grip gains a break when the value differs.
            m_col1 = value
            RaiseEvent GripChanged(Me)
        End Set
    End Property
#End Region


#Region "Helper Functions"
    Private Shared Function Clip255(ByVal v As Int32) As Int32
        If v < 0 Then Return 0
        If v > 255 Then Return 255
        Return v
    End Function
    Private Shared Function Clip255(ByVal v As Double) As Int32
        ' Convert.ToInt32 rounds half to even, so 127.5 becomes 128 and 128.5 also becomes 128.
        If v <= 0.0# Then Return 0
        If v >= 255.0# Then Return 255
        Return Convert.ToInt32(v)
    End Function
    Private Shared Function Clip1(ByVal v As Double) As Double
        If v < 0.0# Then Return 0.0#
        If v > 1.0# Then Return 1.0#
        Return v
    End Function
    Private Shared Function RGB(ByVal R As Int32, ByVal G As Int32, ByVal B As Int32) As Color
        Return Drawing.Color.FromArgb(Clip255(R), Clip255(G), Clip255(B))
    End Function
    Private Shared Function ARGB(ByVal A As Int32, ByVal R As Int32, ByVal G As Int32, ByVal B As Int32) As Color
        Return Drawing.Color.FromArgb(Clip255(A), Clip255(R), Clip255(G), Clip255(B))
    End Function
    Private Shared Function RGB(ByVal R As Double, ByVal G As Double, ByVal B As Double) As Color
        Return Drawing.Color.FromArgb(Clip255(R), Clip255(G), Clip255(B))
    End Function
    Private Shared Function ARGB(ByVal A As Double, ByVal R As Double, ByVal G As Double, ByVal B As Double) As Color
        Return Drawing.Color.FromArgb(Clip255(A), Clip255(R), Clip255(G), Clip255(B))
    End Function
    ''' <summary>
    ''' Linearly interpolates all four channels, alpha included. The ByRef arguments are only read.
    ''' t is not clamped, but ARGB clips each channel to 0..255. For example, R of 100 and 200 at t
    ''' = 0.25 gives 125.
    ''' </summary>
    Public Shared Function Blend(ByRef A As Color, ByRef B As Color, ByRef t As Double) As Color
        Return ARGB(Convert.ToInt32(A.A) + t * (Convert.ToInt32(B.A) - A.A), _
                            Convert.ToInt32(A.R) + t * (Convert.ToInt32(B.R) - A.R), _
                            Convert.ToInt32(A.G) + t * (Convert.ToInt32(B.G) - A.G), _
                            Convert.ToInt32(A.B) + t * (Convert.ToInt32(B.B) - A.B))
    End Function
#End Region

#Region "Input/Output"
    Function Write(ByVal writer As GH_IWriter) As Boolean Implements GH_ISerializable.Write
        ' Both colours share the "color" key and are told apart by index 0 and 1, and Read must
        ' use the same keys.
        writer.SetBoolean("selected", m_selected)
        writer.SetDouble("factor", m_t)
        writer.SetDrawingColor("color", 0, m_col0)
        writer.SetDrawingColor("color", 1, m_col1)

        Return True
    End Function
    Function Read(ByVal reader As GH_IReader) As Boolean Implements GH_ISerializable.Read
        ' Read restores the fields directly, so loading raises no GripChanged.
        m_selected = reader.GetBoolean("selected")
        m_t = reader.GetDouble("factor")
        m_col0 = reader.GetDrawingColor("color", 0)
        m_col1 = reader.GetDrawingColor("color", 1)

        Return True
    End Function
#End Region
End Class
End Namespace
