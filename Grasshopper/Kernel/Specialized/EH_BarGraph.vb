' Sorts a set of incoming numbers into equal-width bars for a histogram display. When volatile
' data has been collected, OnVolatileDataCollected finds the smallest and largest non-NaN values
' and splits that range into BarCount bars. It counts how many values fall in each bar and scales
' every count against the fullest bar, and Bars, MaxBarIndex and MaxBar expose the result. The
' menu changes the bar count, which expires the solution, and the colour, which only redraws.
' Dragging a border resizes the object, and the count and colour are saved in both archive
' formats.
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Imports Grasshopper.GUI
Imports Grasshopper.GUI.Colours
Imports Grasshopper.GUI.HTML
Imports Grasshopper.GUI.Canvas

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports Grasshopper.Archive

Imports Grasshopper.Plugin

Imports GH_IO.Serialization

Namespace Kernel.Specialized

  Public Class EH_BarGraph
    Inherits EH_Param(Of EH_Number)

#Region "Subclass bar data"

    ''' <summary>
    ''' One histogram bar: the band m_min to m_max it covers (lower bound included, upper bound
    ''' going to the next bar except for the last bar), how many values landed in it, and its count
    ''' as a fraction of the fullest bar, from 0 to 1.
    ''' </summary>
    Public Class EH_BarData
      Public m_min As Double
      Public m_max As Double
      Public m_count As Integer
      Public m_percent As Double

      Public Sub New(ByVal min As Double, ByVal max As Double)
        m_min = min
        m_max = max
        m_count = 0
        m_percent = 0
      End Sub
    End Class

#End Region

#Region "Constructor"

    Public Sub New()
      MyBase.New(New EH_InstanceDescription("Bar Graph", "Bar Graph", "Bar graph representation of a set of numbers", "Params", "Special"), False)
    End Sub

#End Region

#Region "Attributes"

    Public Overrides Function CreateStandAloneAttributes() As Boolean
      ASSERT(m_Attributes Is Nothing, "Attributes already exist")
      m_Attributes = New EH_BarGraphAttributes(Me)
      Return True
    End Function

#End Region

#Region "Essential properties"

    Public Overrides ReadOnly Property Kind(Optional ByVal bForceRecompute As Boolean = False) As EH_ParamKind
      Get
        Return EH_ParamKind.Floating
      End Get
    End Property

    Public Overrides ReadOnly Property PreviewCapable() As Boolean
      Get
        Return False
      End Get
    End Property

    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Number"
      End Get
    End Property

#End Region

    Public Overrides ReadOnly Property Icon_24x24() As Bitmap
      Get
        Return My.Resources.Default_24x24_BarGraph
      End Get
    End Property

    Private m_bars As List(Of EH_BarData)
    ''' <summary>
    ''' Holds -1 while no bars exist, which is what makes MaxBar return Nothing.
    ''' </summary>
    Private m_maxindex As Integer = -1

    Public ReadOnly Property Bars() As List(Of EH_BarData)
      Get
        Return m_bars
      End Get
    End Property

    Public ReadOnly Property MaxBarIndex() As Integer
      Get
        Return m_maxindex
      End Get
    End Property

    Public ReadOnly Property MaxBar() As EH_BarData
      Get
        If (m_maxindex < 0) Then Return Nothing
        Return m_bars(m_maxindex)
      End Get
    End Property

    ''' <summary>
    ''' Number of bars used by the next rebuild; the menu control offers 1 to 9999.
    ''' </summary>
    Private m_barcount As Integer = 10

    Public Property BarCount() As Integer
      Get
        Return m_barcount
      End Get
      Set(ByVal value As Integer)
        m_barcount = value
      End Set
    End Property

    Protected Overrides Sub OnVolatileDataCollected()
      ' Previous results are discarded first, so after any early return Bars is Nothing and
      ' MaxBarIndex is -1.
      m_bars = Nothing
      m_maxindex = -1


      'Determine some obvious stuff
      If (m_VolatileData.Count = 0) Then Return
      ' Min and max start at opposite extremes so the first real value replaces both; NaN values
      ' are skipped here and again in the counting loop.
      Dim mind As Double = Double.MaxValue
      Dim maxd As Double = Double.MinValue
      For k As Integer = 0 To m_VolatileData.Count - 1
        Dim d As Double = m_VolatileData(k).Value
        If (Double.IsNaN(d)) Then Continue For
        mind = Math.Min(mind, d)
        maxd = Math.Max(maxd, d)
      Next
      ' Only happens when every value was NaN, because then neither extreme was ever updated.
      If (mind > maxd) Then Return

      'Determine if we only have a single input domain
      If (Math.Abs(mind - maxd) < 0.0001) Then
        '#NaN values can never cause this block to trigger...
        Dim bar As New EH_BarData(mind, maxd)
        ' When all values lie within 0.0001 of each other (say 2.0 and 2.00005), a single bar is
        ' made. Its count is the full volatile data count, NaN entries included, and its fraction
        ' is 1.
        bar.m_percent = 1 'Yep, all of the values fit into this bar
        bar.m_count = m_VolatileData.Count ' Yep, all of the values fit into this bar
        m_bars = New List(Of EH_BarData)(1)
        m_bars.Add(bar)
        m_maxindex = 0 'Last bar is always the biggest
        Return
      End If


      'Create bars
      m_bars = New List(Of EH_BarData)
      ' Bar width; for example, values from 0 to 10 with 10 bars give width 1 and bars starting at
      ' 0, 1, up to 9.
      Dim range As Double = (maxd - mind) / m_barcount
      For k As Integer = 0 To m_barcount - 1
        Dim t0 As Double = mind + k * range
        Dim t1 As Double = t0 + range
        Dim bar As New EH_BarData(t0, t1)
        m_bars.Add(bar)
      Next

      'Assign all values to their respective bands
      Dim fInvRange As Double = 1.0 / (maxd - mind)
      For k As Integer = 0 To m_VolatileData.Count - 1
        Dim j As Double = m_VolatileData(k).Value
        If (Double.IsNaN(j)) Then Continue For

        ' The index is the value's position across the range, scaled to the bar count. With min 0,
        ' max 10 and 10 bars, 3.7 gives floor(3.7) = 3. The maximum itself gives exactly 10, one
        ' past the last bar, so it is clamped into bar 9.
        Dim i As Integer = CInt(Math.Floor(m_bars.Count * fInvRange * (j - mind)))
        If (i >= m_barcount) Then i = m_barcount - 1

        Dim bar As EH_BarData = m_bars(i)
        bar.m_count += 1
      Next

      'Compute maximum band count & normalize
      Dim maxcount As Integer = 0
      For k As Integer = 0 To m_bars.Count - 1
        ' The >= comparison lets a later bar win a tie, so MaxBarIndex points to the last of the
        ' equally full bars.
        If (m_bars(k).m_count >= maxcount) Then
          maxcount = m_bars(k).m_count
          m_maxindex = k
        End If
      Next
      For Each bar As EH_BarData In m_bars
        ' Each fraction is relative to the fullest bar, which gets 1. Here maxcount is at least 1,
        ' because at least one non-NaN value was counted.
        bar.m_percent = bar.m_count / maxcount
      Next
    End Sub

    Private m_graphcolour As Color = Color.FromArgb(255, 0, 90)

    Public Property GraphColour() As Color
      Get
        Return m_graphcolour
      End Get
      Set(ByVal value As Color)
        m_graphcolour = value
      End Set
    End Property

#Region "Menu"

    Public Overrides Sub Menu_AppendDerivedItems(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)
      Menu_AppendSeparator(iMenu)

      Dim bar_item As ToolStripMenuItem = Menu_AppendGenericMenuItem(iMenu, "Bars", Nothing, Nothing, Nothing, True, False)
      Dim m_bar_count As New NumericUpDown
      m_bar_count.Minimum = 1
      m_bar_count.Maximum = 9999
      m_bar_count.DecimalPlaces = 0
      m_bar_count.ThousandsSeparator = True
      ' The starting count is kept in Tag so Escape can restore it after the control has already
      ' applied intermediate values.
      m_bar_count.Value = BarCount
      m_bar_count.Increment = 1
      m_bar_count.Tag = BarCount
      AddHandler m_bar_count.ValueChanged, AddressOf Menu_BarCountChanged
      Menu_AppendGenericCustomItem(bar_item.DropDown, m_bar_count, AddressOf Menu_BarCountKeyDown, True, 200, True)

      Dim col_item As ToolStripMenuItem = Menu_AppendGenericMenuItem(iMenu, "Colour", Nothing, Nothing, Nothing, True, False)
      Dim col_picker As New EH_ColourPicker
      col_picker.ChannelSliders = True
      col_picker.SetColour(Me.GraphColour, True)
      col_picker.BackColor = SystemColors.Window
      col_picker.FieldOffsetX = 10
      col_picker.FieldOffsetY = 10
      col_picker.FieldSize = 100
      col_picker.Size = col_picker.DesiredSize()
      AddHandler col_picker.ColourChanged, AddressOf ColourPicker_ColourChanged
      Menu_AppendGenericCustomItem(col_item.DropDown, col_picker, True, 300, True)
    End Sub

    Protected Sub Menu_BarCountChanged(ByVal sender As Object, ByVal e As EventArgs)
      Dim control As NumericUpDown = CType(sender, NumericUpDown)
      ' Each change applies at once and expires the solution, so the bars are recomputed with the
      ' new count.
      BarCount = CInt(control.Value)

      Me.Attributes.OnDisplayExpired()
      OnSolutionExpired(True)
    End Sub

    Protected Sub Menu_BarCountKeyDown(ByVal sender As EH_MenuCustomControlCollection, ByVal e As KeyEventArgs)
      Select Case (e.KeyCode)

        Case Keys.Escape, Keys.Cancel
          ' Restores the count saved in Tag when the menu control was built, then expires display
          ' and solution as a normal change does.
          BarCount = CInt(CType(sender.Control, NumericUpDown).Tag)

          Me.Attributes.OnDisplayExpired()
          OnSolutionExpired(True)
      End Select
    End Sub

    Private Sub ColourPicker_ColourChanged(ByVal sender As EH_ColourPicker, ByVal e As EH_ColourPickerEventArgs)
      ' Colour only affects drawing, so the display is expired and the canvas regenerated without
      ' expiring the solution.
      m_graphcolour = e.NewColour

      Me.Attributes.OnDisplayExpired()

      EH_InstanceServer.RegenCanvas()
    End Sub

#End Region

#Region "Documentation properties"

    Public Overrides ReadOnly Property InstanceDescription() As String
      Get
        Select Case SourceCount
          Case Is = 0
            Return String.Format("Empty bar graph object")
          Case Is = 1
            ' Chr(13) & Chr(10) puts a line break between the header and the data description.
            Return String.Format("{0} values inherited from 1 source…", m_VolatileData.Count) & Chr(13) & Chr(10) & VolatileDataDescription()
          Case Else
            Return String.Format("{0} values inherited from {1} sources…", m_VolatileData.Count, SourceCount) & Chr(13) & Chr(10) & VolatileDataDescription()
        End Select
      End Get
    End Property

#End Region

#Region "Help system"

    Protected Friend Overrides Function HtmlHelp_Source() As String

      Dim html As New EH_HtmlFormatter(Me)
      html.Title = "Bar Graph"
      html.Description = "The Bar Graph component displays the distribution of a set of numbers. The entire numbe range (as defined by the difference between the smallest and largest numbers in the set) is subdivided into a number of equal-length domains. Then, the amount of numbers contained within each sub-domain determines the height of that domain bar. <BR><BR>The horizontal percent lines indicate what percentage of the entire set is contained within a specific bar. Under typical circumstances, the sum of all bars equals 100%, however, invalid numbers (#NaN) are skipped during bar assignment but they still contribute to the total count. Hence, if you feed #NaN values in the Graph Bar component, the sum of all bars will be less than 100%. If this is the case, a warning will be displayed. <BR><BR>"

      'Then add some remarks
      html.ContactURI = "support@plugin.example"
      html.AddRemark("You can alter the number of bars through the component menu. The default is 10.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)
      html.AddRemark("You can alter the colour of the bars through the component menu.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)
      html.AddRemark("If the Graph area is small, the number lines will not be drawn in order to maximize bar display.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)

      Return html.HtmlFormat()
    End Function

#End Region

#Region "User interaction"

#Region "Resize border component"

    Private m_Size_Border As EH_ResizeBorderComponent
    Private m_GraphInteraction As Boolean = False

#End Region

#Region "Mouse events"

    Public Overrides Function RespondToMouseDown(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      Select Case e.Button
        Case MouseButtons.Left
          ' Referenced objects cannot be resized. Otherwise, border zones 6 units wide around the
          ' extents are tested, and a hit starts a resize and captures the mouse so later moves
          ' reach RespondToMouseMove.
          If (Attributes.Referenced = True) Then Return EH_ObjectResponse.Ignore
          Dim brds As List(Of EH_BorderComponent) = EH_BorderComponent.CreateBorderComponents(Attributes.Extents, 6)
          For Each brd As EH_BorderComponent In brds
            If (brd.Region.Contains(e.CanvasLocation)) Then
              m_Size_Border = New EH_ResizeBorderComponent(brd)
              m_Size_Border.Size_Start(Attributes.Extents, e.CanvasLocation, New Size(50, 50))
              Return EH_ObjectResponse.Capture
            End If
          Next
      End Select
      Return EH_ObjectResponse.Ignore
    End Function

    Public Overrides Function RespondToMouseUp(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      ' Ending a resize drops the resize helper and releases the mouse capture.
      If (m_Size_Border IsNot Nothing) Then
        m_Size_Border = Nothing
        Return EH_ObjectResponse.Release
      End If
    End Function

    Public Overrides Function RespondToMouseMove(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      If (Attributes.Referenced = True) Then Return EH_ObjectResponse.Ignore
      Select Case e.Button
        Case MouseButtons.None
          ' With no button down, the cursor is set from the border zone under the pointer; a zone
          ' with index None is not reported as handled.
          Dim brds As List(Of EH_BorderComponent) = EH_BorderComponent.CreateBorderComponents(Attributes.Extents, 6)
          For Each brd As EH_BorderComponent In brds
            If (brd.Region.Contains(e.CanvasLocation)) Then
              sender.Cursor = brd.Size_Cursor
              If (brd.Index = EH_BorderIndex.None) Then Return EH_ObjectResponse.Ignore
              Return EH_ObjectResponse.HandledButNoCaptureRequired
            End If
          Next
          Return EH_ObjectResponse.Ignore
        Case MouseButtons.Left
          ' Dragging only resizes while a resize started in RespondToMouseDown is active.
          If (m_Size_Border Is Nothing) Then Exit Select

          Dim r As RectangleF = m_Size_Border.Size_Solve(e.CanvasLocation)
          ' The solved rectangle becomes both the pivot location and the extents, and then the
          ' canvas is redrawn.
          Attributes.Pivot = r.Location
          Attributes.Extents = r
          sender.Regen()

          Return EH_ObjectResponse.Ignore
      End Select
    End Function

    Public Overrides Function RespondToMouseDoubleClick(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
    End Function

#End Region

#End Region

#Region "GUID resolver"

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{E1905A16-DA43-4705-BD65-41D34328C4E6}")
      End Get
    End Property

#End Region

#Region "I/O"

    Public Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean
      ' Bar count then colour follow the base data in the stream, and Read_WRM reads them back in
      ' the same order.
      If (MyBase.Write_WRM(iWriter) = False) Then Return False

      iWriter.WriteInt32(m_barcount)
      iWriter.WriteColor(m_graphcolour)

      Return True
    End Function
    Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean
      If (MyBase.Read_WRM(iReader) = False) Then Return False

      m_barcount = iReader.ReadInt32
      m_graphcolour = iReader.ReadColor

      Return True
    End Function

    Public Overrides Function Write(ByVal writer As GH_IWriter) As Boolean
      If Not MyBase.Write(writer) Then Return False

      ' The keys BarCount and BarColor here must match those read back in Read.
      writer.SetInt32("BarCount", m_barcount)
      writer.SetDrawingColor("BarColor", m_graphcolour)

      Return True
    End Function

    Public Overrides Function Read(ByVal reader As GH_IReader) As Boolean
      If Not MyBase.Read(reader) Then Return False

      m_barcount = reader.GetInt32("BarCount")
      m_graphcolour = reader.GetDrawingColor("BarColor")

      Return True
    End Function

#End Region

  End Class

End Namespace
