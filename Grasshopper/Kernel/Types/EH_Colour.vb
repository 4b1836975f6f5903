Imports System.Drawing
Imports Grasshopper.Kernel
Imports GH_IO.Serialization
Imports Grasshopper.Kernel.Expressions
Imports System.ComponentModel
Imports RMA.OpenNURBS

Namespace Kernel.Types
#Region "Colour"
  Partial Public Class EH_Colour : Inherits EH_Goo

#Region "Constructor"
    ''' <summary>
    ''' Initialize a default colour
    ''' </summary>
    Public Sub New()
      ' Color.Empty is the "no value" state that IsValid reports as invalid.
      Me.m_col = System.Drawing.Color.Empty
    End Sub
    ''' <summary>
    ''' Initialize a colour based on a known instance
    ''' </summary>
    ''' <param name="nColour">Initial value</param>
    Public Sub New(ByVal nColour As Color)
      ' Color is a structure, so the new instance holds its own copy and later edits to either
      ' side do not affect the other.
      Me.m_col = nColour
    End Sub
    ''' <summary>
    ''' Initialize a colour based on a known instance
    ''' </summary>
    ''' <param name="nColour">Initial value</param>
    ''' <param name="bIncludeAlpha">If false, the colour is fully opaque</param>
    Public Sub New(ByVal nColour As IOnColor, ByVal bIncludeAlpha As Boolean)
      ' A Nothing nColour throws here, unlike Set, which ignores Nothing.
      If bIncludeAlpha Then
        Me.m_col = Color.FromArgb(nColour.Alpha, nColour.Red, nColour.Green, nColour.Blue)
      Else
        ' Alpha is forced to 255, so the source alpha is discarded.
        Me.m_col = Color.FromArgb(255, nColour.Red, nColour.Green, nColour.Blue)
      End If
    End Sub
    ''' <summary>
    ''' Initialize a colour from channel values
    ''' </summary>
    ''' <param name="nR">Initial value of red, in [0;255]</param>
    ''' <param name="nG">Initial value of green, in [0;255]</param>
    ''' <param name="nB">Initial value of blue, in [0;255]</param>
    ''' <param name="nA">Initial value of alpha, in [0;255], will default to 255</param>
    Public Sub New(ByVal nR As Integer, ByVal nG As Integer, ByVal nB As Integer, Optional ByVal nA As Integer = 255)
      ' Color.FromArgb throws an ArgumentException for any channel outside [0;255]; unlike the R,
      ' G, B and A setters, nothing is clipped here.
      Me.m_col = System.Drawing.Color.FromArgb(nA, nR, nG, nB)
    End Sub
    ''' <summary>
    ''' Initialize a colour from channel values
    ''' </summary>
    ''' <param name="nR">Initial value of red, in [0;1]</param>
    ''' <param name="nG">Initial value of green, in [0;1]</param>
    ''' <param name="nB">Initial value of blue, in [0;1]</param>
    ''' <param name="nA">Initial value of alpha, in [0;1], will default to 1.0</param>
    Public Sub New(ByVal nR As Double, ByVal nG As Double, ByVal nB As Double, Optional ByVal nA As Double = 1.0)
      ' Each channel is scaled by 255 and rounded by Convert.ToInt32, which rounds halves to even:
      ' 0.5 gives 127.5, which becomes 128. Inputs outside [0;1] give channels outside [0;255],
      ' and FromArgb then throws.
      Me.m_col = System.Drawing.Color.FromArgb(Convert.ToInt32(nA * 255), Convert.ToInt32(nR * 255), Convert.ToInt32(nG * 255), Convert.ToInt32(nB * 255))
    End Sub
#End Region

    ''' <summary>
    ''' Copy the channels of another colour
    ''' </summary>
    ''' <param name="iOther">Colour to copy, nothing happens if it is Nothing</param>
    Public Sub [Set](ByVal iOther As IOnColor)
      ' Nothing leaves the current colour unchanged.
      If iOther Is Nothing Then Return
      m_col = Color.FromArgb(iOther.Alpha, iOther.Red, iOther.Green, iOther.Blue)
    End Sub

#Region "Duplication"
    ''' <summary>
    ''' Duplicate override, returns an EH_Colour.
    ''' </summary>
    ''' <returns>A deeply copied duplicate of this object</returns>
    Public Overrides Function Duplicate() As IEH_Goo
      Return DuplicateColour()
    End Function
    ''' <summary>
    ''' Duplicate the colour
    ''' </summary>
    ''' <returns>Deep copy of colour</returns>
    Public Function DuplicateColour() As EH_Colour
      ' Copies through the widening operator; because Color is a structure, the duplicate shares
      ' no state with this instance.
      Return New EH_Colour(CType(Me, Color))
    End Function
#End Region

#Region "Casts"
    ''' <summary>
    ''' Implicit cast from Grasshopper.Kernel.Types.EH_Colour to System.Drawing.Color.
    ''' </summary>
    ''' <param name="in">Source for cast.</param>
    ''' <returns>Value data if succesful. If the source is Nothing, the default will be System.Drawing.Color.Empty</returns>
    Public Shared Widening Operator CType(ByVal [in] As EH_Colour) As System.Drawing.Color
      ' A Nothing source becomes Color.Empty, which IsValid treats as invalid.
      If ([in] Is Nothing) Then Return System.Drawing.Color.Empty
      Return [in].Value
    End Operator

    ''' <summary>
    ''' Emit a proxy
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function EmitProxy() As IEH_GooProxy
      Return New EH_ColourProxy(Me)
    End Function
#End Region

#Region "Public properties"
    ''' <summary>
    ''' Sets and retrieves the current value from this Colour
    ''' </summary>
    Public Property Value() As Color
      Get
        Return m_col
      End Get
      Set(ByVal value_ As Color)
        m_col = value_
      End Set
    End Property
    ''' <summary>
    ''' The getter builds a new OnColor on every call. The setter copies all four channels,
    ''' including alpha, and throws if val is Nothing.
    ''' </summary>
    Public Property OnColor() As RMA.OpenNURBS.OnColor
      Get
        Return New RMA.OpenNURBS.OnColor(m_col)
      End Get
      Set(ByVal val As RMA.OpenNURBS.OnColor)
        m_col = Color.FromArgb(val.Alpha, val.Red, val.Green, val.Blue)
      End Set
    End Property
    ''' <summary>
    ''' Clip [i] in the range [0;255] (inclusive)
    ''' </summary>
    ''' <param name="i">Value to clip</param>
    ''' <returns><See cref="Math.Min">Math.Min</See>(<see cref="Math.Max">Math.Max</see>(i, 0), 255)</returns>
    Protected Function Clip(ByVal i As Integer) As Integer
      ' Examples: 300 becomes 255 and -5 becomes 0, so the channel setters below never throw for
      ' range.
      Return Math.Min(Math.Max(i, 0), 255)
    End Function
    ''' <summary>
    ''' Red channel
    ''' </summary>
    Public Property R() As Integer
      Get
        Return Me.m_col.R
      End Get
      Set(ByVal value_ As Integer)
        ' Each channel setter rebuilds the whole colour, because Color is immutable. The other
        ' three channels are carried over unchanged.
        Me.m_col = Color.FromArgb(Me.m_col.A, Clip(value_), Me.m_col.G, Me.m_col.B)
      End Set
    End Property
    ''' <summary>
    ''' Green channel
    ''' </summary>
    Public Property G() As Integer
      Get
        Return Me.m_col.G
      End Get
      Set(ByVal value_ As Integer)
        Me.m_col = Color.FromArgb(Me.m_col.A, Me.m_col.R, Clip(value_), Me.m_col.B)
      End Set
    End Property
    ''' <summary>
    ''' Blue channel
    ''' </summary>
    Public Property B() As Integer
      Get
        Return Me.m_col.B
      End Get
      Set(ByVal value_ As Integer)
        Me.m_col = Color.FromArgb(Me.m_col.A, Me.m_col.R, Me.m_col.G, Clip(value_))
      End Set
    End Property
    ''' <summary>
    ''' Alpha channel
    ''' </summary>
    Public Property A() As Integer
      Get
        Return Me.m_col.A
      End Get
      Set(ByVal value_ As Integer)
        Me.m_col = Color.FromArgb(Clip(value_), Me.m_col.R, Me.m_col.G, Me.m_col.B)
      End Set
    End Property

    ''' <summary>
    ''' Slice the colour by channel: 0 is red, 1 is green, 2 is blue and 3 is alpha.
    ''' </summary>
    ''' <param name="index">Index of the channel.</param>
    ''' <returns>The amount of the channel in [0;1], or 0 if the index is invalid.</returns>
    Default Public Property Channel(ByVal index As Integer) As Double
      Get
        ' Worked number: a channel of 128 reads as 128 * (1/255), about 0.502.
        Static fInv255 As Double = 1.0 / 255.0
        If index = 0 Then
          Return m_col.R * fInv255
        ElseIf index = 1 Then
          Return m_col.G * fInv255
        ElseIf index = 2 Then
          Return m_col.B * fInv255
        ElseIf index = 3 Then
          Return m_col.A * fInv255
        Else
          ' After the assert the getter falls through and returns the Double default of 0.
          ASSERT_Util.ASSERT(False, "Invalid colour channel index")
        End If
      End Get
      Set(ByVal value As Double)
        If index = 0 Then
          ' Goes through the clipping R setter, so 1.2 gives 306, which is clipped to 255, and a
          ' negative value gives 0.
          R = Convert.ToInt32(value * 255)
        ElseIf index = 1 Then
          G = Convert.ToInt32(value * 255)
        ElseIf index = 2 Then
          B = Convert.ToInt32(value * 255)
        ElseIf index = 3 Then
          A = Convert.ToInt32(value * 255)
        Else
          ASSERT_Util.ASSERT(False, "Invalid colour channel index")
        End If
      End Set
    End Property

    ''' <summary>
    ''' Simple redirection for Hue
    ''' </summary>
    ''' <returns></returns>
    Public Function GetHue() As Single
      Return Me.m_col.GetHue()
    End Function
    ''' <summary>
    ''' Simple redirection for Saturation
    ''' </summary>
    ''' <returns></returns>
    Public Function GetSaturation() As Single
      Return Me.m_col.GetSaturation()
    End Function
    ''' <summary>
    ''' Simple redirection for Brightness
    ''' </summary>
    ''' <returns></returns>
    Public Function GetBrightness() As Single
      Return Me.m_col.GetBrightness()
    End Function
#End Region

#Region "Preconditions"
    ''' <summary>
    ''' Check that this colour isn't empty
    ''' </summary>
    ''' <returns>True if this colour is not empty</returns>
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        ' Color equality also compares the named and empty state, so Color.FromArgb(0, 0, 0, 0) is
        ' still valid; only Color.Empty itself is not.
        Return Not (m_col = Color.Empty)
      End Get
    End Property

#End Region

#Region "Verbose description"
    ''' <summary>
    ''' Override that returns value as R,G,B,A
    ''' </summary>
    ''' <returns>String representation of colour</returns>
    Public Overrides Function ToString() As String
      Return EH_DataConverter.FormatColour(Me.Value)
    End Function
    ''' <summary>
    ''' Description of this colour.
    ''' </summary>
    ''' <returns>"A 32bit, ARGB colour"</returns>
    Public Overrides ReadOnly Property TypeDescription() As String
      Get
        Return "A 32bit, ARGB colour"
      End Get
    End Property
    ''' <summary>
    ''' Name of colour
    ''' </summary>
    ''' <returns>"Colour"</returns>
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Colour"
      End Get
    End Property
#End Region

#Region "Casting"
    ''' <summary>
    ''' Simple value assignment switcher on the eType
    ''' </summary>
    ''' <param name="source">Commonly simple value that can be assigned to our m_value</param>
    ''' <returns>True if source was succesfully assigned to internal structures, false if no suitable conversion was found</returns>
    Public Overrides Function CastFrom(ByVal source As Object) As Boolean
      ' Whether m_col changes when the conversion fails depends on EH_DataConverter.ToColor.
      Return EH_DataConverter.ToColor(source, m_col)
    End Function
    ''' <summary>
    ''' A colour can be cast to a System.Drawing.Color or to an OnColor.
    ''' </summary>
    ''' <typeparam name="T">Type to cast to</typeparam>
    ''' <param name="target">Reference to target type</param>
    ''' <returns>True if the cast succeeded, false if it failed</returns>
    Public Overrides Function CastTo(Of T)(ByRef target As T) As Boolean

      ' IsAssignableFrom also matches when T is Object, so an Object target receives the Color and
      ' never reaches the OnColor branch.
      If GetType(T).IsAssignableFrom(EH_TypeLib.t_color) Then
        target = CType(CObj(m_col), T)
        Return True
      ElseIf GetType(T).IsAssignableFrom(EH_TypeLib.t_on_color) Then
        target = CType(CObj(OnColor), T)
        Return True
      End If

      Return False
    End Function
#End Region

#Region "I/O"
    ''' <summary>
    ''' Read data
    ''' </summary>
    ''' <param name="iReader"></param>
    ''' <returns></returns>
    Public Overrides Function Read_WRM(ByVal iReader As Grasshopper.Archive.IEH_ArchiveReader) As Boolean
      ' Must stay paired with Write_WRM: one colour is read in the same position it was written.
      m_col = iReader.ReadColor
      Return True
    End Function
    ''' <summary>
    ''' Write data
    ''' </summary>
    ''' <param name="iWriter"></param>
    ''' <returns></returns>
    Public Overrides Function Write_WRM(ByVal iWriter As Grasshopper.Archive.IEH_ArchiveWriter) As Boolean
      iWriter.WriteColor(m_col)
      Return True
    End Function


    Public Overrides Function Write(ByVal writer As GH_IWriter) As Boolean
      ' The "color" key must match Read; renaming it stops existing files from loading this value.
      writer.SetDrawingColor("color", m_col)
      Return True
    End Function

    Public Overrides Function Read(ByVal reader As GH_IReader) As Boolean
      m_col = reader.GetDrawingColor("color")
      Return True
    End Function
#End Region

    ''' <summary>
    ''' Proxy for EH_Colour
    ''' </summary>
    Public Class EH_ColourProxy : Inherits Types.EH_GooProxy(Of EH_Colour)
      Public Sub New(ByVal Value As EH_Colour)
        MyBase.New(Value)
      End Sub

      Public Overrides ReadOnly Property IsParsable() As Boolean
        Get
          Return True
        End Get
      End Property

      Public Overrides Function FromString(ByVal [in] As String) As Boolean
        Dim col As Color
        ' The parse goes into a local variable, so on failure m_owner keeps its old colour.
        If EH_DataConverter.ToColor(([in]), col) Then
          Me.m_owner.Value = col
          Return True
        Else
          Return False
        End If
      End Function

      ''' <summary>
      ''' RefreshProperties.All makes the grid re-read every property, since changing one view also
      ''' changes the channels and the other views.
      ''' </summary>
      <Description("The integer representation of this colour"), Category("Colour"), DisplayName("Integer"), RefreshProperties(RefreshProperties.All)> _
      Public Property ARGB_Integer() As Integer
        Get
          Return Me.m_owner.Value.ToArgb()
        End Get
        Set(ByVal value_ As Integer)
          ' FromArgb(Integer) takes alpha from the top byte. Opaque colours are therefore
          ' negative, for example opaque red is &HFFFF0000, which is -65536.
          m_owner.Value = Color.FromArgb(value_)
          ' Every setter in this proxy clears m_userstring after changing the value; a new setter
          ' should do the same.
          m_userstring = String.Empty
        End Set
      End Property

      <Description("The colour itself"), Category("Colour"), RefreshProperties(RefreshProperties.All)> _
      Public Property Colour() As Color
        Get
          Return Me.m_owner.Value
        End Get
        Set(ByVal value_ As Color)
          Me.m_owner.Value = value_
          m_userstring = String.Empty
        End Set
      End Property

      <Description("The amount of red"), Category("Channels"), RefreshProperties(RefreshProperties.All)> _
      Public Property [Red]() As Integer
        Get
          Return CInt(Me.m_owner.R)
        End Get
        Set(ByVal value_ As Integer)
          Dim nA As Integer = value_
          ' Clamps to [0;255] before FromArgb, so typed values out of range never throw.
          nA = Math.Max(nA, 0)
          nA = Math.Min(nA, 255)
          m_owner.Value = Color.FromArgb(CInt(m_owner.A), nA, CInt(m_owner.G), CInt(m_owner.B))
          m_userstring = String.Empty
        End Set
      End Property

      <Category("Channels"), Description("The amount of green"), RefreshProperties(RefreshProperties.All)> _
      Public Property Green() As Integer
        Get
          Return CInt(Me.m_owner.G)
        End Get
        Set(ByVal value_ As Integer)
          Dim nA As Integer = value_
          nA = Math.Max(nA, 0)
          nA = Math.Min(nA, 255)
          m_owner.Value = Color.FromArgb(CInt(m_owner.A), CInt(m_owner.R), nA, CInt(m_owner.B))
          m_userstring = String.Empty
        End Set
      End Property

      <Category("Channels"), Description("The amount of blue"), RefreshProperties(RefreshProperties.All)> _
      Public Property Blue() As Integer
        Get
          Return CInt(Me.m_owner.B)
        End Get
        Set(ByVal value_ As Integer)
          Dim nA As Integer = value_
          nA = Math.Max(nA, 0)
          nA = Math.Min(nA, 255)
          m_owner.Value = Color.FromArgb(CInt(m_owner.A), CInt(m_owner.R), CInt(m_owner.G), nA)
          m_userstring = String.Empty
        End Set
      End Property

      <Category("Channels"), Description("The amount of transparency"), RefreshProperties(RefreshProperties.All)> _
      Public Property Alpha() As Integer
        Get
          Return CInt(Me.m_owner.A)
        End Get
        Set(ByVal value_ As Integer)
          Dim nA As Integer = value_
          nA = Math.Max(nA, 0)
          nA = Math.Min(nA, 255)
          m_owner.Value = Color.FromArgb(nA, CInt(m_owner.R), CInt(m_owner.G), CInt(m_owner.B))
          m_userstring = String.Empty
        End Set
      End Property

    End Class

  End Class
#End Region

End Namespace
