' Immutable event data holding the colour before and after a colour-picker change, plus the kind
' of change.
Namespace GUI.Colours
Public Class EH_ColourPickerEventArgs
    Inherits EventArgs

        Protected m_original, m_new As Color
        Protected m_type As EH_ColourPickerEventType = EH_ColourPickerEventType.unset

        ''' <summary>
        ''' Within this class the fields are set only here, so the unset default of m_type is always
        ''' replaced by nType.
        ''' </summary>
        Public Sub New(ByVal nOriginal As Color, ByVal nNew As Color, ByVal nType As EH_ColourPickerEventType)
            m_new = nNew
            m_original = nOriginal
            m_type = nType
        End Sub

        Public ReadOnly Property OriginalColour() As Color
            Get
                Return m_original
            End Get
        End Property

        Public ReadOnly Property NewColour() As Color
            Get
                Return m_new
            End Get
        End Property

        Public ReadOnly Property Type() As EH_ColourPickerEventType
            Get
                Return m_type
            End Get
        End Property

End Class
End Namespace
