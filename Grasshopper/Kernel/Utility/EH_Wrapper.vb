' Exposes the coordinates of an On3dPoint as editable property-grid entries and reports each edit
' through an optional callback. EH_WrapperBase holds the callback and OnChanged invokes it with
' the wrapper itself. EH_On3dPoint_Wrapper reads and writes the X, Y and Z of one stored point,
' calling OnChanged after every set. Its attached type converter lets the grid expand the wrapper
' into those three child rows, under a fixed "3D Point" label.
Namespace Kernel.Utility

#Region "EH_Wrapper"
  ''' <summary>
  ''' Top-Most class for simplified property sheet wrapper classes
  ''' </summary>
  Public MustInherit Class EH_WrapperBase

    ''' <summary>
    ''' Stays Nothing when the parameterless constructor is used, which makes OnChanged a no-op.
    ''' </summary>
    Dim m_event As EH_WrapperChanged

    ''' <summary>
    ''' Creates a new instance without OnChanged event delegation
    ''' </summary>
    Protected Sub New()
    End Sub
    ''' <summary>
    ''' Creates a new instance with OnChanged event delegation
    ''' </summary>
    Protected Sub New(ByVal wrapper_delegate As EH_WrapperChanged)
      m_event = wrapper_delegate
    End Sub

    Protected Sub OnChanged()
      If (m_event Is Nothing) Then Return
      ' The handler receives the wrapper rather than the point; InternalPoint gives it access to
      ' the edited object.
      m_event.Invoke(Me)
    End Sub
  End Class

#End Region

#Region "End Empty Placeholders"
  ''' <summary>
  ''' Mapped to RMA.OpenNURBS.On3dPoint + Property Events
  ''' </summary>
  <System.ComponentModel.TypeConverter(GetType(EH_On3dPoint_Wrapper_TypeConverter)), System.ComponentModel.Description("3D Point")> _
  Public Class EH_On3dPoint_Wrapper : Inherits EH_WrapperBase

    ''' <summary>
    ''' Setters edit this object in place. If it is Nothing, getters report NaN and the first setter
    ''' replaces it with a new point.
    ''' </summary>
    Protected m_point As RMA.OpenNURBS.On3dPoint

    Public Sub New(ByRef pt As RMA.OpenNURBS.On3dPoint)
      MyBase.New()
      Me.m_point = pt
    End Sub
    Public Sub New(ByRef pt As RMA.OpenNURBS.On3dPoint, ByVal wrapperdelegate As EH_WrapperChanged)
      MyBase.New(wrapperdelegate)
      Me.m_point = pt
    End Sub

    <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All), _
     System.ComponentModel.Category("Coordinates"), _
     System.ComponentModel.Description("X-coordinate of point")> _
    Public Property X() As Double
      Get
        If (Me.m_point Is Nothing) Then Return Double.NaN
        ' Only the reported value is rounded; the stored coordinate keeps full precision. For
        ' example, 0.1 + 0.2 is stored as 0.30000000000000004 but reads back as 0.3.
        Return Math.Round(Me.m_point.x, 12)
      End Get
      Set(ByVal value As Double)
        ' A missing point is created at the origin first, so setting X to 5 yields (5, 0, 0).
        If (Me.m_point Is Nothing) Then Me.m_point = New RMA.OpenNURBS.On3dPoint(0, 0, 0)
        Me.m_point.Set(value, Me.m_point.y, Me.m_point.z)
        ' Notification follows the mutation, so the callback already sees the new coordinate.
        Me.OnChanged()
      End Set
    End Property
    <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All), _
     System.ComponentModel.Category("Coordinates"), _
     System.ComponentModel.Description("Y-coordinate of point")> _
    Public Property Y() As Double
      Get
        If (Me.m_point Is Nothing) Then Return Double.NaN
        Return Math.Round(Me.m_point.y, 12)
      End Get
      Set(ByVal value As Double)
        If (Me.m_point Is Nothing) Then Me.m_point = New RMA.OpenNURBS.On3dPoint(0, 0, 0)
        Me.m_point.Set(Me.m_point.x, value, Me.m_point.z)
        Me.OnChanged()
      End Set
    End Property
    <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All), _
     System.ComponentModel.Category("Coordinates"), _
     System.ComponentModel.Description("Z-coordinate of point")> _
    Public Property Z() As Double
      Get
        If (Me.m_point Is Nothing) Then Return Double.NaN
        Return Math.Round(Me.m_point.z, 12)
      End Get
      Set(ByVal value As Double)
        If (Me.m_point Is Nothing) Then Me.m_point = New RMA.OpenNURBS.On3dPoint(0, 0, 0)
        Me.m_point.Set(Me.m_point.x, Me.m_point.y, value)
        Me.OnChanged()
      End Set
    End Property

    ''' <summary>
    ''' Returns the same stored object, including one a setter created. It is Nothing if none was
    ''' ever given or set.
    ''' </summary>
    Public Function InternalPoint() As RMA.OpenNURBS.On3dPoint
      Return Me.m_point
    End Function

  End Class
  ''' <summary>
  ''' Expansion comes from the base converter. Conversion from and to other types is declined, so
  ''' the grid does not offer text editing of the whole point.
  ''' </summary>
  Public Class EH_On3dPoint_Wrapper_TypeConverter : Inherits System.ComponentModel.ExpandableObjectConverter
    Public Overloads Overrides Function CanConvertFrom( _
                                    ByVal context As System.ComponentModel.ITypeDescriptorContext, _
                                    ByVal sourceType As System.Type) As Boolean
      Return False
    End Function
    Public Overloads Overrides Function CanConvertTo( _
                                    ByVal context As System.ComponentModel.ITypeDescriptorContext, _
                                    ByVal destinationType As System.Type) As Boolean
      Return False
    End Function
    Public Overloads Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, _
                                    ByVal culture As System.Globalization.CultureInfo, _
                                    ByVal value As Object, ByVal destinationType As Type) As Object
      ' Returns this label whatever the value or the requested type.
      Return "3D Point"
    End Function
  End Class
#End Region

End Namespace
