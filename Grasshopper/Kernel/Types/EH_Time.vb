' Wraps a single DateTime as a goo value, with DateTime.MinValue as the empty state that IsValid
' rejects. Duplication, the implicit cast to Date and CastTo all hand out the stored value. It
' round-trips through two archive formats: Read_WRM/Write_WRM and the keyed Read/Write pair. The
' nested proxy parses user text, first as keywords, then through DateTime.TryParse, and edits
' single date or time fields by rebuilding a new DateTime and assigning it back through the
' owner's Value property.
Imports GH_IO.Serialization
Imports System.ComponentModel

Namespace Kernel.Types
#Region "EH_Time"
  Partial Public Class EH_Time : Inherits EH_Goo

#Region "Constructors"
    Public Sub New()
      ' MinValue doubles as the "no value" marker, so a default-constructed instance reports
      ' IsValid as False.
      Me.m_time = DateTime.MinValue
    End Sub
    Public Sub New(ByVal nDate As DateTime)
      Me.m_time = nDate
    End Sub
#End Region

#Region "Duplication"
    ''' <summary>
    ''' Duplicate override, returns an EH_Time.
    ''' </summary>
    ''' <returns>A deeply copied duplicate of this object</returns>
    Public Overrides Function Duplicate() As IEH_Goo
      ' DateTime is a value type, so the new instance holds its own copy and later edits to either
      ' object do not affect the other.
      Return DuplicateDateTime()
    End Function
    ''' <summary>
    ''' Duplicate the time
    ''' </summary>
    ''' <returns>Deep copy of time</returns>
    Public Function DuplicateDateTime() As EH_Time
      Return New EH_Time(m_time)
    End Function
#End Region

#Region "Casting"
    ''' <summary>
    ''' Implicit cast from Grasshopper.Kernel.Types.EH_Time to System.DateTime.
    ''' </summary>
    ''' <param name="in">Source for cast.</param>
    ''' <returns>Value data if succesful. If the source is Nothing, the default will be DateTime.MinValue</returns>
    Public Shared Widening Operator CType(ByVal [in] As EH_Time) As Date
      ' A Nothing source yields MinValue, the same value that IsValid treats as invalid, so
      ' callers cannot tell a null instance from an empty one after the cast.
      If ([in] Is Nothing) Then Return DateTime.MinValue
      Return [in].Value
    End Operator

    ''' <summary>
    ''' Emit a proxy
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function EmitProxy() As IEH_GooProxy
      Return New EH_TimeProxy(Me)
    End Function
#End Region

#Region "Public properties"
    ''' <summary>
    ''' Sets and retrieves the current value from this DateTime
    ''' </summary>
    Public Property Value() As DateTime
      Get
        Return m_time
      End Get
      Set(ByVal value_ As DateTime)
        Me.m_time = value_
      End Set
    End Property
    ''' <summary>
    ''' Tickvalue.
    ''' </summary>
    Public ReadOnly Property Ticks() As Long
      Get
        Return m_time.Ticks
      End Get
    End Property
#End Region

#Region "Preconditions"
    ''' <summary>
    ''' Check that we have a valid time value.
    ''' </summary>
    ''' <returns>True if we DateTime isn't minvalue.</returns>
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        ' Any value equal to MinValue counts as invalid, including one that arrives through
        ' CastFrom, Read or Read_WRM.
        Return Not (m_time = DateTime.MinValue)
      End Get
    End Property
#End Region

#Region "Verbose description"
    ''' <summary>
    ''' Provide a pretty time.
    ''' </summary>
    ''' <returns>Pretty formatted time string.</returns>
    Public Overrides Function ToString() As String
      Return EH_DataConverter.FormatDate(m_time)
    End Function
    ''' <summary>
    ''' Get the time object description.
    ''' </summary>
    ''' <returns>"A date and time value with an accuracy of 100 nanoseconds"</returns>
    Public Overrides ReadOnly Property TypeDescription() As String
      Get
        Return "A date and time value with an accuracy of 100 nanoseconds"
      End Get
    End Property
    ''' <summary>
    ''' Name of time
    ''' </summary>
    ''' <returns>"Time"</returns>
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Time"
      End Get
    End Property
#End Region

#Region "Casting"
    ''' <summary>
    ''' Simple value assignment switcher on the eType
    ''' </summary>
    ''' <param name="source">Commonly simple value that can be assigned to our m_value</param>
    ''' <returns>True if source was succesfully assigned to internal structures, false if no suitable conversion was found</returns>
    Public Overrides Function CastFrom(ByVal source As Object) As Boolean
      ' Success or failure is whatever the converter reports for this source.
      Return EH_DataConverter.ToDateTime(source, m_time)
    End Function
    ''' <summary>
    ''' A time can only be cast to a DateTime.
    ''' </summary>
    ''' <typeparam name="T">Type to cast to</typeparam>
    ''' <param name="target">Reference to target type</param>
    ''' <returns>True if the cast succeeded, false if it failed</returns>
    Public Overrides Function CastTo(Of T)(ByRef target As T) As Boolean

      ' IsAssignableFrom also succeeds when T is a base type of EH_TypeLib.t_time; for example, T
      ' = Object passes this test and receives the boxed value.
      If GetType(T).IsAssignableFrom(EH_TypeLib.t_time) Then
        ' CObj boxes the value so that CType can convert it to the generic T.
        target = CType(CObj(m_time), T)
        Return True
      End If

      Return False
    End Function
#End Region

#Region "I/O"
    ''' <summary>
    ''' Read data
    ''' </summary>
    ''' <param name="iReader"></param>
    ''' <returns></returns>
    Public Overrides Function Read_WRM(ByVal iReader As Grasshopper.Archive.IEH_ArchiveReader) As Boolean
      ' Must read the same single date value that Write_WRM writes, in the same position in the
      ' stream.
      m_time = iReader.ReadDate
      Return True
    End Function
    ''' <summary>
    ''' Write data
    ''' </summary>
    ''' <param name="iWriter"></param>
    ''' <returns></returns>
    Public Overrides Function Write_WRM(ByVal iWriter As Grasshopper.Archive.IEH_ArchiveWriter) As Boolean
      iWriter.WriteDate(m_time)
      Return True
    End Function

    Public Overrides Function Write(ByVal writer As GH_IWriter) As Boolean
      ' The key "datetime" must match the key used in Read, or the value will not be found on
      ' load.
      writer.SetDate("datetime", m_time)
      Return True
    End Function

    Public Overrides Function Read(ByVal reader As GH_IReader) As Boolean
      m_time = reader.GetDate("datetime")
      Return True
    End Function
#End Region

#Region "Proxy Class"
    ''' <summary>
    ''' Every setter below builds a fresh DateTime and assigns it through m_owner.Value, because a
    ''' DateTime's fields cannot be changed in place.
    ''' </summary>
    Public Class EH_TimeProxy : Inherits EH_GooProxy(Of EH_Time)

      Public Sub New(ByVal Value As EH_Time)
        MyBase.New(Value)
      End Sub

      ''' <summary>
      ''' Returning True lets string input be routed to FromString.
      ''' </summary>
      Public Overrides ReadOnly Property IsParsable() As Boolean
        Get
          Return True
        End Get
      End Property

      ''' <summary>
      ''' Tries three stages in order: fixed keywords, then DateTime.TryParse, then a manual shape
      ''' check. Only the first two stages assign to the owner.
      ''' </summary>
      Public Overrides Function FromString(ByVal [in] As String) As Boolean
        Dim value As DateTime

        'Catch special keywords.
        Dim _now As DateTime = DateTime.Now
        ' ToUpperInvariant makes keyword matching case-insensitive: "now", "Now" and "NOW" all hit
        ' the first case.
        Select Case [in].ToUpperInvariant()
          ' Drops the fractional second, so 14:37:42.815 becomes 14:37:42.
          Case "NOW" : Me.m_owner.Value = New DateTime(_now.Year, _now.Month, _now.Day, _now.Hour, _now.Minute, _now.Second) : Return True
          ' Keeps only the date, giving midnight of the current day.
          Case "TODAY" : Me.m_owner.Value = New DateTime(_now.Year, _now.Month, _now.Day) : Return True
          ' Truncates to the whole hour and then steps back 24 hours: at 14:37 this gives 14:00 on
          ' the previous day, not midnight.
          Case "YESTERDAY" : Me.m_owner.Value = New DateTime(_now.Year, _now.Month, _now.Day, _now.Hour, 0, 0) : Me.m_owner.Value = Me.m_owner.Value - New TimeSpan(24, 0, 0) : Return True
          Case "TOMORROW" : Me.m_owner.Value = New DateTime(_now.Year, _now.Month, _now.Day, _now.Hour, 0, 0) : Me.m_owner.Value = Me.m_owner.Value + New TimeSpan(24, 0, 0) : Return True
          ' Truncates to the minute and then subtracts five minutes: 14:37:42 becomes 14:32:00.
          Case "5MINSAGO", "5MINUTESAGO", "5 MINUTES AGO" : Me.m_owner.Value = New DateTime(_now.Year, _now.Month, _now.Day, _now.Hour, _now.Minute, 0) : Me.m_owner.Value = Me.m_owner.Value - New TimeSpan(0, 5, 0) : Return True
          Case "5MINSFROMNOW", "5MINUTESFROMNOW", "5 MINUTES FROM NOW" : Me.m_owner.Value = New DateTime(_now.Year, _now.Month, _now.Day, _now.Hour, _now.Minute, 0) : Me.m_owner.Value = Me.m_owner.Value + New TimeSpan(0, 5, 0) : Return True
          ' Noon of the current day, whatever the present time.
          Case "LUNCH", "LUNCHTIME" : Me.m_owner.Value = New DateTime(_now.Year, _now.Month, _now.Day, 12, 0, 0) : Return True
        End Select

        ' TryParse uses the current culture, so the same text can parse differently on machines
        ' with different regional settings.
        If DateTime.TryParse([in], value) Then
          m_owner.Value = value
          Return True
        Else
          'Alternative attempts.
          Try
            Dim sHours As String, sMinutes As String, sSeconds As String
            Dim sMonth As String, sDays As String, sYear As String
            Dim sTZSign As String

            ' The shape expected here is "X, d m y (h:m:s)": exactly one comma, with the time in
            ' parentheses after the date.
            Dim arrRes1 As String() = [in].Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
            ' Any part count other than the expected one ends the attempt with False, as do the
            ' checks that follow.
            If arrRes1 Is Nothing OrElse arrRes1.Length <> 2 Then Return False
            sTZSign = arrRes1(0)

            ' Removing ")" and then splitting on "(" separates the date text from the time text.
            arrRes1(1) = arrRes1(1).Replace(")", "")
            Dim arrRes2 As String() = arrRes1(1).Split("(".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
            If arrRes2 Is Nothing OrElse arrRes2.Length <> 2 Then Return False

            ' The date text must hold exactly three space-separated tokens, read as day, month and
            ' year.
            Dim arrRes3 As String() = arrRes2(0).Split(" ".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
            If arrRes3 Is Nothing OrElse arrRes3.Length <> 3 Then Return False

            sDays = arrRes3(0)
            sMonth = arrRes3(1)
            sYear = arrRes3(2)

            ' The time text must hold exactly three colon-separated tokens, read as hours, minutes
            ' and seconds.
            Dim arrRes4 As String() = arrRes2(1).Split(":".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
            If arrRes4 Is Nothing OrElse arrRes4.Length <> 3 Then Return False

            sHours = arrRes4(0)
            sMinutes = arrRes4(1)
            sSeconds = arrRes4(2)
          Catch ex As Exception
            Return False
          End Try
        End If
        Return False
      End Function

      Public Overrides Function MutateString(ByVal [in] As String) As String
        ' Parses into a scratch proxy, so validating the text never changes this proxy's owner.
        Dim proxy As EH_TimeProxy = New EH_TimeProxy(New EH_Time())
        ' Unparsable text is returned unchanged.
        If Not proxy.FromString([in]) Then
          Return [in]
        Else
          Return proxy.ToString()
        End If
      End Function

      <Description("Hour value of the current time (24 hour format)"), Category("Format")> _
      Public Property Type() As DateTimeKind
        Get
          Return Me.m_owner.Value.Kind
        End Get
        Set(ByVal value_ As DateTimeKind)
          ' Rebuilding from components keeps the milliseconds but discards any remaining
          ' sub-millisecond ticks. The same holds for every setter below.
          Dim _oValue As DateTime = Me.m_owner.Value
          Me.m_owner.Value = New DateTime(_oValue.Year, _oValue.Month, _oValue.Day, _oValue.Hour, _oValue.Minute, _oValue.Second, _oValue.Millisecond, value_)
        End Set
      End Property

      <Category("Time"), Description("Hour value of the current time (24 hour format)")> _
      Public Property Hour() As Integer
        Get
          Return Me.m_owner.Value.Hour
        End Get
        Set(ByVal value As Integer)
          ' Clamps to [0;23]: 25 becomes 23 and -3 becomes 0.
          value = Math.Min(value, 23) : value = Math.Max(value, 0)
          Dim _oValue As DateTime = Me.m_owner.Value
          Me.m_owner.Value = New DateTime(_oValue.Year, _oValue.Month, _oValue.Day, value, _oValue.Minute, _oValue.Second, _oValue.Millisecond, _oValue.Kind)
        End Set
      End Property

      <Category("Time"), Description("Minute value of the current time")> _
      Public Property Minute() As Integer
        Get
          Return Me.m_owner.Value.Minute
        End Get
        Set(ByVal value As Integer)
          ' Clamps to [0;59]; the Second setter uses the same range.
          value = Math.Min(value, 59) : value = Math.Max(value, 0)
          Dim _oValue As DateTime = Me.m_owner.Value
          Me.m_owner.Value = New DateTime(_oValue.Year, _oValue.Month, _oValue.Day, _oValue.Hour, value, _oValue.Second, _oValue.Millisecond, _oValue.Kind)
        End Set
      End Property

      <Category("Time"), Description("Second value of the current time")> _
      Public Property Second() As Integer
        Get
          Return Me.m_owner.Value.Second
        End Get
        Set(ByVal value As Integer)
          value = Math.Min(value, 59) : value = Math.Max(value, 0)
          Dim _oValue As DateTime = Me.m_owner.Value
          Me.m_owner.Value = New DateTime(_oValue.Year, _oValue.Month, _oValue.Day, _oValue.Hour, _oValue.Minute, value, _oValue.Millisecond, _oValue.Kind)
        End Set
      End Property

      <Category("Time"), Description("Millisecond value of the current time")> _
      Public Property MilliSecond() As Integer
        Get
          Return Me.m_owner.Value.Millisecond
        End Get
        Set(ByVal value As Integer)
          ' Clamps to [0;999], the range the DateTime constructor accepts for milliseconds.
          value = Math.Min(value, 999) : value = Math.Max(value, 0)
          Dim _oValue As DateTime = Me.m_owner.Value
          Me.m_owner.Value = New DateTime(_oValue.Year, _oValue.Month, _oValue.Day, _oValue.Hour, _oValue.Minute, _oValue.Second, value, _oValue.Kind)
        End Set
      End Property

      <Description("Year value of the current date"), Category("Date")> _
      Public Property Year() As Integer
        Get
          Return Me.m_owner.Value.Year
        End Get
        Set(ByVal value As Integer)
          ' Clamps to [1;9999], the year range DateTime supports.
          value = Math.Min(value, 9999) : value = Math.Max(value, 1)
          Dim _oValue As DateTime = Me.m_owner.Value
          ' The day is limited to the month's length in the new year, so 29 February set to a
          ' non-leap year becomes 28 February rather than throwing.
          Me.m_owner.Value = New DateTime(value, _oValue.Month, Math.Min(_oValue.Day, DateTime.DaysInMonth(value, _oValue.Month)), _oValue.Hour, _oValue.Minute, _oValue.Second, _oValue.Millisecond, _oValue.Kind)
        End Set
      End Property

      <Category("Date"), Description("Month value of the current date")> _
      Public Property Month() As Integer
        Get
          Return Me.m_owner.Value.Month
        End Get
        Set(ByVal value As Integer)
          value = Math.Min(value, 12) : value = Math.Max(value, 1)
          Dim _oValue As DateTime = Me.m_owner.Value
          ' The day is limited to the new month's length: day 31 with the month set to 4 becomes
          ' 30 April.
          Me.m_owner.Value = New DateTime(_oValue.Year, value, Math.Min(_oValue.Day, DateTime.DaysInMonth(_oValue.Year, value)), _oValue.Hour, _oValue.Minute, _oValue.Second, _oValue.Millisecond, _oValue.Kind)
        End Set
      End Property

      <Category("Date"), Description("Day value of the current date")> _
      Public Property Day() As Integer
        Get
          Return Me.m_owner.Value.Day
        End Get
        Set(ByVal value As Integer)
          Dim _oValue As DateTime = Me.m_owner.Value
          ' The upper bound comes from the current month and year: in a non-leap February, 31
          ' becomes 28, and 0 becomes 1.
          value = Math.Min(value, DateTime.DaysInMonth(_oValue.Year, _oValue.Month)) : value = Math.Max(value, 1)
          Me.m_owner.Value = New DateTime(_oValue.Year, _oValue.Month, value, _oValue.Hour, _oValue.Minute, _oValue.Second, _oValue.Millisecond, _oValue.Kind)
        End Set
      End Property

      <Category("Date"), DisplayName("Day of year"), Description("Day of the year value of the current date")> _
      Public ReadOnly Property DayOfYear() As Integer
        Get
          ' Read-only, because it is derived from the year, month and day.
          Return Me.m_owner.Value.DayOfYear
        End Get
      End Property

    End Class
#End Region
  End Class
#End Region

End Namespace
