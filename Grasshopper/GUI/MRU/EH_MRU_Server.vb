' Keeps the recent-file list in memory, ordered by date, and stores it in the current user's
' registry under an MRU key beneath the settings base path. ReadList replaces the list with what
' GetAllMRU parses, AppendNewMRU adds or moves a path, and WriteList rewrites the key with the
' newest 100 entries. Registry exceptions are swallowed, so an unreadable key yields an empty list
' and a failed write raises nothing.
Imports Microsoft.Win32
Imports Grasshopper.Plugin

Namespace GUI.MRU

  Public Class EH_MRU_Server

    ''' <summary>
    ''' Sorted by date ascending, so the newest record is last; adding a date already present makes
    ''' Add throw.
    ''' </summary>
    Private m_List As SortedList(Of Date, String)

    Public Sub New()
      m_List = New SortedList(Of Date, String)
    End Sub

    Public Sub ReadList()

      m_List.Clear()
      ' GetAllMRU returns a new list, so a list obtained earlier through Records is left cleared
      ' rather than refreshed.
      m_List = GetAllMRU()

    End Sub

    Public Sub WriteList()

      Try

        Using _root_key As RegistryKey = Registry.CurrentUser.OpenSubKey(EH_SettingsServer.RegistryBasePath, True)
        If _root_key Is Nothing Then Return

        ' The whole key is dropped first so numbered values from a longer earlier list don't
        ' survive; False keeps a missing key from throwing.
        _root_key.DeleteSubKeyTree("MRU", False)
        Using _sub_key As RegistryKey = _root_key.CreateSubKey("MRU")
        If _sub_key Is Nothing Then Return

        Dim _value As Integer = 0
        ' Only the newest 100 are written, renumbered from 0000: with 130 records, indices 30 to
        ' 129 become values 0000 to 0099, each stored as ticks, a question mark and the path.
        For i As Integer = Math.Max(0, m_List.Count - 100) To m_List.Count - 1
          _sub_key.SetValue(String.Format("{0:0000}", _value), String.Format("{0}?{1}", m_List.Keys(i).Ticks, m_List.Values(i)))
          _value += 1
        Next
        ' Mono writes a changed key to disk when it is closed, else only seconds later.
        _sub_key.Close()
        _root_key.Close()
        End Using
        End Using

      Catch ex As Exception
      End Try

    End Sub

    Public Sub DestroyMRURecords()

      Try
        Dim _root_key As RegistryKey = Registry.CurrentUser.OpenSubKey(EH_SettingsServer.RegistryBasePath, True)
        If _root_key Is Nothing Then Return

        ' The in-memory list is cleared only after the registry key is deleted; a missing base key
        ' leaves it intact.
        _root_key.DeleteSubKeyTree("MRU", False)
        m_List.Clear()

      Catch ex As Exception
      End Try

    End Sub

    Public ReadOnly Property Records() As SortedList(Of Date, String)
      Get
        Return m_List
      End Get
    End Property

    Public ReadOnly Property MRURecordCount() As Integer
      Get
        Return m_List.Count
      End Get
    End Property

    Public Sub AppendNewMRU(ByVal iDate As Date, ByVal iPath As String)

      ' The first record with the same path, ignoring case, is removed, so reopening a file moves
      ' it to the newest end instead of listing it twice.
      If m_List.Values.Count > 0 Then
        For i As Integer = 0 To m_List.Values.Count - 1
          If m_List.Values(i).Equals(iPath, StringComparison.OrdinalIgnoreCase) Then
            m_List.RemoveAt(i)
            Exit For
          End If
        Next
      End If

      m_List.Add(iDate, iPath)

    End Sub

    Private Function GetAllMRU() As SortedList(Of Date, String)

      Try

        Dim _records As New SortedList(Of Date, String)

        Using _root_key As RegistryKey = Registry.CurrentUser.OpenSubKey(EH_SettingsServer.RegistryBasePath)
        If _root_key Is Nothing Then Return _records

        Using _sub_key As RegistryKey = _root_key.OpenSubKey("MRU")
        If _sub_key Is Nothing Then Return _records

        Dim _sub_value_names() As String = _sub_key.GetValueNames()
        If _sub_value_names Is Nothing Then Return _records

        For Each _value_name As String In _sub_value_names
          Try

            Dim _value As Object = _sub_key.GetValue(_value_name)
            If _value Is Nothing Then Continue For

            ' An entry must split into exactly two non-empty parts. A path containing a question
            ' mark, an empty path, a non-string value, unparseable ticks or a duplicate date skips
            ' only that entry.
            Dim _value_parts() As String = DirectCast(_value, String).Split("?".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
            If _value_parts Is Nothing Then Continue For
            If _value_parts.Length <> 2 Then Continue For

            Dim _tick As Long = Long.Parse(_value_parts(0))
            _records.Add(New Date(_tick), _value_parts(1))

          Catch ex As Exception
          End Try
        Next

        Return _records
        End Using
        End Using

      Catch ex As Exception
        Return New SortedList(Of Date, String)
      End Try

    End Function

  End Class

End Namespace
