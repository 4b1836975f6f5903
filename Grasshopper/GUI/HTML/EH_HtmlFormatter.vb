' Builds a standalone HTML 4.0 help page for a component from a title, a description, optional
' further-information and contact links, and a list of coloured remarks. Callers fill the fields
' through the constructors, properties and AddRemark, then call HtmlFormat, which reads them all
' at once and writes each section only when its data is present. The shared HtmlPaletteTag turns
' the palette value stored with each remark into the hex colour written into the markup.
Imports System
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Plugin

Namespace GUI.HTML
Public Class EH_HtmlFormatter

    ''' <summary>
    ''' Read only when a contact link is rendered and Title is Nothing, to supply the page name for
    ''' the mail subject.
    ''' </summary>
    Protected m_Source As IEH_InstanceDescription
    Protected m_Title As String
    Protected m_Description As String
    ''' <summary>
    ''' Created with the formatter so remarks can be appended at once; HtmlFormat renders them in
    ''' insertion order.
    ''' </summary>
    Protected m_Remarks As New List(Of EH_HtmlRemark)
    Protected m_link_webpage As String
    Protected m_link_contact As String


    Public Sub New()
        'Plain
    End Sub

    Public Sub New(ByVal nSource As IEH_InstanceDescription)
        m_Source = nSource
    End Sub
    Public Sub New(ByVal nSource As IEH_InstanceDescription, ByVal nTitle As String)
        Me.New(nSource)
        m_Title = nTitle
    End Sub
    ''' <summary>
    ''' Chains through the two-argument and one-argument constructors, so source, title and
    ''' description all end up set.
    ''' </summary>
    Public Sub New(ByVal nSource As IEH_InstanceDescription, ByVal nTitle As String, ByVal nDescription As String)
        Me.New(nSource, nTitle)
        m_Description = nDescription
    End Sub


    Public Property Title() As String
        Get
            Return m_Title
        End Get
        Set(ByVal value As String)
            m_Title = value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return m_Description
        End Get
        Set(ByVal value As String)
            m_Description = value
        End Set
    End Property

    ''' <summary>
    ''' Hands out the same list HtmlFormat renders from, so callers may add, reorder or clear
    ''' remarks directly instead of going through AddRemark.
    ''' </summary>
    Public ReadOnly Property Remarks() As List(Of EH_HtmlRemark)
        Get
            Return m_Remarks
        End Get
    End Property

    Public Property WebPageURI() As String
        Get
            Return m_link_webpage
        End Get
        Set(ByVal value As String)
            m_link_webpage = value
        End Set
    End Property
    Public Property ContactURI() As String
        Get
            Return m_link_contact
        End Get
        Set(ByVal value As String)
            m_link_contact = value
        End Set
    End Property



    ''' <summary>
    ''' Defaults to black text on a white background; the palette values stay as enum members and
    ''' are converted to colour strings only when HtmlFormat runs.
    ''' </summary>
    Public Sub AddRemark(ByVal text As String, Optional ByVal forecolour As EH_HtmlFormatterPalette = EH_HtmlFormatterPalette.Black, Optional ByVal backcolour As EH_HtmlFormatterPalette = EH_HtmlFormatterPalette.White)
        Dim hr As New EH_HtmlRemark
        hr.m_Text = text
        hr.m_forecolour = forecolour
        hr.m_backcolour = backcolour
        m_Remarks.Add(hr)
    End Sub

    ''' <summary>
    ''' Collects the page as a list of lines and joins them with vbNewLine at the end. Sections are
    ''' guarded by null checks only, so an empty Title or Description still yields an empty heading
    ''' or paragraph, while Nothing leaves that section out.
    ''' </summary>
    Public Function HtmlFormat() As String
        Dim html As New List(Of String)
        html.Add("<!DOCTYPE HTML PUBLIC ""-//W3C//DTD HTML 4.0 Transitional//EN"">")
        html.Add("<HTML>")
        html.Add("<HEAD>")
        html.Add("  <META HTTP-EQUIV=""CONTENT-TYPE"" CONTENT=""text/html; charset=windows-1252"">")
        ' Written even when Title is Nothing, in which case String.Format leaves the TITLE element
        ' empty.
        html.Add(String.Format("  <TITLE>{0}</TITLE>", Title))
        html.Add(String.Format("  <META NAME=""GENERATOR"" CONTENT=""Grasshopper (v{0})"">", EH_GrasshopperPlugin.CurrentVersion.ToString))
        html.Add("</HEAD>")
        html.Add("")
        html.Add("")
        html.Add("<BODY LANG=""en-US"" DIR=""LTR"">")

        '// If a title is present, print it out
        If m_Title Is Nothing = False Then
            html.Add("<P><FONT COLOR=""#000080""><H3>")
            html.Add(m_Title)
            html.Add("</H3></FONT><HR></P>")
            html.Add("")
        End If

        '// If a description is present, print it out
        If m_Description Is Nothing = False Then
            html.Add("<P><FONT COLOR=""#000000""><FONT SIZE=3 STYLE=""font-size: 12pt"">")
            html.Add(m_Description)
            html.Add("</FONT></FONT></P><BR>")
            html.Add("")
        End If

        '// If the instance has any weblinks, add them.
        html.Add("<P>")

        '// Are we adding a further information webpage?
        If m_link_webpage Is Nothing = False Then
            html.Add(String.Format("<FONT SIZE=3 STYLE=""font-size: 10pt""><I><A HREF=""{0}"" TARGET=""_blank"">", m_link_webpage))
            html.Add("Further information")
            html.Add("</A></I></FONT></FONT><BR>")
        End If

        '// Are we adding the developer contact link?
        If m_link_contact Is Nothing = False Then
            ' When Title is Nothing the mail subject falls back to the source's Name, so this path
            ' needs a formatter built with a source. For example, Title Nothing and a source named
            ' Loft give the subject "Regarding: Loft (Grasshopper)".
            Dim pagetitle As String = Title
            If pagetitle Is Nothing Then pagetitle = m_Source.Name
            html.Add(String.Format("<FONT SIZE=3 STYLE=""font-size: 10pt""><I><A HREF=""mailto:{0}?subject=Regarding: {1} (Grasshopper)"" TARGET=""_blank"">", m_link_contact, pagetitle))
            html.Add("Developer contact")
            html.Add("</A></I></FONT></FONT>")
        End If

        ' The links paragraph is always closed here, so with neither link set the page simply
        ' contains an empty paragraph.
        html.Add("</P><BR>")
        html.Add("")

        '// Do we have any remarks to add?
        If m_Remarks.Count > 0 Then

            ' The rule, heading and list appear only when at least one remark exists.
            html.Add("<HR>")
            html.Add("<FONT COLOR=""#000000""><FONT SIZE=3 STYLE=""font-size: 10pt"">")
            html.Add("Remarks:")
            html.Add("</FONT></FONT>")
            html.Add("")
            html.Add("<UL>")
            For Each remark As EH_HtmlRemark In m_Remarks
                ' Background and text colour come from each remark's own palette pair, so one list
                ' can mix highlighted and plain entries.
                html.Add(String.Format("<LI><P STYLE=""background: {0}""><FONT COLOR=""{1}""><FONT SIZE=3 STYLE=""font-size: 10pt"">", HtmlPaletteTag(remark.m_backcolour), HtmlPaletteTag(remark.m_forecolour)))
                html.Add(remark.m_Text)
                html.Add("<BR></FONT></FONT></P>")
            Next
            html.Add("</UL>")
            html.Add("")

        End If

        html.Add("</BODY>")
        html.Add("</HTML>")

        Return String.Join(vbNewLine, html.ToArray)
    End Function
    ''' <summary>
    ''' Maps each palette member to a six-digit hex colour string for HTML attributes; it is Shared
    ''' so it can be used without a formatter.
    ''' </summary>
    Public Shared Function HtmlPaletteTag(ByVal palette As EH_HtmlFormatterPalette) As String
        Select Case palette
            Case EH_HtmlFormatterPalette.Black
                Return "#000000"
            Case EH_HtmlFormatterPalette.White
                Return "#ffffff"
            Case EH_HtmlFormatterPalette.Gray
                Return "#bfbfbf"
            Case EH_HtmlFormatterPalette.Red
                Return "#cc0000"
            Case EH_HtmlFormatterPalette.Green
                Return "#30ba00"
            Case EH_HtmlFormatterPalette.Blue
                Return "#0400ab"
            Case EH_HtmlFormatterPalette.Cyan
                Return "#00ca72"
            Case EH_HtmlFormatterPalette.Magenta
                Return "#ea0062"
            Case EH_HtmlFormatterPalette.Yellow
                Return "#ff8300"
            ' Any value outside the nine named members trips the debug assertion and still yields
            ' black, so rendering carries on.
            Case Else
                ASSERT_Util.ASSERT(False, "Unknown EH_HtmlFormatterPalette tag")
                Return "#000000"
        End Select
    End Function


End Class
End Namespace
