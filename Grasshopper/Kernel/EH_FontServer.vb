' Supplies the shared fonts used across the application and measures text with them. Each font is
' built once, on first use of the class, by CreateFont. CreateFont falls back from the requested
' family to a case-insensitive match among the installed families, then to the default control
' font's family, and drops the style when a family lacks it. All text is measured on one shared
' Graphics backed by a 1×1 bitmap, so measuring needs no visible control.
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Imports System.CodeDom
Imports System.ComponentModel
Imports Grasshopper.GUI.Canvas

Namespace Kernel
  Public NotInheritable Class EH_FontServer

#Region "Private constructor "
    Private Sub New()

    End Sub
#End Region

#Region "fonts"

    ''' <summary>
    ''' These initializers run in order the first time the class is used. Each font instance is
    ''' handed to every caller, so disposing one would affect every later user.
    ''' </summary>
    Private Shared m_ScriptSmall As Font = CreateFont("Comic Sans MS", 8.0F, FontStyle.Italic)
    Private Shared m_Script As Font = CreateFont("Comic Sans MS", 10.0F, FontStyle.Italic)
    Private Shared m_Small As Font = CreateFont("Arial", 6.0F, FontStyle.Regular)
    Private Shared m_Standard As Font = CreateFont("Arial", 8.0F, FontStyle.Regular)
    Private Shared m_StandardBold As Font = CreateFont("Arial", 8.0F, FontStyle.Bold)
    Private Shared m_StandardItalic As Font = CreateFont("Arial", 8.0F, FontStyle.Italic)
    Private Shared m_Large As Font = CreateFont("Arial", 10.0F, FontStyle.Bold)
    Private Shared m_MonospacedSmall As Font = CreateFont("Courier New", 8.0F, FontStyle.Regular)
    Private Shared m_Monospaced As Font = CreateFont("Courier New", 10.0F, FontStyle.Regular)

#End Region

#Region "Create a font"
    Private Shared Function CreateFont(ByVal family As String, ByVal size As Single, ByVal style As FontStyle) As Font
      Try
        Return New Font(family, size, style)
      Catch ex As Exception
        ' Any exception from the constructor is logged as a missing family, and the search below
        ' runs instead.
        EH_LogServer.AddMessage("Font family: " & family & " is not available on this system", EH_RuntimeMessageType.Warning, "EH_FontServer")
      End Try

      For Each FF As FontFamily In FontFamily.Families
        If Not FF.Name.Equals(family, StringComparison.OrdinalIgnoreCase) Then Continue For
        ' A family without the requested style still gets a font, built with the default style.
        If FF.IsStyleAvailable(style) Then Return New Font(FF, size, style)
        Return New Font(FF, size)
      Next

      REM Couldn't find family so let's create it from the system default family.
      Dim DefaultFF As FontFamily = Control.DefaultFont.FontFamily
      ' This is the last resort: the default control font's family, with the same style fallback
      ' as above.
      If DefaultFF.IsStyleAvailable(style) Then Return New Font(DefaultFF, size, style)
      Return New Font(DefaultFF, size)
    End Function
#End Region

#Region "Properties of fonts"
    Public Shared ReadOnly Property ScriptSmall() As Font
      Get
        Return m_ScriptSmall
      End Get
    End Property
    Public Shared ReadOnly Property Script() As Font
      Get
        Return m_Script
      End Get
    End Property
    Public Shared ReadOnly Property Monospaced() As Font
      Get
        Return m_Monospaced
      End Get
    End Property
    Public Shared ReadOnly Property MonospacedSmall() As Font
      Get
        Return m_MonospacedSmall
      End Get
    End Property
    Public Shared ReadOnly Property Small() As Font
      Get
        Return m_Small
      End Get
    End Property
    Public Shared ReadOnly Property Standard() As Font
      Get
        Return m_Standard
      End Get
    End Property
    Public Shared ReadOnly Property StandardBold() As Font
      Get
        Return m_StandardBold
      End Get
    End Property
    Public Shared ReadOnly Property StandardItalic() As Font
      Get
        Return m_StandardItalic
      End Get
    End Property
    Public Shared ReadOnly Property Large() As Font
      Get
        Return m_Large
      End Get
    End Property
#End Region

#Region "Ad hoc graphics"
    ''' <summary>
    ''' The bitmap serves only as a surface to measure against, and its pixels are never read.
    ''' </summary>
    Private Shared m_Graphics As Graphics = System.Drawing.Graphics.FromImage(New Bitmap(1, 1, Imaging.PixelFormat.Format24bppRgb))
    Public Shared Function MeasureString(ByVal iString As String, ByVal iFont As Font) As SizeF
      Return m_Graphics.MeasureString(iString, iFont)
    End Function
    Public Shared Function MeasureString(ByVal iString As String, ByVal iFont As Font, ByVal iMaxWidth As Single) As SizeF
      ' Text wraps at this width. Convert.ToInt32 rounds halves to even, so a maximum width of
      ' 100.5 becomes 100.
      Return m_Graphics.MeasureString(iString, iFont, Convert.ToInt32(iMaxWidth))
    End Function
    Public Shared Function MeasureString(ByVal iString As String, ByVal iFont As Font, ByVal iLayout As SizeF) As SizeF
      ' The layout size bounds both wrapping and height. Near alignment on both axes anchors the
      ' text at the top-left.
      Using SF As StringFormat = New StringFormat
        SF.Alignment = StringAlignment.Near
        SF.LineAlignment = StringAlignment.Near
        Return m_Graphics.MeasureString(iString, iFont, iLayout, SF)
      End Using
    End Function
#End Region

#Region "Width of string"
    Public Shared Function StringWidth(ByVal iString As String, ByVal iFont As Font) As Integer
      ' Rounds up so the whole measured width fits. A measured width of 41.2 gives 42.
      Return Convert.ToInt32(Math.Ceiling(m_Graphics.MeasureString(iString, iFont).Width))
    End Function
    ''' <summary>
    ''' Returns the width of the widest string, rounded up once at the end; an empty array gives 0.
    ''' Example: widths of 30.4 and 52.1 give 53.
    ''' </summary>
    Public Shared Function StringWidth(ByVal iStrings As String(), ByVal iFont As Font) As Integer
      Dim W As Single = 0
      For Each S As String In iStrings
        Dim s_size As SizeF = MeasureString(S, iFont)
        W = Math.Max(W, s_size.Width)
      Next
      Return Convert.ToInt32(Math.Ceiling(W))
    End Function
#End Region

  End Class
End Namespace
