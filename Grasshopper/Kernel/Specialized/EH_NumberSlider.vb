Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports Grasshopper.GUI
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.Plugin
Imports GH_IO.Serialization

Namespace Kernel.Specialized

  ''' <summary>
  ''' Floating parameter that outputs one number picked on a slider. The value is always inside the
  ''' limits and rounded to the slider type (floating point with Digits decimals, integers, odd or
  ''' even numbers). Dragging the grip along the rail sets it; a double-click opens the slider popup.
  ''' </summary>
  Public Class EH_NumberSlider
    Inherits EH_Param(Of EH_Number)

    ''' <summary>Accuracy of a slider; saved as its number.</summary>
    Public Enum EH_NumberSliderType
      FloatingPoint = 0
      Integers = 1
      OddNumbers = 2
      EvenNumbers = 3
    End Enum

#Region "Constructor"

    Public Sub New()
      MyBase.New(New EH_InstanceDescription("Number Slider", "Slider", "Numeric slider for single values", "Params", "Special"), False)
    End Sub

#End Region

    Public Overrides Function CreateStandAloneAttributes() As Boolean
      ASSERT(Attributes Is Nothing, "Attributes already exist")
      Attributes = New EH_NumberSliderAttributes(Me)
      Return True
    End Function

#Region "Number rounding"

    ''' <summary>
    ''' Rounds a number to a slider type: Digits decimals for floating point, the nearest integer,
    ''' the nearest odd or the nearest even integer. Halves round away from zero.
    ''' </summary>
    Public Shared Function MungeNumber(ByVal value As Double, ByVal type As EH_NumberSliderType, ByVal digits As Integer) As Double
      If Double.IsNaN(value) OrElse Double.IsInfinity(value) Then Return value
      Select Case type
        Case EH_NumberSliderType.Integers
          Return Math.Round(value, MidpointRounding.AwayFromZero)
        Case EH_NumberSliderType.OddNumbers
          Return 2.0 * Math.Round((value - 1.0) / 2.0, MidpointRounding.AwayFromZero) + 1.0
        Case EH_NumberSliderType.EvenNumbers
          Return 2.0 * Math.Round(value / 2.0, MidpointRounding.AwayFromZero)
        Case Else
          Return Math.Round(value, Math.Max(0, Math.Min(15, digits)), MidpointRounding.AwayFromZero)
      End Select
    End Function

    ''' <summary>
    ''' Text of a number as the slider shows it, e.g. 2.5 with 3 digits gives "2.500".
    ''' </summary>
    Public Shared Function FormatNumber(ByVal value As Double, ByVal type As EH_NumberSliderType, ByVal digits As Integer) As String
      value = MungeNumber(value, type, digits)
      If (type <> EH_NumberSliderType.FloatingPoint) OrElse (digits <= 0) Then
        Return String.Format("{0:0}", value)
      End If
      Return String.Format("{0:0." & New String("0"c, digits) & "}", value)
    End Function

#End Region

#Region "Primary properties"

    Private m_min As Double = 0.0
    Private m_max As Double = 1.0
    Private m_value As Double = 0.25
    Private m_digits As Integer = 3
    Private m_type As EH_NumberSliderType = EH_NumberSliderType.FloatingPoint

    ''' <summary>
    ''' Lower limit. With bRounded (the default) the getter gives the limit rounded to the slider
    ''' type and the setter rounds the new limit; with False the limit is read and stored as it is.
    ''' </summary>
    Public Property MinValue(Optional ByVal bRounded As Boolean = True) As Double
      Get
        If bRounded Then Return MungeNumber(m_min, m_type, m_digits)
        Return m_min
      End Get
      Set(ByVal value As Double)
        If bRounded Then value = MungeNumber(value, m_type, m_digits)
        m_min = value
        If m_max < m_min Then m_max = m_min
        m_value = Clamp(m_value)
      End Set
    End Property

    ''' <summary>
    ''' Upper limit; bRounded works as in MinValue.
    ''' </summary>
    Public Property MaxValue(Optional ByVal bRounded As Boolean = True) As Double
      Get
        If bRounded Then Return MungeNumber(m_max, m_type, m_digits)
        Return m_max
      End Get
      Set(ByVal value As Double)
        If bRounded Then value = MungeNumber(value, m_type, m_digits)
        m_max = value
        If m_min > m_max Then m_min = m_max
        m_value = Clamp(m_value)
      End Set
    End Property

    ''' <summary>
    ''' The output value, kept inside the limits and rounded to the slider type.
    ''' </summary>
    Public Property SliderValue() As Double
      Get
        Return m_value
      End Get
      Set(ByVal value As Double)
        m_value = Clamp(value)
      End Set
    End Property

    Public Property SliderType() As EH_NumberSliderType
      Get
        Return m_type
      End Get
      Set(ByVal value As EH_NumberSliderType)
        m_type = value
        m_value = Clamp(m_value)
      End Set
    End Property

    ''' <summary>
    ''' Number of decimals of a floating point slider (0 to 12).
    ''' </summary>
    Public Property Digits() As Integer
      Get
        Return m_digits
      End Get
      Set(ByVal value As Integer)
        m_digits = Math.Max(0, Math.Min(12, value))
        m_value = Clamp(m_value)
      End Set
    End Property

    ''' <summary>
    ''' Rounds a value to the slider type and keeps it inside the limits. When rounding pushes it
    ''' out of the limits, it steps back by one value of the slider type.
    ''' </summary>
    Private Function Clamp(ByVal value As Double) As Double
      If Double.IsNaN(value) Then value = m_min
      value = MungeNumber(Math.Max(m_min, Math.Min(m_max, value)), m_type, m_digits)
      If value > m_max Then value = MungeNumber(value - StepSize(), m_type, m_digits)
      If value < m_min Then value = MungeNumber(value + StepSize(), m_type, m_digits)
      Return value
    End Function

    ''' <summary>
    ''' Distance between two neighbouring values of the slider type.
    ''' </summary>
    Private Function StepSize() As Double
      Select Case m_type
        Case EH_NumberSliderType.FloatingPoint : Return Math.Pow(10.0, -m_digits)
        Case EH_NumberSliderType.Integers : Return 1.0
        Case Else : Return 2.0
      End Select
    End Function

#End Region

#Region "Volatile Data Collection"

    Protected Overrides Sub CollectVolatileData_Custom()
      m_VolatileData.Clear()
      ' Output is always exactly one item, the current slider value.
      AddVolatileData(New EH_Number(SliderValue))
    End Sub

#End Region

#Region "Essential properties"

    Public Overrides ReadOnly Property Kind(Optional ByVal bForceRecompute As Boolean = False) As EH_ParamKind
      Get
        Return EH_ParamKind.Floating
      End Get
    End Property

    Public Overrides ReadOnly Property DataType() As EH_ParamData
      Get
        Return EH_ParamData.Local
      End Get
    End Property

#End Region

#Region "Interactive"

    Private m_dragging As Boolean = False

    ''' <summary>
    ''' Sets the value from a canvas point over the rail and lets the solution follow.
    ''' </summary>
    Protected Sub SetValueFromRail(ByVal pt As PointF)
      Dim att As EH_NumberSliderAttributes = TryCast(Attributes, EH_NumberSliderAttributes)
      If att Is Nothing Then Return
      Dim rail As RectangleF = att.RailBox
      If rail.Width <= 0 Then Return

      Dim ratio As Double = (pt.X - rail.Left) / rail.Width
      If ratio < 0 Then ratio = 0
      If ratio > 1 Then ratio = 1
      Dim nValue As Double = Clamp(m_min + ratio * (m_max - m_min))
      If nValue = m_value Then Return
      m_value = nValue

      Attributes.OnDisplayExpired()
      OnSolutionExpired(True)
      If (Definition IsNot Nothing) AndAlso (Definition.RespondToGrasshopperEvents = False) Then EH_InstanceServer.RegenCanvas()
    End Sub

    Public Overrides Function RespondToMouseDown(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      If e.Button <> MouseButtons.Left Then Return EH_ObjectResponse.Ignore
      Dim att As EH_NumberSliderAttributes = TryCast(Attributes, EH_NumberSliderAttributes)
      If att Is Nothing Then Return EH_ObjectResponse.Ignore

      ' Only a press on the slider part grabs the grip; the name part moves the object as usual.
      Dim box As RectangleF = att.SliderBox
      If Not box.Contains(e.CanvasLocation) Then Return EH_ObjectResponse.Ignore

      m_dragging = True
      SetValueFromRail(e.CanvasLocation)
      Return EH_ObjectResponse.Capture
    End Function

    Public Overrides Function RespondToMouseMove(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      If Not m_dragging Then Return EH_ObjectResponse.Ignore
      SetValueFromRail(e.CanvasLocation)
      sender.Refresh()
      Return EH_ObjectResponse.Handled
    End Function

    Public Overrides Function RespondToMouseUp(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      If Not m_dragging Then Return EH_ObjectResponse.Ignore
      m_dragging = False
      OnObjectChanged_Direct(EH_ObjectEventType.user_solution)
      Return EH_ObjectResponse.Release
    End Function

    Public Overrides Function RespondToMouseDoubleClick(ByVal sender As EH_Canvas, ByVal e As EH_CanvasMouseEvent) As EH_ObjectResponse
      If e.Button <> MouseButtons.Left Then Return EH_ObjectResponse.Ignore
      ShowPopup()
      Return EH_ObjectResponse.HandledButNoCaptureRequired
    End Function

    ''' <summary>
    ''' Opens the slider popup; the slider changes only when the popup is closed with OK.
    ''' </summary>
    Public Sub ShowPopup()
      Dim popup As New EH_DoubleSliderPopup
      popup.Setup(Me)
      popup.StartPosition = FormStartPosition.Manual
      popup.Location = Cursor.Position
      If popup.ShowDialog(EH_InstanceServer.ActiveWindow) <> DialogResult.OK Then Return

      Attributes.OnDisplayExpired()
      OnSolutionExpired(True)
      If (Definition IsNot Nothing) AndAlso (Definition.RespondToGrasshopperEvents = False) Then EH_InstanceServer.RegenCanvas()
      OnObjectChanged_Direct(EH_ObjectEventType.user_solution)
    End Sub

#End Region

#Region "Menu"

    Public Overrides Sub Menu_AppendDerivedItems(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)
      Menu_AppendSeparator(iMenu)
      Menu_AppendGenericMenuItem(iMenu, "Edit…", New EventHandler(AddressOf Menu_EditClicked))
      Menu_AppendSeparator(iMenu)
      Menu_AppendGenericMenuItem(iMenu, "Floating point", New EventHandler(AddressOf Menu_TypeClicked), Nothing, EH_NumberSliderType.FloatingPoint, True, m_type = EH_NumberSliderType.FloatingPoint)
      Menu_AppendGenericMenuItem(iMenu, "Integers", New EventHandler(AddressOf Menu_TypeClicked), Nothing, EH_NumberSliderType.Integers, True, m_type = EH_NumberSliderType.Integers)
      Menu_AppendGenericMenuItem(iMenu, "Odd numbers", New EventHandler(AddressOf Menu_TypeClicked), Nothing, EH_NumberSliderType.OddNumbers, True, m_type = EH_NumberSliderType.OddNumbers)
      Menu_AppendGenericMenuItem(iMenu, "Even numbers", New EventHandler(AddressOf Menu_TypeClicked), Nothing, EH_NumberSliderType.EvenNumbers, True, m_type = EH_NumberSliderType.EvenNumbers)
    End Sub

    Protected Sub Menu_EditClicked(ByVal sender As Object, ByVal e As EventArgs)
      ShowPopup()
    End Sub

    Protected Sub Menu_TypeClicked(ByVal sender As Object, ByVal e As EventArgs)
      Dim item As ToolStripMenuItem = TryCast(sender, ToolStripMenuItem)
      If item Is Nothing OrElse item.Tag Is Nothing Then Return
      Dim nType As EH_NumberSliderType = CType(item.Tag, EH_NumberSliderType)
      If nType = m_type Then Return
      SliderType = nType

      Attributes.OnDisplayExpired()
      OnSolutionExpired(True)
      OnObjectChanged_Direct(EH_ObjectEventType.user_solution)
    End Sub

#End Region

#Region "Icon properties"

    Public Overrides ReadOnly Property Icon_24x24() As Bitmap
      Get
        Return My.Resources.Default_24x24_DoubleSlider
      End Get
    End Property

#End Region

#Region "I/O"

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{3B8E1F5C-6A27-4D09-9C4E-8F2D71A05B63}")
      End Get
    End Property

    Public Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean
      Dim result As Boolean = MyBase.Write_WRM(iWriter)

      ' Read_WRM reads these in the same order.
      iWriter.WriteInt32(CInt(m_type))
      iWriter.WriteInt32(m_digits)
      iWriter.WriteDouble(m_min)
      iWriter.WriteDouble(m_max)
      iWriter.WriteDouble(m_value)

      Return result
    End Function

    Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean
      Dim result As Boolean = MyBase.Read_WRM(iReader)

      m_type = CType(iReader.ReadInt32(), EH_NumberSliderType)
      m_digits = iReader.ReadInt32()
      m_min = iReader.ReadDouble()
      m_max = iReader.ReadDouble()
      m_value = Clamp(iReader.ReadDouble())

      Return result
    End Function

    Public Overrides Function Write(ByVal writer As GH_IWriter) As Boolean
      If Not MyBase.Write(writer) Then Return False

      writer.SetInt32("SliderType", CInt(m_type))
      writer.SetInt32("Digits", m_digits)
      writer.SetDouble("Min", m_min)
      writer.SetDouble("Max", m_max)
      writer.SetDouble("Value", m_value)

      Return True
    End Function

    Public Overrides Function Read(ByVal reader As GH_IReader) As Boolean
      If Not MyBase.Read(reader) Then Return False

      m_type = CType(reader.GetInt32("SliderType"), EH_NumberSliderType)
      m_digits = reader.GetInt32("Digits")
      m_min = reader.GetDouble("Min")
      m_max = reader.GetDouble("Max")
      m_value = Clamp(reader.GetDouble("Value"))

      Return True
    End Function

#End Region

  End Class

End Namespace
