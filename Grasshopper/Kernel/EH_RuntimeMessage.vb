' Keeps an in-memory event log for the running instance. EH_RuntimeMessage is a read-only record
' stamped with the time it is constructed. EH_LogServer holds one shared list of these records and
' appends to it through AddMessage. It also forwards warnings and errors to the definition
' editor's status bar when an editor exists. CreateHTML turns the list into a standalone HTML
' page, filtering by message type and marking time gaps between entries.
Imports Grasshopper.Plugin

Namespace Kernel
Public Class EH_RuntimeMessage

  Protected m_Event As DateTime
  Protected m_Type As EH_RuntimeMessageType
  Protected m_Message As String
  Protected m_Source As String

  Sub New(ByVal nMessage As String, Optional ByVal nType As EH_RuntimeMessageType = Grasshopper.Kernel.EH_RuntimeMessageType.Info, Optional ByVal nSource As String = Nothing)
    ' The timestamp is taken here, not when the message is logged, so the log's time differences
    ' compare creation times.
    m_Event = DateTime.Now
    m_Message = nMessage
    m_Source = nSource
    m_Type = nType
  End Sub


  ReadOnly Property [Event]() As DateTime
    Get
      Return m_Event
    End Get
  End Property
  ReadOnly Property Type() As EH_RuntimeMessageType
    Get
      Return m_Type
    End Get
  End Property
  ReadOnly Property Message() As String
    Get
      Return m_Message
    End Get
  End Property
  ReadOnly Property Source() As String
    Get
      Return m_Source
    End Get
  End Property
  ReadOnly Property HasSource() As Boolean
    Get
      ' Only Nothing counts as missing; any other string is reported as a source.
      Return Not (m_Source Is Nothing)
    End Get
  End Property

End Class

Public NotInheritable Class EH_LogServer

  ''' <summary>
  ''' The list is shared by the whole process and nothing here removes entries, so it grows with
  ''' every message.
  ''' </summary>
  Protected Shared m_MessageLog As New List(Of EH_RuntimeMessage)

  Public Shared Function DisplayException(Optional ByVal iText As String = "An unhandled error occured", Optional ByVal iButtons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal iIcon As MessageBoxIcon = MessageBoxIcon.Error) As DialogResult
    ' Button1 is the default button, and the dialog's result is handed back to the caller.
    Return MessageBox.Show(iText, "Grasshopper error", iButtons, iIcon, MessageBoxDefaultButton.Button1)
  End Function


  ''' <summary>
  ''' The private constructor means the class is used only through its shared members.
  ''' </summary>
  Private Sub New()

  End Sub
  Public Shared Sub AddMessage(ByVal iMessage As EH_RuntimeMessage)
    m_MessageLog.Add(iMessage)

    ' Info messages are only logged; warnings and errors also reach the editor's status bar, and
    ' that step is skipped while no editor exists.
    Select Case iMessage.Type
      Case EH_RuntimeMessageType.Warning, EH_RuntimeMessageType.Error
        If EH_InstanceServer.DefinitionEditor IsNot Nothing Then
          EH_InstanceServer.DefinitionEditor.SetStatusBarEvent(iMessage)
        End If

    End Select

  End Sub
  Public Shared Sub AddMessage(ByVal iMessage As String, Optional ByVal iType As EH_RuntimeMessageType = Grasshopper.Kernel.EH_RuntimeMessageType.Info, Optional ByVal iSource As String = Nothing)
    AddMessage(New EH_RuntimeMessage(iMessage, iType, iSource))
  End Sub

  Public Shared ReadOnly Property MessageLog() As List(Of EH_RuntimeMessage)
    Get
      ' Returns the live list, so callers see later messages, and any change they make alters the
      ' log itself.
      Return m_MessageLog
    End Get
  End Property

  Public Shared Function CreateHTML(ByVal bIncludeInfo As Boolean, ByVal bIncludeWarnings As Boolean, ByVal bIncludeErrors As Boolean) As String
    Dim html As New List(Of String)

    html.Add("<!DOCTYPE HTML PUBLIC ""-//W3C//DTD HTML 4.0 Transitional//EN"">")
    html.Add("<HTML>")
    html.Add("<HEAD>")
    html.Add("  <META HTTP-EQUIV=""CONTENT-TYPE"" CONTENT=""text/html; charset=windows-1252"">")
    html.Add(String.Format("  <TITLE>{0}</TITLE>", "Grasshopper log"))
    html.Add(String.Format("  <META NAME=""GENERATOR"" CONTENT=""Grasshopper ({0})"">", EH_GrasshopperPlugin.CurrentVersion.ToString))
    html.Add("</HEAD>")
    html.Add("")
    html.Add("")
    html.Add("<BODY LANG=""en-US"" DIR=""LTR"">")
    html.Add("<P><FONT COLOR=""#000080""><H3>")
    html.Add("Grasshopper Event Log")
    html.Add("</H3></FONT><HR></P>")
    html.Add("")
    html.Add("<P><FONT COLOR=""#000000""><FONT SIZE=3 STYLE=""font-size: 12pt"">")
    html.Add("This document contains the log as recorded by the currently active instance of Grasshopper. ")
    html.Add("The log does not monitor all activity, but key events in the plugin execution are recorded for debugging purposes. ")
    html.Add("If you experience problems running the Grasshopper plugin, you may be asked to supply this log. ")
    html.Add("It contains no personal information whatsoever, nor any other information that is not directly related to Grasshopper. ")
    html.Add("The contents of the entire log can be viewed using this window, there is no hidden information stashed anywhere else.")
    html.Add("</FONT></FONT></P><BR>")
    html.Add("")
    html.Add("<P>")
    html.Add(String.Format("<FONT SIZE=3 STYLE=""font-size: 10pt""><I><A HREF=""mailto:{0}?subject=Regarding: Grasshopper log report."" TARGET=""_blank"">", "developer@devteam.example"))
    html.Add("Developer contact")
    html.Add("</A></I></FONT></FONT>")
    html.Add("</P><BR><BR>")
    html.Add("")
    html.Add("Log start:")
    html.Add("<HR>")

    For i As Integer = 0 To MessageLog.Count - 1
      Dim rec As EH_RuntimeMessage = MessageLog(i)
      ' A type not named in these cases is never filtered out and is drawn on white.
      Select Case rec.Type
        Case EH_RuntimeMessageType.Info
          If bIncludeInfo = False Then Continue For
        Case EH_RuntimeMessageType.Warning
          If bIncludeWarnings = False Then Continue For
        Case EH_RuntimeMessageType.Error
          If bIncludeErrors = False Then Continue For
      End Select

      ' The first entry always shows +0ms.
      Dim TimeDiff As New TimeSpan(0)
      If i > 0 Then
        ' The gap is measured to the previous entry in the log even when that entry was filtered
        ' out; for example, entries at 10:00:00.000 and 10:00:02.500 print '(+2500ms)' and, being
        ' more than one second apart, get a rule between them.
        TimeDiff = rec.Event - MessageLog(i - 1).Event
        If TimeDiff.TotalSeconds > 1 Then
          html.Add("<HR>")
        End If
      End If

      Dim BackColor As String = "#ffffff"
      Dim ForeColor As String = "#000000"
      Select Case rec.Type
        Case EH_RuntimeMessageType.Warning
          BackColor = "#ff8300"
          ForeColor = "#000000"
        Case EH_RuntimeMessageType.Error
          BackColor = "#cc0000"
          ForeColor = "#000000"
      End Select

      html.Add(String.Format("<P STYLE=""background: {0}""> <FONT COLOR=""{1}""><FONT SIZE=3 STYLE=""font-size: 10pt"">", BackColor, ForeColor))
      ' The 0 format rounds the milliseconds to a whole number.
      html.Add(String.Format("{0} (+{1:0}ms):  {2}", rec.Event.ToLongTimeString, TimeDiff.TotalMilliseconds, rec.Message))
      html.Add("<BR></FONT></FONT></P>")
    Next


    html.Add("</BODY>")
    html.Add("</HTML>")

    ' Lines are joined with the platform newline, and the page ends without a trailing newline.
    Return String.Join(vbNewLine, html.ToArray)

  End Function

End Class

End Namespace
