' Keeps a per-user table of typed settings, loaded from the current user's registry when the
' server is created and written back by WritePersistentSettings. Each entry is an EH_SingleSetting
' holding a key, a boxed value and a type tag. SetValue overloads replace entries. GetValue
' overloads return the stored value converted to the requested type, or, when the key is absent,
' store and return the caller's default so it is persisted on the next write. Values travel
' through the registry as strings made of a four-character type prefix followed by text, such as
' int-42.
Imports System
Imports Microsoft.Win32
Imports Grasshopper.Kernel

Namespace Plugin
  Public Class EH_SettingsServer

    ''' <summary>
    ''' Holds one entry per key, kept in key order.
    ''' </summary>
    Private m_Table As New SortedDictionary(Of String, EH_SingleSetting)

    Public Sub New()
      ReadPersistentSettings()
    End Sub

    Public Sub ReadPersistentSettings()
      ' A missing settings key means nothing has been saved yet, so the table starts empty.
      Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey(EH_SettingsServer.RegistryBasePath)
      Dim nSetting As EH_SingleSetting
      Dim nKey As String
      If (key Is Nothing) Then Return

      ' Each value under the key is parsed on its own, and ReadFromRegistry reopens the key for
      ' each one. Values it rejects are skipped rather than ending the load.
      For Each nKey In key.GetValueNames
        nSetting = New EH_SingleSetting
        If (nSetting.ReadFromRegistry(EH_SettingsServer.RegistryBasePath, nKey)) Then
          ' Add throws on a key already in the table, so this expects to run before any SetValue
          ' or earlier load has added the same names; the constructor calls it on an empty table.
          m_Table.Add(nSetting.key, nSetting)
        End If
      Next
      key.Close()

    End Sub
    Public Sub WritePersistentSettings()

      ' Runs before any value is formatted, since WriteToRegistry builds its strings with
      ' String.Format under the current thread culture, which decides for example the decimal
      ' separator of doubles.
      EH_InstanceServer.EnforceInvariantCulture()

      ' Only writes. Registry values whose keys are not in the table are left untouched, and
      ' entries of the null type write nothing.
      For Each nSetting As EH_SingleSetting In m_Table.Values
        nSetting.WriteToRegistry(EH_SettingsServer.RegistryBasePath)
      Next

    End Sub

    ''' <summary>
    ''' The single HKCU subkey shared by loading, saving and every EH_SingleSetting read and write.
    ''' </summary>
    Public Shared ReadOnly Property RegistryBasePath() As String
      Get
        Return "Software\\TelteRa\\Rhinoceros\\4.0\\Scheme: Default\\Plug-ins\\b45a29b1-4343-4035-989e-044e8580d9cf\\Settings"
      End Get
    End Property

    ''' <summary>
    ''' Replaces any entry with the same key, so the latest SetValue wins and the stored type may
    ''' change with it.
    ''' </summary>
    Private Sub SetInstance(ByVal iInstance As EH_SingleSetting)
      If (m_Table.ContainsKey(iInstance.key)) Then m_Table.Remove(iInstance.key)
      m_Table.Add(iInstance.key, iInstance)
    End Sub
    ''' <summary>
    ''' Stores a key with no value and the null type tag; WriteToRegistry writes nothing for such an
    ''' entry.
    ''' </summary>
    Public Sub SetValue(ByVal iKey As String)
      Dim nSetting As New EH_SingleSetting(iKey)
      SetInstance(nSetting)
    End Sub
    Public Sub SetValue(ByVal iKey As String, ByVal iValue As Boolean)
      Dim nSetting As New EH_SingleSetting(iKey, iValue)
      SetInstance(nSetting)
    End Sub
    Public Sub SetValue(ByVal iKey As String, ByVal iValue As Byte)
      Dim nSetting As New EH_SingleSetting(iKey, iValue)
      SetInstance(nSetting)
    End Sub
    Public Sub SetValue(ByVal iKey As String, ByVal iValue As Integer)
      Dim nSetting As New EH_SingleSetting(iKey, iValue)
      SetInstance(nSetting)
    End Sub
    Public Sub SetValue(ByVal iKey As String, ByVal iValue As Double)
      Dim nSetting As New EH_SingleSetting(iKey, iValue)
      SetInstance(nSetting)
    End Sub
    Public Sub SetValue(ByVal iKey As String, ByVal iValue As Char)
      Dim nSetting As New EH_SingleSetting(iKey, iValue)
      SetInstance(nSetting)
    End Sub
    Public Sub SetValue(ByVal iKey As String, ByVal iValue As String)
      Dim nSetting As New EH_SingleSetting(iKey, iValue)
      SetInstance(nSetting)
    End Sub
    Public Sub SetValue(ByVal iKey As String, ByVal iValue As Date)
      Dim nSetting As New EH_SingleSetting(iKey, iValue)
      SetInstance(nSetting)
    End Sub

    Public Sub SetValue(ByVal iKey As String, ByVal iValue As System.Drawing.Color)
      Dim nSetting As New EH_SingleSetting(iKey, iValue)
      SetInstance(nSetting)
    End Sub
    Public Sub SetValue(ByVal iKey As String, ByVal iValue As System.Drawing.Point)
      Dim nSetting As New EH_SingleSetting(iKey, iValue)
      SetInstance(nSetting)
    End Sub
    Public Sub SetValue(ByVal iKey As String, ByVal iValue As System.Drawing.Size)
      Dim nSetting As New EH_SingleSetting(iKey, iValue)
      SetInstance(nSetting)
    End Sub
    Public Sub SetValue(ByVal iKey As String, ByVal iValue As System.Drawing.Rectangle)
      Dim nSetting As New EH_SingleSetting(iKey, iValue)
      SetInstance(nSetting)
    End Sub

    ''' <summary>
    ''' Returns Nothing for an absent key, which the GetValue overloads treat as a cue to insert
    ''' their default.
    ''' </summary>
    Private Function GetInstance(ByVal iKey As String) As EH_SingleSetting
      If (m_Table.ContainsKey(iKey)) Then Return m_Table(iKey)
      Return Nothing
    End Function
    ''' <summary>
    ''' Reads and defaults together. An absent key is stored with iDefault, so it is written out
    ''' later. A present key goes through _String, which formats whatever type is stored: an Integer
    ''' 42 returns "42", and a null value gives an empty string.
    ''' </summary>
    Public Function GetValue(ByVal iKey As String, ByVal iDefault As String) As String
      Dim nValue As String = iDefault
      Dim nSetting As EH_SingleSetting = GetInstance(iKey)
      If nSetting Is Nothing Then
        SetValue(iKey, iDefault)
      Else
        nValue = nSetting._String
      End If
      Return nValue
    End Function
    ''' <summary>
    ''' The non-string overloads convert the stored object with CBool, CInt, CType and the like, and
    ''' a stored value is never replaced by the default. A value of another type may convert
    ''' (Integer 1 read as Boolean gives True) or throw InvalidCastException. A null-type entry
    ''' yields values such as False or 0.
    ''' </summary>
    Public Function GetValue(ByVal iKey As String, ByVal iDefault As Boolean) As Boolean
      Dim nValue As Boolean = iDefault
      Dim nSetting As EH_SingleSetting = GetInstance(iKey)
      If nSetting Is Nothing Then
        SetValue(iKey, iDefault)
      Else
        nValue = nSetting._Boolean
      End If
      Return nValue
    End Function
    Public Function GetValue(ByVal iKey As String, ByVal iDefault As Byte) As Byte
      Dim nValue As Byte = iDefault
      Dim nSetting As EH_SingleSetting = GetInstance(iKey)
      If nSetting Is Nothing Then
        SetValue(iKey, iDefault)
      Else
        nValue = nSetting._Byte
      End If
      Return nValue
    End Function
    Public Function GetValue(ByVal iKey As String, ByVal iDefault As Integer) As Integer
      Dim nValue As Integer = iDefault
      Dim nSetting As EH_SingleSetting = GetInstance(iKey)
      If nSetting Is Nothing Then
        SetValue(iKey, iDefault)
      Else
        nValue = nSetting._Integer
      End If
      Return nValue
    End Function
    Public Function GetValue(ByVal iKey As String, ByVal iDefault As Double) As Double
      Dim nValue As Double = iDefault
      Dim nSetting As EH_SingleSetting = GetInstance(iKey)
      If nSetting Is Nothing Then
        SetValue(iKey, iDefault)
      Else
        nValue = nSetting._Double
      End If
      Return nValue
    End Function
    Public Function GetValue(ByVal iKey As String, ByVal iDefault As Char) As Char
      Dim nValue As Char = iDefault
      Dim nSetting As EH_SingleSetting = GetInstance(iKey)
      If nSetting Is Nothing Then
        SetValue(iKey, iDefault)
      Else
        nValue = nSetting._Char
      End If
      Return nValue
    End Function
    Public Function GetValue(ByVal iKey As String, ByVal iDefault As Date) As Date
      Dim nValue As Date = iDefault
      Dim nSetting As EH_SingleSetting = GetInstance(iKey)
      If nSetting Is Nothing Then
        SetValue(iKey, iDefault)
      Else
        nValue = nSetting._Date
      End If
      Return nValue
    End Function

    Public Function GetValue(ByVal iKey As String, ByVal iDefault As System.Drawing.Color) As System.Drawing.Color
      Dim nValue As Color = iDefault
      Dim nSetting As EH_SingleSetting = GetInstance(iKey)
      If nSetting Is Nothing Then
        SetValue(iKey, iDefault)
      Else
        nValue = nSetting._Color
      End If
      Return nValue
    End Function
    Public Function GetValue(ByVal iKey As String, ByVal iDefault As System.Drawing.Size) As System.Drawing.Size
      Dim nValue As Size = iDefault
      Dim nSetting As EH_SingleSetting = GetInstance(iKey)
      If nSetting Is Nothing Then
        SetValue(iKey, iDefault)
      Else
        nValue = nSetting._Size
      End If
      Return nValue
    End Function
    Public Function GetValue(ByVal iKey As String, ByVal iDefault As System.Drawing.Point) As System.Drawing.Point
      Dim nValue As Point = iDefault
      Dim nSetting As EH_SingleSetting = GetInstance(iKey)
      If nSetting Is Nothing Then
        SetValue(iKey, iDefault)
      Else
        nValue = nSetting._Point
      End If
      Return nValue
    End Function
    Public Function GetValue(ByVal iKey As String, ByVal iDefault As System.Drawing.Rectangle) As System.Drawing.Rectangle
      Dim nValue As Rectangle = iDefault
      Dim nSetting As EH_SingleSetting = GetInstance(iKey)
      If nSetting Is Nothing Then
        SetValue(iKey, iDefault)
      Else
        nValue = nSetting._Rectangle
      End If
      Return nValue
    End Function

    ''' <summary>
    ''' One setting: a key, a boxed value and a type tag that decides how it is encoded for the
    ''' registry. The parameterless constructor is used only when loading, and ReadFromRegistry then
    ''' fills the fields.
    ''' </summary>
    Private Class EH_SingleSetting
      Public key As String
      Public val As Object
      Public typ As EH_SettingsType

      Public Sub New()
        key = Nothing
        val = Nothing
        typ = EH_SettingsType._null
      End Sub
      Public Sub New(ByVal nKey As String)
        key = nKey
        val = Nothing
        typ = EH_SettingsType._null
      End Sub
      Public Sub New(ByVal nKey As String, ByVal nValue As Boolean)
        key = nKey
        val = nValue : typ = EH_SettingsType._boolean
      End Sub
      Public Sub New(ByVal nKey As String, ByVal nValue As Byte)
        key = nKey
        val = nValue : typ = EH_SettingsType._byte
      End Sub
      Public Sub New(ByVal nKey As String, ByVal nValue As Char)
        key = nKey
        val = nValue : typ = EH_SettingsType._char
      End Sub
      Public Sub New(ByVal nKey As String, ByVal nValue As Integer)
        key = nKey
        val = nValue : typ = EH_SettingsType._integer
      End Sub
      Public Sub New(ByVal nKey As String, ByVal nValue As Double)
        key = nKey
        val = nValue : typ = EH_SettingsType._double
      End Sub
      Public Sub New(ByVal nKey As String, ByVal nValue As String)
        key = nKey
        val = nValue : typ = EH_SettingsType._string
      End Sub
      Public Sub New(ByVal nKey As String, ByVal nValue As Date)
        key = nKey
        val = nValue : typ = EH_SettingsType._date
      End Sub
      Public Sub New(ByVal nKey As String, ByVal nValue As System.Drawing.Color)
        key = nKey
        val = nValue : typ = EH_SettingsType._color
      End Sub
      Public Sub New(ByVal nKey As String, ByVal nValue As System.Drawing.Point)
        key = nKey
        val = nValue : typ = EH_SettingsType._point
      End Sub
      Public Sub New(ByVal nKey As String, ByVal nValue As System.Drawing.Size)
        key = nKey
        val = nValue : typ = EH_SettingsType._size
      End Sub
      Public Sub New(ByVal nKey As String, ByVal nValue As System.Drawing.Rectangle)
        key = nKey
        val = nValue : typ = EH_SettingsType._rectangle
      End Sub

      ''' <summary>
      ''' The accessors convert val to the requested type. _String cannot fail on the stored value
      ''' because it formats any object, while the others throw on an incompatible stored value.
      ''' </summary>
      Public ReadOnly Property _String() As String
        Get
          Return String.Format("{0}", val)
        End Get
      End Property
      Public ReadOnly Property _Char() As Char
        Get
          Return CChar(val)
        End Get
      End Property
      Public ReadOnly Property _Boolean() As Boolean
        Get
          Return CBool(val)
        End Get
      End Property
      Public ReadOnly Property _Byte() As Byte
        Get
          Return CByte(val)
        End Get
      End Property
      Public ReadOnly Property _Integer() As Integer
        Get
          Return CInt(val)
        End Get
      End Property
      Public ReadOnly Property _Double() As Double
        Get
          Return CDbl(val)
        End Get
      End Property
      Public ReadOnly Property _Date() As Date
        Get
          Return CDate(val)
        End Get
      End Property
      Public ReadOnly Property _Color() As System.Drawing.Color
        Get
          Return CType(val, System.Drawing.Color)
        End Get
      End Property
      Public ReadOnly Property _Size() As System.Drawing.Size
        Get
          Return CType(val, System.Drawing.Size)
        End Get
      End Property
      Public ReadOnly Property _Rectangle() As System.Drawing.Rectangle
        Get
          Return CType(val, System.Drawing.Rectangle)
        End Get
      End Property
      Public ReadOnly Property _Point() As System.Drawing.Point
        Get
          Return CType(val, System.Drawing.Point)
        End Get
      End Property

      ''' <summary>
      ''' Encodes the value as prefix plus text and stores it under the key in the base path,
      ''' creating the subkey if needed. The Using block disposes the key on every branch, including
      ''' the early Return for the unknown type.
      ''' </summary>
      Public Sub WriteToRegistry(ByVal iBasePath As String)
        Using nRegKey As RegistryKey = Registry.CurrentUser.CreateSubKey(iBasePath)

        Select Case typ
          Case EH_SettingsType._unknown : Return
          Case EH_SettingsType._null
          ' Simple types use String.Format's default text, for example "bln-True", "int-42", or
          ' "dbl-0.5" under a culture with a point separator.
          Case EH_SettingsType._boolean : nRegKey.SetValue(key, String.Format("bln-{0}", val))
          Case EH_SettingsType._byte : nRegKey.SetValue(key, String.Format("byt-{0}", val))
          Case EH_SettingsType._integer : nRegKey.SetValue(key, String.Format("int-{0}", val))
          Case EH_SettingsType._double : nRegKey.SetValue(key, String.Format("dbl-{0}", val))
          Case EH_SettingsType._string : nRegKey.SetValue(key, String.Format("str-{0}", val))
          Case EH_SettingsType._char : nRegKey.SetValue(key, String.Format("chr-{0}", val))
          ' Dates are stored as tick counts, so no date format or culture is involved when reading
          ' them back.
          Case EH_SettingsType._date
            Dim nD As DateTime = Me._Date
            nRegKey.SetValue(key, String.Format("dat-{0}", nD.Ticks))
          ' Written as A;R;G;B, so opaque red gives "col-255;255;0;0", the four-part form
          ' ReadFromRegistry reads as alpha first.
          Case EH_SettingsType._color
            Dim nC As System.Drawing.Color = Me._Color
            Dim nS As String = ""
            nS &= String.Format("col-{0};{1};", nC.A, nC.R)
            nS &= String.Format("{0};{1}", nC.G, nC.B)
            nRegKey.SetValue(key, nS)
          Case EH_SettingsType._point
            Dim nP As System.Drawing.Point = Me._Point
            nRegKey.SetValue(key, String.Format("pnt-{0};{1}", nP.X, nP.Y))
          Case EH_SettingsType._size
            Dim nS As System.Drawing.Size = Me._Size
            nRegKey.SetValue(key, String.Format("siz-{0};{1}", nS.Width, nS.Height))
          ' Written as Left;Top;Width;Height, the same order the Rectangle constructor takes when
          ' parsing.
          Case EH_SettingsType._rectangle
            Dim nC As System.Drawing.Rectangle = Me._Rectangle
            Dim nS As String = ""
            nS &= String.Format("rec-{0};{1};", nC.Left, nC.Top)
            nS &= String.Format("{0};{1}", nC.Width, nC.Height)
            nRegKey.SetValue(key, nS)
          Case Else
        End Select
        End Using

      End Sub
      ''' <summary>
      ''' Parses one registry value into this instance and returns True on success. Any exception
      ''' from opening, converting or indexing is caught, logged and turned into False, so a bad
      ''' value never stops ReadPersistentSettings.
      ''' </summary>
      Public Function ReadFromRegistry(ByVal iBasePath As String, ByVal iKey As String) As Boolean
        Try

          Dim nKey As RegistryKey = Registry.CurrentUser.OpenSubKey(iBasePath)
          If nKey Is Nothing Then Return False

          Dim nValue As Object
          Try
            nValue = nKey.GetValue(iKey)
          Finally
            ' Closes the key even if GetValue throws, before any parsing happens.
            nKey.Close()
          End Try
          If nValue Is Nothing Then Return False

          Dim nStr As String = String.Format("{0}", nValue)
          If nStr Is Nothing Then Return False

          ' Strips the four-character prefix. A stored string shorter than four characters throws
          ' here and ends in the Catch as a failed read.
          Dim nVal As String = nStr.Substring(4)
          key = iKey

          ' The literal "null" is accepted as a valueless entry and keeps the null type set by the
          ' constructor.
          If nStr = "null" Then
            Return True
          ElseIf nStr.StartsWith("bln-", StringComparison.OrdinalIgnoreCase) Then
            typ = EH_SettingsType._boolean : val = System.Convert.ToBoolean(nVal)
          ElseIf nStr.StartsWith("byt-", StringComparison.OrdinalIgnoreCase) Then
            typ = EH_SettingsType._byte : val = System.Convert.ToByte(nVal)
          ElseIf nStr.StartsWith("int-", StringComparison.OrdinalIgnoreCase) Then
            typ = EH_SettingsType._integer : val = System.Convert.ToInt32(nVal)
          ElseIf nStr.StartsWith("dbl-", StringComparison.OrdinalIgnoreCase) Then
            ' Accepts a comma as the decimal separator when no point is present: "dbl-2,5" becomes
            ' "2.5" and parses as 2.5 under the invariant culture. A text that already has a
            ' point, like "1,234.5", is left as is.
            If (Not (nVal.Contains("."))) Then nVal = nVal.Replace(",", ".")
            typ = EH_SettingsType._double : val = System.Convert.ToDouble(nVal, System.Globalization.CultureInfo.InvariantCulture)
          ElseIf nStr.StartsWith("str-", StringComparison.OrdinalIgnoreCase) Then
            typ = EH_SettingsType._string : val = System.Convert.ToString(nVal)
          ElseIf nStr.StartsWith("chr-", StringComparison.OrdinalIgnoreCase) Then
            ' Convert.ToChar needs exactly one character, so a longer or empty text after "chr-"
            ' fails the read.
            typ = EH_SettingsType._char : val = System.Convert.ToChar(nVal)
          ElseIf nStr.StartsWith("dat-", StringComparison.OrdinalIgnoreCase) Then
            Dim nD As Long = System.Convert.ToInt64(nVal)
            val = New DateTime(nD)
          ElseIf nStr.StartsWith("col-", StringComparison.OrdinalIgnoreCase) Then
            ' Three parts are read as R;G;B with full opacity and four as A;R;G;B. Any other count
            ' falls back to pink rather than failing.
            Dim nS() As String = nVal.Split(New Char() {";"c})
            If (nS.Length = 3) Then
              val = System.Drawing.Color.FromArgb(System.Convert.ToInt32(nS(0)), _
                                                  System.Convert.ToInt32(nS(1)), _
                                                  System.Convert.ToInt32(nS(2)))
            ElseIf (nS.Length = 4) Then
              val = System.Drawing.Color.FromArgb(System.Convert.ToInt32(nS(0)), _
                                                  System.Convert.ToInt32(nS(1)), _
                                                  System.Convert.ToInt32(nS(2)), _
                                                  System.Convert.ToInt32(nS(3)))
            Else
              val = Color.Pink
            End If

          ElseIf nStr.StartsWith("pnt-", StringComparison.OrdinalIgnoreCase) Then
            ' Points and sizes need at least two parts and rectangles four. Fewer parts raise an
            ' index error caught below, and extra parts are ignored.
            Dim nS() As String = nVal.Split(New Char() {";"c})
            val = New Point(System.Convert.ToInt32(nS(0)), System.Convert.ToInt32(nS(1)))
          ElseIf nStr.StartsWith("siz-", StringComparison.OrdinalIgnoreCase) Then
            Dim nS() As String = nVal.Split(New Char() {";"c})
            val = New Size(System.Convert.ToInt32(nS(0)), System.Convert.ToInt32(nS(1)))
          ElseIf nStr.StartsWith("rec-", StringComparison.OrdinalIgnoreCase) Then
            Dim nS() As String = nVal.Split(New Char() {";"c})
            val = New Rectangle(System.Convert.ToInt32(nS(0)), System.Convert.ToInt32(nS(1)), _
                                System.Convert.ToInt32(nS(2)), System.Convert.ToInt32(nS(3)))
          Else
            ' An unknown prefix is rejected without logging, unlike conversion errors.
            Return False
          End If

        Catch ex As Exception
          EH_LogServer.AddMessage("Registry parsing failed", EH_RuntimeMessageType.Error, _
                  String.Format("EH_SingleSetting.ReadFromRegistry({0}, {1})", iBasePath, iKey))
          Return False
        End Try
        Return True
      End Function

    End Class

  End Class
End Namespace
