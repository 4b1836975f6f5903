Namespace Kernel

''' <summary>
''' All objects that act as value proxies must inherit from the
''' EH_ValueProxy&lt;T&gt; class or implement the IEH_ValueProxy interface.
''' </summary>
''' <typeparam name="T">Type of the value stored inside the proxy 
''' object.</typeparam>
Public MustInherit Class EH_ValueProxy(Of T)
    Implements IEH_ValueProxy

#Region "Variables"

    ''' <summary>
    ''' Nothing in this class sets m_Valid, so IsValid stays False unless a subclass assigns it or
    ''' overrides IsValid.
    ''' </summary>
    Protected m_Valid As Boolean = False
    Protected m_Value As T
    Protected m_UserString As String
    Protected m_Name As String
    Protected m_IsStringProxy As Boolean

#End Region

#Region "Constructors and duplication"

    ''' <summary>
    ''' Subclasses return a copy typed as their own proxy; Duplicate forwards to this for callers
    ''' that only hold the interface.
    ''' </summary>
    Public MustOverride Function Duplicate_T() As EH_ValueProxy(Of T)

    ''' <summary>
    ''' Every class that implements IEH_ValueProxy must initialise the base
    ''' class EH_ValueProxy(of T) using this constructor overload.
    ''' </summary>
    ''' <param name="nValue">Value that is stored in the proxy object.</param>
    ''' <param name="nProxyName">Name of the proxy object.</param>
    ''' <param name="bIsStringProxy">
    '''   Set to True if the type can be parsed and read as a string.
    '''   Set to False if that is not the case.
    ''' </param>
    Protected Sub New(ByVal nValue As T, ByVal nProxyName As String, ByVal bIsStringProxy As Boolean)

        m_Value = nValue
        m_Name = nProxyName
        m_IsStringProxy = bIsStringProxy

    End Sub

#End Region

#Region "Proxy Properties"

    <System.ComponentModel.Browsable(False)> _
    Public Property UserString As String Implements IEH_ValueProxy.UserString
        Get
            ' An unset or empty user string falls back to ToString, so clearing it shows the
            ' current value again.
            If String.IsNullOrEmpty(m_UserString) Then Return ToString() Else Return m_UserString
        End Get
        Set(value As String)
            m_UserString = value
        End Set
    End Property

    Public Overrides Function ToString() As String Implements IEH_ValueProxy.ToString
        ' String.Format turns a Nothing value into an empty string rather than throwing.
        Return String.Format("{0}", m_Value)
    End Function
    ''' <summary>
    ''' The base proxy accepts no text and returns False; subclasses built with bIsStringProxy True
    ''' override this to parse.
    ''' </summary>
    Public Overridable Function FromString(ByVal [in] As String) As Boolean Implements IEH_ValueProxy.FromString
        Return False
    End Function
    Public Overridable Function MutateString(ByVal [in] As String) As String Implements IEH_ValueProxy.MutateString
        Return [in]
    End Function

    <System.ComponentModel.Browsable(False)> _
    Public Property Value As T
        Get
            Return m_Value
        End Get
        Set(value As T)
            m_Value = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    ReadOnly Property ProxyName As String Implements IEH_ValueProxy.ProxyName
        Get
            Return m_Name
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    ReadOnly Property ProxyValue As Object Implements IEH_ValueProxy.ProxyValue
        Get
            Return m_Value
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    ReadOnly Property ProxyType As Type Implements IEH_ValueProxy.ProxyType
        Get
            ' Reports the declared type argument, not the runtime type of the stored value, which
            ' may be a derived type or Nothing.
            Return GetType(T)
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    ReadOnly Property IsParsable As Boolean Implements IEH_ValueProxy.IsParsable
        Get
            Return m_IsStringProxy
        End Get
    End Property
    Public Overridable ReadOnly Property IsValid As Boolean Implements IEH_ValueProxy.IsValid
        Get
            Return m_Valid
        End Get
    End Property

#End Region

#Region "Proxy Methods"

    Public Function Duplicate() As IEH_ValueProxy Implements IEH_ValueProxy.Duplicate
        Return Duplicate_T()
    End Function

#End Region

End Class

End Namespace
