Imports System.ComponentModel

Namespace GUI

  ''' <summary>
  ''' A splitter whose target size stays between MinSize and MaxSize.
  ''' </summary>
  Public Class EH_Splitter
    Inherits Splitter

    Protected m_maxsize As Integer = Integer.MaxValue

    <DefaultValue(Integer.MaxValue)>
    Public Property MaxSize() As Integer
      Get
        Return m_maxsize
      End Get
      Set(ByVal value As Integer)
        m_maxsize = value
      End Set
    End Property

    ''' <summary>
    ''' After each move, a split position beyond MaxSize is pulled back to it before the base raises
    ''' SplitterMoved, so handlers see the clamped size; with the default Integer.MaxValue nothing
    ''' is clamped.
    ''' </summary>
    Protected Overrides Sub OnSplitterMoved(ByVal sevent As SplitterEventArgs)
      If SplitPosition > m_maxsize Then SplitPosition = m_maxsize
      MyBase.OnSplitterMoved(sevent)
    End Sub

  End Class

End Namespace
