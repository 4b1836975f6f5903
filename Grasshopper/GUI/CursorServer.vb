' Maps cursor names to .cur file paths under the application's cursor folder and turns them into
' Windows Forms cursors on request. The constructor scans once. Lookups ignore case because every
' key is upper-cased. An unknown name or a failed load falls back to the default cursor. A small
' event-args class carries a delay and a start position.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Collections.Generic
Imports Grasshopper.Plugin

#End Region

Namespace GUI

    Public NotInheritable Class EH_CursorServer

#Region "Members"

        Protected m_Cursors As New SortedDictionary(Of String, String)

#End Region

#Region "Constructors"

        Sub New()

            ReferenceCursors()

        End Sub

#End Region

#Region "Public Methods"

        Public Function ReferenceCursors() As Integer

            ' Defaults to the 8bit folder; Replace collapses the doubled backslash produced when
            ' the base directory already ends with one.
            Dim cursorFolder As String = String.Format("{0}\Cursors\8bit", EH_InstanceServer.BaseDirectory).Replace("\\", "\")

            With Environment.OSVersion

                If .Platform = PlatformID.Win32NT Then

                    ' NT version 5.0 keeps 8bit, while 5.1 and later or any major version above 5
                    ' switch to 32bit; non-NT platforms stay on 8bit.
                    Select Case .Version.Major

                        Case 5

                            If .Version.Minor >= 1 Then
                                cursorFolder = String.Format("{0}\Cursors\32bit", EH_InstanceServer.BaseDirectory).Replace("\\", "\")
                            End If

                        Case Is > 5

                            cursorFolder = String.Format("{0}\Cursors\32bit", EH_InstanceServer.BaseDirectory).Replace("\\", "\")

                    End Select

                End If
            End With

            ' A missing folder returns zero instead of letting the file search throw.
            If Not Directory.Exists(cursorFolder) Then Return 0
            Return ReferenceCursors(cursorFolder)

        End Function

        Public Function ReferenceCursors(ByVal iDirectory As String) As Integer

            ' Subfolders are searched too, so same-named files in different folders compete for
            ' one key.
            Dim lst As String() = Directory.GetFiles(iDirectory, "*.cur", SearchOption.AllDirectories)
            If lst Is Nothing Then Return 0
            If lst.Length = 0 Then Return 0

            Dim I As Integer = 0

            If Not lst Is Nothing Then

                Dim N As String

                For Each C In lst

                    N = Path.GetFileNameWithoutExtension(C)
                    ' Removing first lets a later file with the same name replace the earlier one;
                    ' Add alone would throw on the duplicate key.
                    DereferenceCursor(N)
                    m_Cursors.Add(N.ToUpper, C)
                    I += 1

                Next

            End If

            ' Counts files read, so duplicate names make this exceed the number of distinct keys.
            Return I

        End Function

        ReadOnly Property Count As Integer
            Get
                Return m_Cursors.Count
            End Get
        End Property

        Function IsCursor(ByVal iName As String) As Boolean
            Return m_Cursors.ContainsKey(iName.ToUpper)
        End Function

        Function DereferenceCursor(ByVal iName As String) As Boolean
            Return m_Cursors.Remove(iName.ToUpper)
        End Function

        Default ReadOnly Property Cursor(ByVal iName As String) As System.Windows.Forms.Cursor
            Get

                Try
                    iName = iName.ToUpper
                    If Not m_Cursors.ContainsKey(iName) Then Return Windows.Forms.Cursors.Default
                    ' Loads the file on every access and wraps the returned handle in a new
                    ' cursor; any exception here returns the default cursor.
                    Return New Windows.Forms.Cursor(LoadCursorFromFile(m_Cursors.Item(iName)))
                Catch ex As Exception
                    Return Windows.Forms.Cursors.Default
                End Try
            End Get
        End Property

        Function AttachCursor(ByVal iControl As Windows.Forms.Control,
                              ByVal iName As String) As Boolean

            If iControl Is Nothing Then Return False
            iControl.Cursor = Cursor(iName)
            Return True

        End Function

        Function ResetCursor(ByVal iControl As Windows.Forms.Control) As Boolean

            If iControl Is Nothing Then Return False
            iControl.Cursor = Windows.Forms.Cursors.Default
            Return True

        End Function

#End Region

#Region "Helpfull Platform Invokes"

        <DllImport("user32.dll", EntryPoint:="LoadCursorFromFile")> _
        Private Shared Function LoadCursorFromFile(ByVal lpFileName As String) As IntPtr
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Holds a delay and the cursor position at the start of a tooltip delay; both are fixed at
    ''' construction.
    ''' </summary>
    Public Class EH_TooltipDelayTrackerEventArgs
        Inherits EventArgs

#Region "Members"

        Protected m_delay As Integer
        Protected m_start As Drawing.Point

#End Region

#Region "Constructors"

        Public Sub New(ByVal nDelay As Integer,
                       ByVal nStart As Drawing.Point)

            m_delay = nDelay
            m_start = nStart

        End Sub

#End Region

#Region "Private Properties"

        ReadOnly Property Delay As Integer
            Get
                Return m_delay
            End Get
        End Property

        ReadOnly Property CursorAtStart As Drawing.Point
            Get
                Return m_start
            End Get
        End Property

#End Region

    End Class

End Namespace
