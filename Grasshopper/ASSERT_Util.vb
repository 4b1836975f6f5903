' Logs a failed assertion as an error, then shows a modal dialog listing the call stack frames
' from the assertion's caller outward. The beep routines accept tone arguments but make no sound.
Imports System.Diagnostics

Public Module ASSERT_Util
#Region " Assertion "
  Public Sub ASSERT(ByVal condition As Boolean, Optional ByVal message As String = "")
    If condition Then Return
    Kernel.EH_LogServer.AddMessage(message, Kernel.EH_RuntimeMessageType.Error, Nothing)
    ' Passing True asks for file names and line numbers, which are only available when debug
    ' symbols can be found.
    Dim st As StackTrace = New StackTrace(True)
    ' With no frames, the error has already been logged, so no dialog is shown.
    If st.FrameCount = 0 Then Return
    Dim marker As Boolean = False

    Dim form As New GUI.EH_ASSERT_DIALOG
    form.Message = message

    For i As Integer = 0 To (st.FrameCount - 1)
      Dim sf As StackFrame = st.GetFrame(i)
      Dim method As String = String.Empty
      Dim type As String = String.Empty
      Dim file As String = String.Empty
      Dim pos As String = String.Empty
      ' Each lookup has its own Try, so a frame missing its method, type, file or line only gets a
      ' placeholder for that field.
      Try
        method = sf.GetMethod.Name
        If String.IsNullOrEmpty(method) Then Throw New Exception("Unknown type")
      Catch ex As Exception
        method = "<Unknown>"
      End Try
      Try
        type = sf.GetMethod.DeclaringType.Name
        If String.IsNullOrEmpty(type) Then Throw New Exception("Unknown type")
      Catch ex As Exception
        type = ".."
      End Try
      Try
        file = sf.GetFileName()
        If String.IsNullOrEmpty(file) Then Throw New Exception("Unknown file")
      Catch ex As Exception
        file = "Remote file"
      End Try
      Try
        ' A line number of 0 means no symbol information, so it is shown as unknown.
        If sf.GetFileLineNumber = 0 Then Throw New Exception("Unknown line number")
        pos = String.Format(" (line: {0})", sf.GetFileLineNumber)
      Catch ex As Exception
        pos = " (line: <unknown>)"
      End Try

      ' Frame 0 is ASSERT itself. The marker makes only the frames after it (its callers) reach
      ' the dialog. Any later method named ASSERT is also skipped.
      If method = "ASSERT" Then
        marker = True
        Continue For
      End If

      If marker Then
        form.AddFrame(method, type, file, pos)
      End If
    Next

    GUI.EH_FormPlacementUtil.CenterFormOnScreen(form, True)
    form.ShowDialog()
    ' The form was shown with ShowDialog, so it is disposed here once the dialog is closed.
    form.Dispose()
  End Sub
#End Region

#Region " Beep Emulation "
  ''' <summary>
  ''' The duration is ignored too, so callers are not delayed.
  ''' </summary>
  Public Sub Beep(ByVal Frequency As Integer, ByVal Duration As Integer)
    'Do nothing
  End Sub
  Public Sub Beep(ByVal Frequency As Integer, ByVal Duration As Integer, ByVal Repeats As Integer)
    'Do nothing
  End Sub
  Public Sub Beep(ByVal Frequencies() As Integer, ByVal Duration As Integer)
    'Do nothing
  End Sub
#End Region

End Module
