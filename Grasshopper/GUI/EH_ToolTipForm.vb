' Holds a tooltip's icon, header, description and block text in labels, and resizes the form to
' fit them. ToolTipLayout measures each label's text with EH_FontServer at that label's current
' width. It sizes the header panel, the description label and the image panel, then sets the form
' height from the image panel's bottom edge.
Option Strict On
Option Explicit On
Imports Grasshopper.Kernel

Namespace GUI

  Public Class EH_ToolTipForm

#Region "Public Properties"

    Public Property ToolTipIcon() As Image
      Get
        Return lblIcon.Image
      End Get
      Set(ByVal value As Image)
        lblIcon.Image = value
      End Set
    End Property

    Public Property ToolTipHeader() As String
      Get
        Return lblHeader.Text
      End Get
      Set(ByVal value As String)
        lblHeader.Text = value
      End Set
    End Property
    Public Property ToolTipDescription() As String
      Get
        Return lblDescription.Text
      End Get
      Set(ByVal value As String)
        lblDescription.Text = value
      End Set
    End Property
    Public Property ToolTipBlock() As String
      Get
        Return lblBlock.Text
      End Get
      Set(ByVal value As String)
        lblBlock.Text = value
      End Set
    End Property
    Public Property ToolTipLocation() As Point
      Get
        Return Location
      End Get
      Set(ByVal value As Point)
        Location = value
      End Set
    End Property

#End Region

#Region "Layout Automation"
    Public Sub ToolTipLayout()
      ToolTipLayout_Header()
      ToolTipLayout_Description()
      ToolTipLayout_Block()
    End Sub
    Private Sub ToolTipLayout_Header()
      'Start off with a zero height.
      Dim iHeight As Integer = 0
      With Me.lblIcon
        If .Image Is Nothing Then
          .Width = 0
        Else
          .Width = .Image.Width + 6
          ' Header height is the larger of the icon height plus 6 and the measured text height
          ' plus 5; for a 24-pixel icon and text measuring 18.4, that is Max(30, 23) = 30.
          iHeight = .Image.Height + 6
        End If
      End With

      With Me.lblHeader
        If .Text.Length > 0 Then
          Dim szMeasure As SizeF = EH_FontServer.MeasureString(.Text, .Font, .Width)
          iHeight = Math.Max(iHeight, Convert.ToInt32(szMeasure.Height + 5))
        End If
      End With

      Me.pnlHeader.Height = iHeight
    End Sub
    Private Sub ToolTipLayout_Description()
      With Me.lblDescription
        ' Empty text collapses the label to zero height, so it takes up no space in the form.
        If .Text.Length = 0 Then
          .Height = 0
        Else
          Dim measure As SizeF = EH_FontServer.MeasureString( _
            .Text, _
            .Font, _
            .Width)
          .Height = Convert.ToInt32(measure.Height + 10)
        End If
      End With
    End Sub
    Private Sub ToolTipLayout_Block()
      With Me.lblBlock

        If .Text.Length = 0 Then
          'No text. Set inner area to minimal
          Me.pnlImage.Height = 0
        Else
          'some text. set inner area to measured number.
          Dim measure As SizeF = EH_FontServer.MeasureString(.Text, .Font, .Width)
          ' Keeps the panel's existing margin around the label: with a 50-pixel panel, a 40-pixel
          ' label and text measuring 20.2, the panel becomes 25 + 10 = 35.
          Me.pnlImage.Height = Convert.ToInt32(measure.Height + 5) + (Me.pnlImage.Height - .Height)
        End If

      End With
      With Me
        ' Adds the non-client border height so that the client area ends exactly at the panel's
        ' bottom edge.
        .Height = Me.pnlImage.Bottom + (.Height - .ClientRectangle.Height)
      End With
    End Sub
#End Region

  End Class

End Namespace
