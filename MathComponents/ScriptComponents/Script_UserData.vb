' Holds a script's main source, its additional source and a list of referenced assembly names, and
' saves them to and restores them from a GH_IO archive, with Write and Read using matching item
' names.
Namespace ScriptComponents
  Public Class Script_UserData
    Implements GH_IO.GH_ISerializable

    Public m_code_script As String
    Public m_code_add As String
    Public m_ref_assemblies As New List(Of String)

    Public Sub New()

    End Sub

    Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements GH_IO.GH_ISerializable.Write
      ' Null or empty sources are not written, so Read sets them to empty strings.
      If Not String.IsNullOrEmpty(m_code_script) Then writer.SetString("ScriptSource", m_code_script)
      If Not String.IsNullOrEmpty(m_code_add) Then writer.SetString("AdditionalSource", m_code_add)
      writer.SetInt32("ReferenceCount", m_ref_assemblies.Count)
      For i As Integer = 0 To m_ref_assemblies.Count - 1
        ' Each reference is stored under the same name with its index, from 0 to the count written
        ' above.
        writer.SetString("Reference", i, m_ref_assemblies.Item(i))
      Next
      Return True
    End Function

    Public Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean Implements GH_IO.GH_ISerializable.Read
      If reader.ItemExists("ScriptSource") Then
        m_code_script = reader.GetString("ScriptSource")
      ElseIf reader.ChunkExists("UserCode") Then
        m_code_script = reader.FindChunk("UserCode").GetString("Source")
      Else
        m_code_script = String.Empty
      End If
      If reader.ItemExists("AdditionalSource") Then
        m_code_add = reader.GetString("AdditionalSource")
      Else
        m_code_add = String.Empty
      End If
      ' Clearing first makes a read replace any existing references rather than append to them.
      m_ref_assemblies.Clear()
      If reader.ItemExists("ReferenceCount") Then
        Dim rc As Int32 = reader.GetInt32("ReferenceCount")
        For i As Integer = 0 To rc - 1
          m_ref_assemblies.Add(reader.GetString("Reference", i))
        Next
      End If
      Return True
    End Function
  End Class
End Namespace
