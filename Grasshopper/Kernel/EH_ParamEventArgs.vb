' Carries a string code and an optional tag object with a parameter event, plus a Handled flag
' that starts False and any receiver can set; all three stay writable after construction.
Namespace Kernel
    Public Class EH_ParamEventArgs
        Protected m_Code As String
        Protected m_Tag As Object
        Protected m_Handled As Boolean = False

        ''' <summary>
        ''' Leaves Code and Tag as Nothing.
        ''' </summary>
        Public Sub New()
        End Sub
        Public Sub New(ByVal sCode As String)
            m_Code = sCode
        End Sub
        Public Sub New(ByVal sCode As String, ByVal sTag As Object)
            m_Code = sCode
            m_Tag = sTag
        End Sub

        Public Property Code() As String
            Get
                Return m_Code
            End Get
            Set(ByVal value As String)
                m_Code = value
            End Set
        End Property
        Public Property Tag() As Object
            Get
                Return m_Tag
            End Get
            Set(ByVal value As Object)
                m_Tag = value
            End Set
        End Property
        ''' <summary>
        ''' Only changed through this setter; nothing here resets it.
        ''' </summary>
        Public Property Handled() As Boolean
            Get
                Return m_Handled
            End Get
            Set(ByVal value As Boolean)
                m_Handled = value
            End Set
        End Property
    End Class
End Namespace
