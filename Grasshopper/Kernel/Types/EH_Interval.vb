Namespace Kernel.Types

  ''' <summary>
  ''' Represents an elementary data type for intervals, or numerical domains,
  ''' inside the Grasshopper system.
  ''' </summary>
  Public Class EH_Interval : Inherits RMA.OpenNURBS.OnInterval : Implements IEH_Goo

#Region "life span"
    ''' <summary>
    ''' Initializes a new instance of the <see cref="EH_Interval"/> class.
    ''' </summary>
    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="EH_Interval"/> class.
    ''' </summary>
    ''' <param name="nMin">Initial numeric domain start.</param>
    ''' <param name="nMax">Initial numeric domain end.</param>
    Public Sub New(ByVal nMin As Double, ByVal nMax As Double)
      MyBase.New(nMin, nMax)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="EH_Interval"/> class.
    ''' </summary>
    ''' <param name="nInterval">Interval to duplicate.</param>
    Public Sub New(ByVal nInterval As RMA.OpenNURBS.IOnInterval)
      ' Set ignores Nothing, so copying from Nothing leaves the bounds the base constructor gave.
      Me.Set(nInterval)
    End Sub

    ''' <summary>
    ''' Sets the one interval equality to the other.
    ''' </summary>
    Public Overloads Sub [Set](ByVal iOther As RMA.OpenNURBS.IOnInterval)
      ' Bounds are copied as they are, without reordering, so a decreasing interval stays
      ' decreasing.
      If (iOther Is Nothing) Then Return
      Me.m_t(0) = iOther.m_t(0)
      Me.m_t(1) = iOther.m_t(1)
    End Sub

    ''' <summary>
    ''' Duplicates this instance.
    ''' </summary>
    Public Function Duplicate() As IEH_Goo Implements IEH_Goo.Duplicate
      Return DuplicateInterval()
    End Function

    ''' <summary>
    ''' Duplicates this instance, but with a return type.
    ''' </summary>
    Public Function DuplicateInterval() As EH_Interval
      ' Copies both bounds into a new instance, so changes to the duplicate leave this one
      ' untouched.
      Return New EH_Interval(Me)
    End Function

    ''' <summary>
    ''' Emits a Proxy for default Grasshopper UI.
    ''' </summary>
    Public Function EmitProxy() As IEH_GooProxy Implements IEH_Goo.EmitProxy
      Return New EH_IntervalProxy(Me)
    End Function
#End Region

#Region "properties"
    ''' <summary>
    ''' Gets a value indicating whether or not this EH_Interval is a properly defined numeric domain. 
    ''' If IsValid equals false, then the creation of the domain has failed in some way.
    ''' </summary>
    ReadOnly Property IsValid() As Boolean Implements IEH_Goo.IsValid
      Get
        Return MyBase.IsValid()
      End Get
    End Property

    ''' <summary>
    ''' Aids in diagnostics by providing a string represenation of this interval.
    ''' </summary>
    ''' <returns>Readable String.</returns>
    Public Overrides Function ToString() As String
      Return EH_DataConverter.FormatInterval(Me)
    End Function

    ''' <summary>
    ''' Gets a detailed description of this type.
    ''' </summary>
    ReadOnly Property TypeDescription() As String Implements IEH_Goo.TypeDescription
      Get
        Return "Numeric interval (domain)"
      End Get
    End Property

    ''' <summary>
    ''' Gets the Name as shown in UI elements.
    ''' </summary>
    ReadOnly Property TypeName() As String Implements IEH_Goo.TypeName
      Get
        Return "Interval"
      End Get
    End Property

#End Region

#Region "casting"

    ''' <summary>
    ''' Attempts to cast an Arbitrary object to an interval.
    ''' This method is crucial for automatic type conversion in Grasshopper.
    ''' </summary>
    ''' <param name="source">Source data stream.</param>
    Public Function CastFrom(ByVal source As Object) As Boolean Implements IEH_Goo.CastFrom
      Return EH_DataConverter.ToInterval(source, Me)
    End Function

    ''' <summary>
    ''' Attempts to cast the internal interval to another target class or interface. This is not
    ''' guaranteed to succeed.
    ''' </summary>
    ''' <param name="target">Target instance to write to.</param>
    ''' <returns>True if successful, false on failure.</returns>
    Public Function CastTo(Of T)(ByRef target As T) As Boolean Implements IEH_Goo.CastTo
      ' The cast succeeds when T is OnInterval or any type OnInterval can be assigned to. Invalid
      ' intervals refuse the cast.
      If GetType(T).IsAssignableFrom(EH_TypeLib.t_on_interval) Then
        If Not Me.IsValid Then Return False
        ' Casting through Object is needed because VB cannot convert directly to a generic type
        ' parameter. A fresh OnInterval is handed out rather than this instance.
        Dim tmp As Object = New RMA.OpenNURBS.OnInterval(Me)
        target = DirectCast(tmp, T)
        Return True
      End If
      Return False
    End Function

#End Region

#Region "I/O"
    ''' <summary>
    ''' Reads contents from an archive reader.
    ''' </summary>
    Public Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean Implements IEH_Goo.Read_WRM
      Me.Set(iReader.ReadOnInterval)
      Return True
    End Function

    ''' <summary>
    ''' Writes contents to an archive writer.
    ''' </summary>
    Public Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean Implements IEH_Goo.Write_WRM
      iWriter.WriteOnInterval(Me)
      Return True
    End Function

    ''' <summary>
    ''' Writes contents to a GH_IWriter object.
    ''' </summary>
    Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements GH_IO.Serialization.GH_IChunkPart.Write
      ' The "Interval" key must match the one Read looks up. Start and end are stored in order as
      ' a and b.
      writer.SetInterval1D("Interval", New GH_IO.Types.GH_Interval1D(Me.m_t(0), Me.m_t(1)))
      Return True
    End Function

    ''' <summary>
    ''' Reads contents from a GH_IReader object. 
    ''' </summary>
    Public Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean Implements GH_IO.Serialization.GH_IChunkPart.Read
      Dim I As GH_IO.Types.GH_Interval1D = reader.GetInterval1D("Interval")
      Me.Set(I.a, I.b)
      Return True
    End Function

#End Region

    ''' <summary>
    ''' This is the property-grid view of an EH_Interval. Every setter edits the owner's bounds in
    ''' place.
    ''' </summary>
    Public Class EH_IntervalProxy : Inherits EH_GooProxy(Of EH_Interval)

      ''' <summary>
      ''' Initializes a new instance of the <see cref="EH_IntervalProxy" /> class.
      ''' </summary>
      ''' <param name="nValue"></param>
      Public Sub New(ByVal nValue As EH_Interval)
        MyBase.New(nValue)
      End Sub

      Public Overrides ReadOnly Property IsParsable As Boolean
        Get
          Return True
        End Get
      End Property

      Public Overrides Function FromString(ByVal [in] As String) As Boolean

        'Handle default interval value
        Select Case [in].ToUpperInvariant().Replace(" ", "")
          ' Matching ignores case and spaces, so "unit", "Unit Interval" and "UNITINTERVAL" all
          ' give 0 to 1.
          Case "UNIT", "UNITINTERVAL"
            m_owner.Set(0, 1)
            Return True
          Case Else
        End Select

        'Replace dividers with a common separator, then split input at that separator
        [in] = [in].Replace(";", "»")
        [in] = [in].Replace(":", "»")
        [in] = [in].Replace(" to ", "»")
        [in] = [in].Replace(" To ", "»")
        [in] = [in].Replace(" TO ", "»")

        ' Semicolon, colon and " to " (lower, title or upper case, with the surrounding spaces)
        ' have all become "»" before this split. RemoveEmptyEntries drops empty pieces, so "5;"
        ' counts as a single value.
        Dim stringSlices() As String = [in].Split("»".ToCharArray, StringSplitOptions.RemoveEmptyEntries)

        'Check input length
        If stringSlices Is Nothing Then Return False

        'Extract start and end values. Begin by assuming a single value which should 
        'be considered the domain end. Start will be 'zero'
        Dim elStart As String = String.Empty
        Dim elEnd As String = String.Empty

        ' One value is taken as the end with a start of 0, so "5" gives 0 to 5. Two values give
        ' start and end, so "2 to 8" gives 2 to 8. Three or more are rejected.
        Select Case stringSlices.Length

          Case 0
            Return False

          Case 1
            elStart = "0"
            elEnd = stringSlices(0)

          Case 2
            elStart = stringSlices(0)
            elEnd = stringSlices(1)

          Case Else
            Return False
        End Select

        'Solve parameter expressions inside the element.
        Dim codeParser As New Expressions.EH_ExpressionParser()

        Try

          ' Each piece goes through the expression parser rather than a plain number parse, and
          ' both pieces are evaluated before anything is written.
          Dim varStart As Expressions.IEH_ParserVariant = codeParser.Evaluate(elStart)
          Dim varEnd As Expressions.IEH_ParserVariant = codeParser.Evaluate(elEnd)

          If Not varStart.IsNumeric Or Not varEnd.IsNumeric Then Return False

          ' The owner changes only after both ends evaluate to numbers. Any exception from parsing
          ' returns False and leaves the interval as it was.
          m_owner.Set(varStart.VariantToDouble, varEnd.VariantToDouble)

          Return True

        Catch ex As Exception
          Return False
        End Try

      End Function

      ''' <summary>
      ''' Gets or sets the start of the numeric domain.
      ''' </summary>
      <ComponentModel.Description("Start of numeric domain")> _
      <ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.All)> _
      <ComponentModel.Category("Domain")> _
      Public Property Start() As Double
        Get
          Return m_owner.m_t(0)
        End Get
        Set(ByVal value As Double)
          ' Start and End are written directly without reordering, so Start may exceed End.
          ' RefreshProperties.All makes the grid re-read Middle, Length and the flags after an
          ' edit.
          m_owner.m_t(0) = value
        End Set
      End Property

      ''' <summary>
      ''' Gets or sets the end of the numeric domain.
      ''' </summary>
      <ComponentModel.Description("End of numeric domain")> _
      <ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.All)> _
      <ComponentModel.Category("Domain")> _
      Public Property [End]() As Double
        Get
          Return m_owner.m_t(1)
        End Get
        Set(ByVal value As Double)
          m_owner.m_t(1) = value
        End Set
      End Property

      ''' <summary>
      ''' Retrieves the middle of the domain.
      ''' </summary>
      <ComponentModel.Description("Middle of numeric domain")> _
      <ComponentModel.Category("Properties")> _
      Public ReadOnly Property Middle() As Double
        Get
          Return m_owner.Mid()
        End Get
      End Property

      ''' <summary>
      ''' Gets or sets the numeric length of the domain.
      ''' Setting the length of the domain will keep the start point fixed.
      ''' </summary>
      <ComponentModel.Description("Length of numeric domain")> _
      <ComponentModel.Category("Properties")> _
      Public Property Length() As Double
        Get
          Return m_owner.Length()
        End Get
        Set(ByVal value As Double)
          ' Keeps the start and moves the end. For example, start 2 and length 3 give 2 to 5, and
          ' a negative length gives a decreasing interval.
          m_owner.Set(m_owner.m_t(0), m_owner.m_t(0) + value)
        End Set
      End Property

      ''' <summary>
      ''' Gets or sets a value indicating whether this interval is increasing. 
      ''' Setting IsIncreasing to False will cause the internal bounds to be swapped.
      ''' </summary>
      <ComponentModel.Description("Increasing interval bounds")> _
      <ComponentModel.Category("Properties")> _
      Public Property IsIncreasing() As Boolean
        Get
          Return m_owner.IsIncreasing()
        End Get
        Set(ByVal value As Boolean)
          ' Making the interval increasing first means the result does not depend on the direction
          ' it had before.
          m_owner.MakeIncreasing()
          If value = False Then m_owner.Reverse()
        End Set
      End Property

      ''' <summary>
      ''' Gets or sets a value indicating whether this interval is normalized. 
      ''' This equates to the situation that Length equals one.
      ''' </summary>
      <ComponentModel.Description("Increasing interval bounds")> _
      <ComponentModel.Category("Properties")> _
      Public Property IsNormalized() As Boolean
        Get
          ' This is an exact comparison, so a length of 0.9999999 does not count as normalized.
          Return (Length = 1)
        End Get
        Set(ByVal value As Boolean)
          ' Setting True keeps the start and puts the end one unit later. Setting False changes
          ' nothing.
          If value = True Then m_owner.Set(m_owner.m_t(0), m_owner.m_t(0) + 1)
        End Set
      End Property
    End Class

  End Class

End Namespace
