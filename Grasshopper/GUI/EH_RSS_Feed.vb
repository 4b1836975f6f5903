Imports System.Threading
Imports System.Xml

Namespace RSS

  Public Enum EH_RSS_Channel
    EH_Messages = 0
  End Enum

  Public Enum EH_RSS_State
    Idle = 0
    Busy = 1
    Completed = 2
    Aborted = 3
  End Enum

  ''' <summary>
  ''' One post of a news feed.
  ''' </summary>
  Public Class EH_RSS_Item
    Public Title As String = String.Empty
    Public Link As String = String.Empty
    Public Description As String = String.Empty
  End Class

  ''' <summary>
  ''' A news feed, read on a worker thread when asked for. State ends in Completed with the items,
  ''' or in Aborted when the feed cannot be read. No address is known for any channel here, so
  ''' every feed ends in Aborted.
  ''' </summary>
  Public Class EH_RSS_Feed

    Protected m_channel As EH_RSS_Channel
    Protected m_state As EH_RSS_State = EH_RSS_State.Idle
    Protected m_items As List(Of EH_RSS_Item)

    Public Sub New(ByVal channel As EH_RSS_Channel, ByVal bAsync As Boolean)
      m_channel = channel
      m_state = EH_RSS_State.Busy
      If bAsync Then
        Dim worker As New Thread(AddressOf Fetch)
        worker.IsBackground = True
        worker.Start()
      Else
        Fetch()
      End If
    End Sub

    Public ReadOnly Property State() As EH_RSS_State
      Get
        Return m_state
      End Get
    End Property
    Public ReadOnly Property Items() As List(Of EH_RSS_Item)
      Get
        Return m_items
      End Get
    End Property

    ''' <summary>
    ''' The address of a channel's feed; Nothing when unknown.
    ''' </summary>
    Public Shared Function ChannelAddress(ByVal channel As EH_RSS_Channel) As String
      Return Nothing
    End Function

    Protected Sub Fetch()
      Dim address As String = ChannelAddress(m_channel)
      If address Is Nothing Then
        m_state = EH_RSS_State.Aborted
        Return
      End If
      Try
        Dim doc As New XmlDocument()
        doc.Load(address)
        Dim items As New List(Of EH_RSS_Item)
        For Each node As XmlNode In doc.SelectNodes("//item")
          Dim item As New EH_RSS_Item()
          If node("title") IsNot Nothing Then item.Title = node("title").InnerText
          If node("link") IsNot Nothing Then item.Link = node("link").InnerText
          If node("description") IsNot Nothing Then item.Description = node("description").InnerText
          items.Add(item)
        Next
        m_items = items
        m_state = EH_RSS_State.Completed
      Catch ex As Exception
        m_state = EH_RSS_State.Aborted
      End Try
    End Sub

  End Class

  ''' <summary>
  ''' A feed post in the status bar's news menu. Unread posts are bold; a click opens the post.
  ''' </summary>
  Public Class EH_RssMenuItem
    Inherits UserControl

    Protected m_item As EH_RSS_Item
    Protected WithEvents lblTitle As LinkLabel

    Public Sub New(ByVal item As EH_RSS_Item, ByVal bRead As Boolean)
      m_item = item
      lblTitle = New LinkLabel() With {.Dock = DockStyle.Fill, .AutoEllipsis = True, .TextAlign = ContentAlignment.MiddleLeft, .Text = item.Title}
      If Not bRead Then lblTitle.Font = New Font(lblTitle.Font, FontStyle.Bold)
      Controls.Add(lblTitle)
      Height = 20
    End Sub

    Private Sub lblTitle_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lblTitle.LinkClicked
      If String.IsNullOrEmpty(m_item.Link) Then Return
      Try
        Diagnostics.Process.Start(m_item.Link)
      Catch ex As Exception
      End Try
    End Sub

  End Class

End Namespace
