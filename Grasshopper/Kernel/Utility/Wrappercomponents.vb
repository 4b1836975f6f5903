' Wraps OpenNURBS vectors, intervals and point-reference data in objects that a property grid can
' show and edit, exposing components as doubles rounded to 12 decimals and derived facts as
' read-only strings. Each setter writes into the held object, builds a zeroed one first if none is
' held, and then calls the base class's onChanged. Each wrapper's type converter refuses
' conversion to or from other types but is expandable, so the grid lists the child properties
' under a fixed label. A static helper realigns a plane's axes around a new direction using cross
' products with one existing axis.
Imports RMA.OpenNURBS
Imports System.ComponentModel

Namespace Kernel.Utility

    #Region "3D Vector"
    <TypeConverter(GetType(EH_On3dVector_Wrapper_TypeConverter)), System.ComponentModel.Description("3D Vector")> _
    Public Class EH_On3dVector_Wrapper : Inherits EH_WrapperBase

        ''' <summary>
        ''' Holds the vector passed to the constructor; a setter replaces it with a new zero vector
        ''' only when it is Nothing, and that replacement is reachable only through InternalVector.
        ''' </summary>
        Protected m_vector As RMA.OpenNURBS.On3dVector

        Sub New(ByRef vec As RMA.OpenNURBS.On3dVector)
            m_vector = vec
        End Sub
        ''' <summary>
        ''' Same as the first constructor, but also hands the change delegate to the base class,
        ''' where onChanged can use it after edits.
        ''' </summary>
        Sub New(ByRef vec As RMA.OpenNURBS.On3dVector, ByVal wrapperdelegate As EH_WrapperChanged)
            MyBase.New(wrapperdelegate)
            m_vector = vec
        End Sub

        ''' <summary>
        ''' RefreshProperties.All makes the grid re-read every property after an edit, so Length and
        ''' Tiny show the new values.
        ''' </summary>
        <System.ComponentModel.Description("X-component of vector"), System.ComponentModel.RefreshProperties(RefreshProperties.All), System.ComponentModel.Category("Components")> _
        Public Property X() As Double
            Get
                If m_vector Is Nothing Then Return Double.NaN
                ' Rounding hides floating noise in the grid, for example 0.30000000000000004 shows
                ' as 0.3.
                Return Math.Round(m_vector.x, 12)
            End Get
            Set(ByVal value As Double)
                ' Editing an empty wrapper starts from the origin, so setting X to 5 yields the
                ' vector (5, 0, 0).
                If m_vector Is Nothing Then m_vector = New RMA.OpenNURBS.On3dVector(0.0, 0.0, 0.0)
                Dim newx As Double = value
                ' The other two components are read back before Set so that only X changes.
                Dim newy As Double = m_vector.y
                Dim newz As Double = m_vector.z
                m_vector.Set(newx, newy, newz)
                onChanged()
            End Set
        End Property

        <System.ComponentModel.Description("Y-component of vector"), System.ComponentModel.RefreshProperties(RefreshProperties.All), System.ComponentModel.Category("Components")> _
        Public Property Y() As Double
            Get
                If m_vector Is Nothing Then Return Double.NaN
                Return Math.Round(m_vector.y, 12)
            End Get
            Set(ByVal value As Double)
                ' Same null handling and component preservation as X, with only Y replaced.
                If m_vector Is Nothing Then m_vector = New RMA.OpenNURBS.On3dVector(0.0, 0.0, 0.0)
                Dim newx As Double = m_vector.x
                Dim newy As Double = value
                Dim newz As Double = m_vector.z
                m_vector.Set(newx, newy, newz)
                onChanged()
            End Set
        End Property

        <System.ComponentModel.Description("Z-component of vector"), System.ComponentModel.RefreshProperties(RefreshProperties.All), System.ComponentModel.Category("Components")> _
        Public Property Z() As Double
            Get
                If m_vector Is Nothing Then Return Double.NaN
                Return Math.Round(m_vector.z, 12)
            End Get
            Set(ByVal value As Double)
                ' Same null handling and component preservation as X, with only Z replaced.
                If m_vector Is Nothing Then m_vector = New RMA.OpenNURBS.On3dVector(0.0, 0.0, 0.0)
                Dim newx As Double = m_vector.x
                Dim newy As Double = m_vector.y
                Dim newz As Double = value
                m_vector.Set(newx, newy, newz)
                onChanged()
            End Set
        End Property

        <System.ComponentModel.Description("Magnitude (length) of vector"), System.ComponentModel.Category("Properties")> _
        Public ReadOnly Property Length() As String
            Get
                If m_vector Is Nothing Then Return String.Format("{0}", Double.NaN)
                ' The rounded length is followed by the Rhino unit symbol, so (3, 4, 0) shows as 5
                ' with that symbol appended.
                Return String.Format("{0}{1}", Math.Round(m_vector.Length, 12), Grasshopper.Kernel.EH_DataConverter.RhinoUnitSymbol())
            End Get
        End Property

        <System.ComponentModel.Description("True if a vector is dangerously short"), System.ComponentModel.Category("Properties")> _
        Public ReadOnly Property Tiny() As String
            Get
                If m_vector Is Nothing Then Return "No vector"
                ' IsTiny is the OpenNURBS test for a near-zero vector, reported as text for
                ' display.
                If m_vector.IsTiny Then Return "Yes" Else Return "No"
            End Get
        End Property

        ''' <summary>
        ''' Gives callers the vector the edits were applied to, including one a setter created.
        ''' </summary>
        Public Function InternalVector() As RMA.OpenNURBS.On3dVector
            Return m_vector
        End Function

    End Class

    Public Class EH_On3dVector_Wrapper_TypeConverter : Inherits System.ComponentModel.ExpandableObjectConverter

        ''' <summary>
        ''' Returning False keeps the collapsed row from being edited as text, so values change only
        ''' through the expanded component properties.
        ''' </summary>
        Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
            Return False
        End Function

        Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
            Return False
        End Function

        Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
            ' Returns the label regardless of the requested type, so the collapsed row reads "3D
            ' Vector".
            Return "3D Vector"
        End Function

    End Class
    #End Region

    #Region "Interval"
    <TypeConverter(GetType(EH_OnInterval_Wrapper_TypeConverter)), System.ComponentModel.Description("Interval")> _
    Public Class EH_OnInterval_Wrapper : Inherits EH_WrapperBase

        ''' <summary>
        ''' Holds the interval being edited; a setter creates a [0, 0] interval only when it is
        ''' Nothing.
        ''' </summary>
        Protected m_interval As RMA.OpenNURBS.OnInterval

        Sub New(ByRef interval As RMA.OpenNURBS.OnInterval)
            m_interval = interval
        End Sub
        Sub New(ByRef interval As RMA.OpenNURBS.OnInterval, ByVal wrapperdelegate As EH_WrapperChanged)
            MyBase.New(wrapperdelegate)
            m_interval = interval
        End Sub

        <System.ComponentModel.Description("Start of interval"), System.ComponentModel.Category("Domain"), System.ComponentModel.RefreshProperties(RefreshProperties.All)> _
        Public Property A() As Double
            Get
                If m_interval Is Nothing Then Return Double.NaN
                ' m_t(0) is the interval start and m_t(1) the end.
                Return Math.Round(m_interval.m_t(0), 12)
            End Get
            Set(ByVal value As Double)
                ' Editing an empty wrapper starts from [0, 0], so setting A to 2 yields [2, 0].
                If m_interval Is Nothing Then m_interval = New RMA.OpenNURBS.OnInterval(0, 0)
                Dim t0 As Double = value
                ' The end is read back so that only the start changes; nothing here reorders the
                ' two values.
                Dim t1 As Double = m_interval.m_t(1)
                m_interval.Set(t0, t1)
                onChanged()
            End Set
        End Property

        <System.ComponentModel.Description("End of interval"), System.ComponentModel.Category("Domain"), System.ComponentModel.RefreshProperties(RefreshProperties.All)> _
        Public Property B() As Double
            Get
                If m_interval Is Nothing Then Return Double.NaN
                Return Math.Round(m_interval.m_t(1), 12)
            End Get
            Set(ByVal value As Double)
                ' Same null handling as A, keeping the start and replacing only the end.
                If m_interval Is Nothing Then m_interval = New RMA.OpenNURBS.OnInterval(0, 0)
                Dim t0 As Double = m_interval.m_t(0)
                Dim t1 As Double = value
                m_interval.Set(t0, t1)
                onChanged()
            End Set
        End Property

        <System.ComponentModel.Description("Length (size) of interval"), System.ComponentModel.Category("Properties")> _
        Public ReadOnly Property Length() As String
            Get
                If m_interval Is Nothing Then Return String.Format("{0}", Double.NaN)
                ' Unlike the vector length, no unit symbol is appended here.
                Return String.Format("{0}", Math.Round(m_interval.Length, 12))
            End Get
        End Property

        <System.ComponentModel.Description("True if interval is decreasing"), System.ComponentModel.Category("Properties")> _
        Public ReadOnly Property Decreasing() As String
            Get
                If m_interval Is Nothing Then Return "No interval"
                ' After setting A to 5 on [0, 2], the interval runs from 5 to 2, and IsDecreasing
                ' reports that case.
                If m_interval.IsDecreasing Then Return "Yes" Else Return "No"
            End Get
        End Property

        <System.ComponentModel.Description("True if an interval is empty (unset)"), System.ComponentModel.Category("Properties")> _
        Public ReadOnly Property Empty() As String
            Get
                If m_interval Is Nothing Then Return "No interval"
                If m_interval.IsEmptySet Then Return "Yes" Else Return "No"
            End Get
        End Property

        <System.ComponentModel.Description("True if an interval is dangerously small"), System.ComponentModel.Category("Properties")> _
        Public ReadOnly Property Tiny() As String
            Get
                If m_interval Is Nothing Then Return "No interval"
                ' Abs is applied because the length can be negative; [5, 2] gives minus 3, and 3
                ' is compared with On_ZERO_TOLERANCE.
                If Math.Abs(m_interval.Length) < OnUtil.On_ZERO_TOLERANCE Then Return "Yes" Else Return "No"
            End Get
        End Property

        Public Function InternalInterval() As RMA.OpenNURBS.OnInterval
            Return m_interval
        End Function

    End Class

    Public Class EH_OnInterval_Wrapper_TypeConverter : Inherits System.ComponentModel.ExpandableObjectConverter

        Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
            Return False
        End Function

        Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
            ' Returns the fixed label "Domain" regardless of the requested type.
            Return "Domain"
        End Function

        Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
            Return False
        End Function

    End Class
    #End Region

    #Region "UV reference"
    <System.ComponentModel.Description("UV Reference"), TypeConverter(GetType(EH_PointRefUV_Wrapper_TypeConverter))> _
    Public Class EH_PointRefUV_Wrapper : Inherits EH_WrapperBase

        ''' <summary>
        ''' Holds the point reference whose two parameters U and V edit; other fields of an existing
        ''' reference are left untouched by the setters.
        ''' </summary>
        Protected m_ref As Grasshopper.Kernel.Types.EH_PointRefData

        Sub New(ByRef ref As Grasshopper.Kernel.Types.EH_PointRefData)
            m_ref = ref
        End Sub
        Sub New(ByRef ref As Grasshopper.Kernel.Types.EH_PointRefData, ByVal wrapperdelegate As EH_WrapperChanged)
            MyBase.New(wrapperdelegate)
            m_ref = ref
        End Sub

        <System.ComponentModel.Description("Surface U domain ratio"), System.ComponentModel.RefreshProperties(RefreshProperties.All), System.ComponentModel.Category("Coordinates")> _
        Public Property U() As Double
            Get
                If m_ref Is Nothing Then Return Double.NaN
                ' m_RefParam(0) holds U and m_RefParam(1) holds V.
                Return Math.Round(m_ref.m_RefParam(0), 12)
            End Get
            Set(ByVal value As Double)
                ' With no reference held, a surface-parameter reference is built with both
                ' parameters at 0 and index -1, so setting U to 0.5 yields (0.5, 0).
                If m_ref Is Nothing Then
                    m_ref = New Kernel.Types.EH_PointRefData
                    m_ref.m_RefType = Kernel.Types.EH_PointRefType.srf_param
                    m_ref.m_RefParam(0) = 0.0
                    m_ref.m_RefParam(1) = 0.0
                    m_ref.m_RefIndex = -1
                End If
                ' Only U is written; V and the reference type and index of an existing reference
                ' stay as they were.
                m_ref.m_RefParam(0) = value
                onChanged()
            End Set
        End Property

        <System.ComponentModel.Description("Surface V domain ratio"), System.ComponentModel.RefreshProperties(RefreshProperties.All), System.ComponentModel.Category("Coordinates")> _
        Public Property V() As Double
            Get
                If m_ref Is Nothing Then Return Double.NaN
                Return Math.Round(m_ref.m_RefParam(1), 12)
            End Get
            Set(ByVal value As Double)
                ' Same construction as in U, so whichever coordinate is set first creates the
                ' reference.
                If m_ref Is Nothing Then
                    m_ref = New Kernel.Types.EH_PointRefData
                    m_ref.m_RefType = Kernel.Types.EH_PointRefType.srf_param
                    m_ref.m_RefParam(0) = 0.0
                    m_ref.m_RefParam(1) = 0.0
                    m_ref.m_RefIndex = -1
                End If
                m_ref.m_RefParam(1) = value
                onChanged()
            End Set
        End Property

        ''' <summary>
        ''' Returns the edited reference, including one built by a setter.
        ''' </summary>
        Public Function InternalRefence() As Kernel.Types.EH_PointRefData
            Return m_ref
        End Function

    End Class

    Public Class EH_PointRefUV_Wrapper_TypeConverter : Inherits System.ComponentModel.ExpandableObjectConverter

        Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
            Return False
        End Function

        Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
            Return False
        End Function

        Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
            ' Returns the fixed label "Surface Reference" regardless of the requested type.
            Return "Surface Reference"
        End Function

    End Class
    #End Region

    ''' <summary>
    ''' OnPlane Modifier Class
    ''' Provides a set of static methods that realign the axes of OnPlanes
    ''' to a given direction
    ''' </summary>
    Public MustInherit Class EH_OnPlaneModifier

        ''' <summary>
        ''' A private constructor on a MustInherit class leaves the shared methods as the only way
        ''' to use it.
        ''' </summary>
        Private Sub New()
        End Sub

        #Region "Event Enabled Setting Modifiers"
        ''' <summary>
        ''' Keeps the new X direction, takes Y as old Z cross X and then Z as X cross Y. For
        ''' example, with Z (0, 0, 1) and x_axis (2, 0, 0), Y is (0, 2, 0) and Z is (0, 0, 4),
        ''' giving the world axes after unitizing. x_axis must not be parallel to the plane's Z,
        ''' since then the cross product is zero.
        ''' </summary>
        Public Shared Sub Set_X(ByVal P As OnPlane, ByVal x_axis As On3dVector)
            Dim y_axis As On3dVector = OnUtil.ON_CrossProduct(P.zaxis, x_axis)
            Dim z_axis As On3dVector = OnUtil.ON_CrossProduct(x_axis, y_axis)
            ' Unitizing comes after both cross products, so only the directions of the inputs
            ' matter, not their lengths.
            x_axis.Unitize()
            y_axis.Unitize()
            z_axis.Unitize()
            P.xaxis = x_axis
            P.yaxis = y_axis
            P.zaxis = z_axis
            ' The origin is not changed; UpdateEquation refreshes the stored plane equation to the
            ' new Z axis.
            P.UpdateEquation()
        End Sub
        ''' <summary>
        ''' Keeps the new Y direction, takes X as Y cross old Z and then Z as X cross Y. With Z (0,
        ''' 0, 1) and y_axis (0, 3, 0), X is (3, 0, 0) and Z is (0, 0, 9). y_axis must not be
        ''' parallel to the old Z.
        ''' </summary>
        Public Shared Sub Set_Y(ByVal P As OnPlane, ByVal y_axis As On3dVector)
            Dim x_axis As On3dVector = OnUtil.ON_CrossProduct(y_axis, P.zaxis)
            Dim z_axis As On3dVector = OnUtil.ON_CrossProduct(x_axis, y_axis)
            x_axis.Unitize()
            y_axis.Unitize()
            z_axis.Unitize()
            P.xaxis = x_axis
            P.yaxis = y_axis
            P.zaxis = z_axis
            P.UpdateEquation()
        End Sub
        ''' <summary>
        ''' Keeps the new Z direction, takes X as old Y cross Z and then Y as Z cross X. With Y (0,
        ''' 1, 0) and z_axis (0, 0, 5), X is (5, 0, 0) and Y is (0, 25, 0). z_axis must not be
        ''' parallel to the old Y.
        ''' </summary>
        Public Shared Sub Set_Z(ByVal P As OnPlane, ByVal z_axis As On3dVector)
            Dim x_axis As On3dVector = OnUtil.ON_CrossProduct(P.yaxis, z_axis)
            Dim y_axis As On3dVector = OnUtil.ON_CrossProduct(z_axis, x_axis)
            x_axis.Unitize()
            y_axis.Unitize()
            z_axis.Unitize()
            P.xaxis = x_axis
            P.yaxis = y_axis
            P.zaxis = z_axis
            P.UpdateEquation()
        End Sub

        #End Region

    End Class

End Namespace
