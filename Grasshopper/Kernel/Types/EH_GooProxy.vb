' Provides a base proxy that stands in for a goo instance of type T and shows its validity, type
' name and type description as property-grid entries. The text shown for the instance comes from
' FormatInstance unless a user string has been set. By default the proxy cannot parse text, so
' FromString fails and MutateString returns its input unchanged.
Imports Grasshopper.Kernel
Imports IEH_Goo = Grasshopper.Kernel.Types.IEH_Goo
Imports Grasshopper.Kernel.Proxy
Imports System.ComponentModel

Namespace Kernel.Types
    Public MustInherit Class EH_GooProxy(Of T As {IEH_Goo})
        Implements IEH_GooProxy

#Region "Constructor"

        Protected Sub New(ByVal nOwner As T)
            ' Every member dereferences the owner, so a null owner is rejected at construction.
            ASSERT_Util.ASSERT(Not nOwner Is Nothing, "Proxy cannot be instantiated with a null reference.")
            Me.m_owner = nOwner
        End Sub

#End Region

        Protected m_owner As T = Nothing
        Protected m_userstring As String = String.Empty

        ''' <summary>
        ''' Browsable(False) keeps this member out of the property grid; IsParsable and UserString
        ''' are hidden the same way.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property ProxyOwner() As IEH_Goo Implements IEH_GooProxy.ProxyOwner
            Get
                Return Me.m_owner
            End Get
        End Property

        <Browsable(False)>
        Public Overridable ReadOnly Property IsParsable() As Boolean Implements IEH_GooProxy.IsParsable
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Defaults to the owner's ToString; override this to provide a different display text.
        ''' </summary>
        Public Overridable Function FormatInstance() As String Implements IEH_GooProxy.FormatInstance
            Return Me.m_owner.ToString()
        End Function

        Public Overridable Function MutateString(ByVal [in] As String) As String Implements IEH_GooProxy.MutateString
            Return [in]
        End Function

        Public Overridable Function FromString(ByVal [in] As String) As Boolean Implements IEH_GooProxy.FromString
            Return False
        End Function

        Public Overrides Function ToString() As String
            Return Me.m_owner.ToString()
        End Function

        <Browsable(False)>
        Public Property UserString() As String Implements IEH_GooProxy.UserString
            Get
                ' An unset or empty user string falls back to the formatted instance text, so
                ' setting it to an empty string restores the default.
                If String.IsNullOrEmpty(Me.m_userstring) Then
                    Return Me.FormatInstance
                End If
                Return Me.m_userstring
            End Get
            Set(ByVal value As String)
                Me.m_userstring = value
            End Set
        End Property

        <Category("Misc"), Description("Validity of target data")> _
        Public Overridable ReadOnly Property Valid() As Boolean Implements IEH_GooProxy.Valid
            Get
                Return Me.m_owner.IsValid
            End Get
        End Property

        <Category("Misc"), Description("Name of target data type")> _
        Public ReadOnly Property TypeName() As String Implements IEH_GooProxy.TypeName
            Get
                Return Me.m_owner.TypeName
            End Get
        End Property

        <Category("Misc"), Description("Description of target data type")> _
        Public ReadOnly Property TypeDescription() As String Implements IEH_GooProxy.TypeDescription
            Get
                Return Me.m_owner.TypeDescription
            End Get
        End Property

    End Class

End Namespace
