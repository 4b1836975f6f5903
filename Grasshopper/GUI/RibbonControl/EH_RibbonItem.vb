Imports System.Drawing
Imports Grasshopper.Kernel

Namespace GUI.RibbonControl

  ''' <summary>
  ''' One component icon on a ribbon panel. It stands for an object proxy of the component server.
  ''' </summary>
  Public Class EH_RibbonItem
    Implements IComparable(Of EH_RibbonItem)

    Protected m_proxy As EH_ObjectProxy
    Public Region As Rectangle
    Public Visible As Boolean = True

    Public Sub New(ByVal proxy As EH_ObjectProxy)
      m_proxy = proxy
    End Sub

    Public ReadOnly Property Proxy() As EH_ObjectProxy
      Get
        Return m_proxy
      End Get
    End Property

    Public Function CompareTo(ByVal other As EH_RibbonItem) As Integer Implements IComparable(Of EH_RibbonItem).CompareTo
      Return m_proxy.CompareTo(other.m_proxy)
    End Function

    ''' <summary>
    ''' Draws the icon; a hovered item gets a frame around it.
    ''' </summary>
    Public Sub Render(ByVal g As Graphics, ByVal hover As Boolean)
      If Not Visible Then Return
      If hover Then
        Dim r As Rectangle = Region
        r.Inflate(1, 1)
        Using br As New SolidBrush(Color.FromArgb(60, SystemColors.Highlight))
          g.FillRectangle(br, r)
        End Using
        g.DrawRectangle(SystemPens.Highlight, r)
      End If
      Dim icon As Image = m_proxy.Icon
      If icon IsNot Nothing Then
        g.DrawImage(icon, Region)
      Else
        g.DrawRectangle(SystemPens.ControlDark, Region)
      End If
    End Sub

  End Class

End Namespace
