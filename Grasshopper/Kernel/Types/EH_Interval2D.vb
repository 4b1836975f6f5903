' Stores a two-dimensional numeric domain as four doubles, a start and end bound in U and in V,
' and lets it move through the Grasshopper data system as IEH_Goo. Both bounds of a direction are
' written together, and NaN in either bound marks that direction as unset, which the indexer and
' IsValid both read. Lengths, area and point evaluation are derived from the raw bounds, so a
' reversed direction gives negative results. The nested proxy class edits the same fields of its
' owning interval directly for a property grid. Parsing, formatting and casting are handed to
' EH_DataConverter.
Imports System
Imports System.ComponentModel

Imports Grasshopper.GUI.Base
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Attributes

Imports RMA.OpenNURBS

Namespace Kernel.Types
  Public Class EH_Interval2D
    Implements IEH_Goo

    ''' <summary>
    ''' U start bound. Together with the three fields below it is the whole state; NaN in a pair
    ''' means that direction is unset.
    ''' </summary>
    Protected m_u0 As Double
    Protected m_u1 As Double
    Protected m_v0 As Double
    Protected m_v1 As Double

#Region "constructors"
    Sub New()
      m_u0 = 0.0 : m_u1 = 0.0
      m_v0 = 0.0 : m_v1 = 0.0
    End Sub
    ''' <summary>
    ''' Uses the single interval for both directions, so the result is a square domain, for example
    ''' 0..1 in U and 0..1 in V.
    ''' </summary>
    Sub New(ByVal nInterval As RMA.OpenNURBS.IOnInterval)
      [Set](nInterval, nInterval)
    End Sub
    ''' <summary>
    ''' A null argument skips that direction, and the fields keep their default of 0.
    ''' </summary>
    Sub New(ByVal nU As RMA.OpenNURBS.IOnInterval, ByVal nV As RMA.OpenNURBS.IOnInterval)
      [Set](nU, nV)
    End Sub
    Sub New(ByVal nUMin As Double, ByVal nUMax As Double, ByVal nVMin As Double, ByVal nVMax As Double)
      m_u0 = nUMin : m_u1 = nUMax
      m_v0 = nVMin : m_v1 = nVMax
    End Sub
    Sub New(ByVal nInterval As EH_Interval2D)
      [Set](nInterval)
    End Sub
    ''' <summary>
    ''' Copies all four bounds. A null argument returns without changes.
    ''' </summary>
    Public Sub [Set](ByVal iOther As EH_Interval2D)

      If (iOther Is Nothing) Then Exit Sub

      m_u0 = iOther.m_u0
      m_u1 = iOther.m_u1
      m_v0 = iOther.m_v0
      m_v1 = iOther.m_v1
    End Sub
    ''' <summary>
    ''' Each direction is copied only when its interval is non-null, so one direction can be updated
    ''' while the other is kept.
    ''' </summary>
    Public Sub [Set](ByVal iU As RMA.OpenNURBS.IOnInterval, ByVal iV As RMA.OpenNURBS.IOnInterval)

      If (iU IsNot Nothing) Then
        m_u0 = iU.m_t(0)
        m_u1 = iU.m_t(1)
      End If

      If (iV IsNot Nothing) Then
        m_v0 = iV.m_t(0)
        m_v1 = iV.m_t(1)
      End If

    End Sub
#End Region

#Region "duplication"
    ''' <summary>
    ''' Returns a new instance built through the copy constructor, so later edits to either copy do
    ''' not reach the other.
    ''' </summary>
    Function Duplicate() As IEH_Goo Implements IEH_Goo.Duplicate
      Return DuplicateInterval()
    End Function
    Function DuplicateInterval() As EH_Interval2D
      Return New EH_Interval2D(Me)
    End Function
#End Region

#Region "proxy"
    Public Function EmitProxy() As IEH_GooProxy Implements IEH_Goo.EmitProxy
      Return New EH_Interval2DProxy(Me)
    End Function
#End Region

#Region "properties"
    ''' <summary>
    ''' dir 0 selects U and 1 selects V. The getter returns Nothing when either bound is NaN. The
    ''' setter turns Nothing into a NaN pair, so IsValid then reports False and the getter returns
    ''' Nothing again. Any other dir raises an assert: the getter returns Nothing and the setter
    ''' changes nothing.
    ''' </summary>
    Default Public Property Interval(ByVal dir As Integer) As OnInterval
      Get
        If (dir = 0) Then
          If (Double.IsNaN(m_u0)) OrElse _
             (Double.IsNaN(m_u1)) Then
            Return Nothing
          Else
            Return New OnInterval(m_u0, m_u1)
          End If
        ElseIf (dir = 1) Then
          If (Double.IsNaN(m_v0)) OrElse _
             (Double.IsNaN(m_v1)) Then
            Return Nothing
          Else
            Return New OnInterval(m_v0, m_v1)
          End If
        End If

        ASSERT_Util.ASSERT(False, "Invalid direction specifier: " & dir)
        Return Nothing
      End Get
      Set(ByVal value As OnInterval)
        If (dir = 0) Then
          If (value Is Nothing) Then
            m_u0 = Double.NaN : m_u1 = Double.NaN
          Else
            m_u0 = value.m_t(0) : m_u1 = value.m_t(1)
          End If
        ElseIf (dir = 1) Then
          If (value Is Nothing) Then
            m_v0 = Double.NaN : m_v1 = Double.NaN
          Else
            m_v0 = value.m_t(0) : m_v1 = value.m_t(1)
          End If
        Else
          ASSERT_Util.ASSERT(False, "Invalid direction specifier: " & dir)
        End If
      End Set
    End Property
    Public Property U0() As Double
      Get
        Return Me.m_u0
      End Get
      Set(value As Double)
        Me.m_u0 = value
      End Set
    End Property
    Public Property U1() As Double
      Get
        Return Me.m_u1
      End Get
      Set(value As Double)
        Me.m_u1 = value
      End Set
    End Property
    Public Property V0() As Double
      Get
        Return Me.m_v0
      End Get
      Set(value As Double)
        Me.m_v0 = value
      End Set
    End Property
    Public Property V1() As Double
      Get
        Return Me.m_v1
      End Get
      Set(value As Double)
        Me.m_v1 = value
      End Set
    End Property
#End Region

#Region "attributes"
    ''' <summary>
    ''' Gives the signed end-minus-start difference, so a reversed direction is negative; u 5..2 has
    ''' length -3. For an invalid dir it asserts and returns Nothing, which is 0 for a Double.
    ''' </summary>
    Public ReadOnly Property Length(ByVal dir As Integer) As Double
      Get
        If (dir = 0) Then
          Return (m_u1 - m_u0)
        ElseIf (dir = 1) Then
          Return (m_v1 - m_v0)
        Else
          ASSERT_Util.ASSERT(False, "Invalid direction specifier: " & dir)
          Return Nothing
        End If
      End Get
    End Property
    ''' <summary>
    ''' Signed product of the two lengths. U 0..2 with V 5..3 gives 2 * -2 = -4.
    ''' </summary>
    Public ReadOnly Property Area() As Double
      Get
        Return (Length(0) * Length(1))
      End Get
    End Property
#End Region

#Region "methods"
    ''' <summary>
    ''' dir 2 applies to both directions. Only strictly decreasing pairs are swapped, so equal
    ''' bounds stay as they are.
    ''' </summary>
    Public Sub MakeIncreasing(ByVal dir As Integer)

      If (dir = 0) Then
        If (m_u1 < m_u0) Then Reverse(0)
      ElseIf (dir = 1) Then
        If (m_v1 < m_v0) Then Reverse(1)
      ElseIf (dir = 2) Then
        If (m_u1 < m_u0) Then Reverse(0)
        If (m_v1 < m_v0) Then Reverse(1)
      Else
        ASSERT_Util.ASSERT(False, "Invalid direction specifier: " & dir)
      End If

    End Sub
    Public Sub Reverse(ByVal dir As Integer)

      If (dir = 0) Then
        ' This swaps the bounds through a temporary. Example: u0=1
        ' and u1=4 become 4 and 1.
        Dim t As Double = m_u0 : m_u0 = m_u1 : m_u1 = t
      ElseIf (dir = 1) Then
        Dim t As Double = m_v0 : m_v0 = m_v1 : m_v1 = t
      Else
        ASSERT_Util.ASSERT(False, "Invalid direction specifier: " & dir)
      End If

    End Sub

    ''' <summary>
    ''' Maps normalized parameters onto the domain by linear interpolation, with z fixed at 0. With
    ''' U 2..6 and u = 0.5, U_t = 2 + 0.5 * 4 = 4. Parameters outside 0..1 extrapolate past the
    ''' bounds.
    ''' </summary>
    Function Evaluate(ByVal u As Double, ByVal v As Double) As RMA.OpenNURBS.On3dPoint
      Dim U_t As Double = m_u0 + u * (m_u1 - m_u0)
      Dim V_t As Double = m_v0 + v * (m_v1 - m_v0)
      Return New RMA.OpenNURBS.On3dPoint(U_t, V_t, 0)
    End Function
#End Region

#Region "validity check"
    ''' <summary>
    ''' False if any of the four bounds is NaN, which is what the indexer setter writes when given
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean Implements IEH_Goo.IsValid
      Get

        If (Double.IsNaN(m_u0)) Then Return False
        If (Double.IsNaN(m_u1)) Then Return False
        If (Double.IsNaN(m_v0)) Then Return False
        If (Double.IsNaN(m_v1)) Then Return False

        Return True
      End Get
    End Property
#End Region

#Region "formatting"
    Public Overrides Function ToString() As String
      Return EH_DataConverter.FormatInterval(Me)
    End Function
#End Region

#Region "description"
    Public ReadOnly Property TypeDescription() As String Implements IEH_Goo.TypeDescription
      Get
        Return "2D numeric interval (domain)"
      End Get
    End Property
    Public ReadOnly Property TypeName() As String Implements IEH_Goo.TypeName
      Get
        Return "Interval²"
      End Get
    End Property
#End Region

#Region "casting"
    ''' <summary>
    ''' Delegates to EH_DataConverter.ToInterval2D, which fills this instance in place and reports
    ''' success. CastTo below always refuses.
    ''' </summary>
    Public Function CastFrom(ByVal source As Object) As Boolean Implements IEH_Goo.CastFrom
      Return EH_DataConverter.ToInterval2D(source, Me)
    End Function
    Public Function CastTo(Of T)(ByRef target As T) As Boolean Implements IEH_Goo.CastTo
      Return False
    End Function
#End Region

#Region "i/o"
    ''' <summary>
    ''' Writes the four doubles in the order u0, u1, v0, v1. Read_WRM reads them back positionally,
    ''' so the two orders must stay identical.
    ''' </summary>
    Public Function Write_WRM(ByVal iWriter As Grasshopper.Archive.IEH_ArchiveWriter) As Boolean Implements IEH_Goo.Write_WRM
      iWriter.WriteDouble(m_u0)
      iWriter.WriteDouble(m_u1)
      iWriter.WriteDouble(m_v0)
      iWriter.WriteDouble(m_v1)

      Return True
    End Function
    Function Read_WRM(ByVal iReader As Grasshopper.Archive.IEH_ArchiveReader) As Boolean Implements IEH_Goo.Read_WRM
      m_u0 = iReader.ReadDouble()
      m_u1 = iReader.ReadDouble()
      m_v0 = iReader.ReadDouble()
      m_v1 = iReader.ReadDouble()

      Return True
    End Function

    ''' <summary>
    ''' Stores all bounds under the single key "Interval". Read expects that same key.
    ''' </summary>
    Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements IEH_Goo.Write
      writer.SetInterval2D("Interval", New GH_IO.Types.GH_Interval2D(m_u0, m_u1, m_v0, m_v1))
      Return True
    End Function
    Public Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean Implements IEH_Goo.Read
      Dim iv As GH_IO.Types.GH_Interval2D = reader.GetInterval2D("Interval")
      m_u0 = iv.u.a : m_u1 = iv.u.b
      m_v0 = iv.v.a : m_v1 = iv.v.b
      Return True
    End Function
#End Region

#Region "proxy"
    ''' <summary>
    ''' Property-grid wrapper whose properties read and write the owner's fields directly, so edits
    ''' take effect on the owning interval at once. RefreshProperties.All makes the grid reload
    ''' derived values such as Area after each change.
    ''' </summary>
    Public Class EH_Interval2DProxy : Inherits EH_GooProxy(Of EH_Interval2D)

      Sub New(ByVal nValue As EH_Interval2D)
        MyBase.New(nValue)
      End Sub

      <RefreshProperties(RefreshProperties.All), _
        Category("U Domain"), _
        Description("Start of domain in U direction")> _
      Public Property UStart() As Double
        Get
          Return m_owner.m_u0
        End Get
        Set(ByVal value As Double)
          m_owner.m_u0 = value
        End Set
      End Property
      <RefreshProperties(RefreshProperties.All), _
       Category("U Domain"), _
       Description("End of domain in U direction")> _
      Public Property UEnd() As Double
        Get
          Return m_owner.m_u1
        End Get
        Set(ByVal value As Double)
          m_owner.m_u1 = value
        End Set
      End Property
      <RefreshProperties(RefreshProperties.All), _
         Category("V Domain"), _
         Description("Start of domain in V direction")> _
      Public Property VStart() As Double
        Get
          Return m_owner.m_v0
        End Get
        Set(ByVal value As Double)
          m_owner.m_v0 = value
        End Set
      End Property
      <RefreshProperties(RefreshProperties.All), _
         Category("V Domain"), _
         Description("End of domain in V direction")> _
      Public Property VEnd() As Double
        Get
          Return m_owner.m_v1
        End Get
        Set(ByVal value As Double)
          m_owner.m_v1 = value
        End Set
      End Property

      <Category("Properties"), _
        Description("Signed area of 2D domain")> _
      Public ReadOnly Property Area() As Double
        Get
          ' Computed from the proxy's own lengths, so it matches the owner's Area and keeps the
          ' sign of each direction.
          Return ULength * VLength
        End Get
      End Property

      <DisplayName("Middle"), _
       Category("U Properties"), _
       Description("Middle of numeric domain")> _
      Public ReadOnly Property UMiddle() As Double
        Get
          Return 0.5 * (m_owner.m_u0 + m_owner.m_u1)
        End Get
      End Property
      <DisplayName("Length"), _
      Category("U Properties"), _
      Description("Length of numeric domain")> _
      Public ReadOnly Property ULength() As Double
        Get
          Return m_owner.m_u1 - m_owner.m_u0
        End Get
      End Property
      <DisplayName("IsIncreasing"), _
      Category("U Properties"), _
      Description("Increasing interval bounds")> _
      Public Property UIsIncreasing() As Boolean
        Get
          Return m_owner.m_u1 > m_owner.m_u0
        End Get
        Set(ByVal value As Boolean)
          m_owner.MakeIncreasing(0)
          If Not value Then m_owner.Reverse(0)
        End Set
      End Property
      <DisplayName("IsNormalized"), _
      Category("U Properties"), _
      Description("Increasing interval bounds")> _
      Public Property UIsNormalized() As Boolean
        Get
          Return ULength = 1
        End Get
        Set(ByVal value As Boolean)
          If Not value Then Return
          m_owner.m_u1 = m_owner.m_u0 + 1
        End Set
      End Property

      <DisplayName("Middle"), _
      Category("V Properties"), _
      Description("Middle of numeric domain")> _
      Public ReadOnly Property VMiddle() As Double
        Get
          Return 0.5 * (m_owner.m_v0 + m_owner.m_v1)
        End Get
      End Property
      <DisplayName("Length"), _
      Category("V Properties"), _
      Description("Length of numeric domain")> _
      Public ReadOnly Property VLength() As Double
        Get
          Return m_owner.m_v1 - m_owner.m_v0
        End Get
      End Property
      <DisplayName("IsIncreasing"), _
      Category("V Properties"), _
      Description("Increasing interval bounds")> _
      Public Property VIsIncreasing() As Boolean
        Get
          Return m_owner.m_v1 > m_owner.m_v0
        End Get
        Set(ByVal value As Boolean)
          m_owner.MakeIncreasing(1)
          If Not value Then m_owner.Reverse(1)
        End Set
      End Property
      <DisplayName("IsNormalized"), _
      Category("V Properties"), _
      Description("Increasing interval bounds")> _
      Public Property VIsNormalized() As Boolean
        Get
          Return VLength = 1
        End Get
        Set(ByVal value As Boolean)
          If Not value Then Return
          m_owner.m_v1 = m_owner.m_v0 + 1
        End Set
      End Property
    End Class
#End Region

  End Class
End Namespace
